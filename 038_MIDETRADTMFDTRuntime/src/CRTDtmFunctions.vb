Option Strict On
Option Explicit On

Imports System.Data
Imports System.Reflection
Imports System.Xml
Imports MIDETRA.DTM.PrivateFunctions

''' <summary>
''' The FDT functions of the device type: the rows of its _TREE table (in
''' XMLData\DTMDataModel.xml) whose Kind is "Function" or "StandardFunction", each with its
''' status flags.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTDtmFunctions

    <Flags()> _
    Public Enum RTFunctionStatusFlags
        fsfNone = 0
        fsfAvailable = 1
        fsfEnabled = 2
    End Enum

    ''' <summary>
    ''' One function: its tree row and status.
    ''' </summary>
    Public Class CRTFunction
        Public Id As String
        Public Label As String
        Public Parent As String
        Public IsStandard As Boolean
        Public Link As String
        Public Flags As RTFunctionStatusFlags = RTFunctionStatusFlags.fsfAvailable Or RTFunctionStatusFlags.fsfEnabled
    End Class

    Private m_Functions As New List(Of CRTFunction)

    Public ReadOnly Property Functions() As IList(Of CRTFunction)
        Get
            Return m_Functions
        End Get
    End Property

    Public Function Lookup(ByVal aFunctionId As String) As CRTFunction
        Return m_Functions.Find(Function(f As CRTFunction) f.Id = aFunctionId)
    End Function

    ''' <summary>
    ''' Reads the functions of the current device type from its _TREE table.
    ''' </summary>
    Public Sub BuildFunctions(ByVal aRTContext As CRTContext, ByVal aOperationPhase As CRTOperationPhase.RTDtmOperationPhase)
        m_Functions.Clear()
        Dim versionRow As DataRow = aRTContext.DtmInformation.GetVersionRow(aRTContext.DtmDeviceInfo)
        If versionRow Is Nothing Then Return
        Dim treeTable As DataTable = aRTContext.DtmInformation.DataSet.Tables(CRTDtmInit.GetItem(versionRow, "_TREE"))
        If treeTable Is Nothing Then Return
        For Each row As DataRow In treeTable.Rows
            Dim kind As String = CRTDtmInit.GetItem(row, "Kind")
            If kind = "Function" OrElse kind = "StandardFunction" Then
                m_Functions.Add(New CRTFunction With {.Id = CRTDtmInit.GetItem(row, "ID"), .Label = CRTDtmInit.GetItem(row, "Label"), _
                                                      .Parent = CRTDtmInit.GetItem(row, "Parent"), .IsStandard = (kind = "StandardFunction"), _
                                                      .Link = CRTDtmInit.GetItem(row, "Link")})
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets the status of the function aName (and, with abRecursive, of the functions below it).
    ''' </summary>
    Public Sub SetFunctionFilter(ByVal aName As String, ByVal aFlags As RTFunctionStatusFlags, ByVal abRecursive As Boolean, ByVal aOperationPhase As CRTOperationPhase.RTDtmOperationPhase)
        For Each fct As CRTFunction In m_Functions
            If fct.Id = aName Then
                fct.Flags = aFlags
            ElseIf abRecursive AndAlso fct.Parent = aName Then
                SetFunctionFilter(fct.Id, aFlags, True, aOperationPhase)
            End If
        Next
    End Sub

    Public Function CreateXML(ByVal aRTContext As CRTContext) As String
        Return CreateXML(aRTContext, "DTMFunctions", CRTOperationPhase.RTDtmOperationPhase.fpdAll)
    End Function

    ''' <summary>
    ''' &lt;FDT&gt;&lt;Functions name&gt;&lt;StandardFunction|Function fdt:name functionId label enabled/&gt;...&lt;/Functions&gt;&lt;/FDT&gt;
    ''' with the available functions, or with all of them for fpdFunctionObject.
    ''' </summary>
    Public Function CreateXML(ByVal aRTContext As CRTContext, ByVal aFormName As String, ByVal aOperationPhase As CRTOperationPhase.RTDtmOperationPhase) As String
        Return CRTXmlWriter.Write(Sub(w As XmlWriter)
                                      w.WriteStartElement("Functions")
                                      w.WriteAttributeString("name", aFormName)
                                      For Each fct As CRTFunction In m_Functions
                                          If aOperationPhase = CRTOperationPhase.RTDtmOperationPhase.fpdFunctionObject OrElse _
                                             (fct.Flags And RTFunctionStatusFlags.fsfAvailable) <> 0 Then
                                              w.WriteStartElement(If(fct.IsStandard, "StandardFunction", "Function"))
                                              w.WriteAttributeString("fdt", "name", CRTXmlHelpers.FDT_NAMESPACE, fct.Id)
                                              w.WriteAttributeString("functionId", fct.Id)
                                              w.WriteAttributeString("label", fct.Label)
                                              w.WriteAttributeString("enabled", If((fct.Flags And RTFunctionStatusFlags.fsfEnabled) <> 0, "true", "false"))
                                              w.WriteEndElement()
                                          End If
                                      Next
                                      w.WriteEndElement()
                                  End Sub)
    End Function

End Class

''' <summary>
''' A document of the frame that gives one value in one attribute of one element, e.g.
''' &lt;FDT&gt;&lt;FunctionCall functionId="..."/&gt;&lt;/FDT&gt;.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public MustInherit Class CRTAttributeDocument

    Private ReadOnly m_strElement As String
    Private ReadOnly m_strAttribute As String
    Protected m_strValue As String = ""

    Protected Sub New(ByVal aElement As String, ByVal aAttribute As String)
        m_strElement = aElement
        m_strAttribute = aAttribute
    End Sub

    Public Function ReadXML(ByVal aXml As String, ByVal aRTContext As CRTContext) As Boolean
        Return aRTContext.XmlHelpers.ReadElement(aXml, "//" & m_strElement, True, aRTContext, [GetType](), _
                                                 Sub(node As XmlNode) m_strValue = aRTContext.XmlHelpers.ReadAttribute(m_strAttribute, node, Nothing, True))
    End Function

End Class

''' <summary>
''' A function call of the frame: &lt;FDT&gt;&lt;FunctionCall functionId="..."/&gt;&lt;/FDT&gt;.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTFunctionCall
    Inherits CRTAttributeDocument

    Public Sub New()
        MyBase.New("FunctionCall", "functionId")
    End Sub

    Public ReadOnly Property FunctionId() As String
        Get
            Return m_strValue
        End Get
    End Property

End Class

''' <summary>
''' The function manager: the function list of the device type, the invoked functions and the
''' private functions. A function's Link names a row of the LINK_FUNC table (columns ID, Dll,
''' Function = "Namespace.Class.Method", Args = ";"-separated parameter names); the runtime calls
''' that Shared method as Method(IFunctionArgument(), IAppEnvironment).
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTFunctionManager

    Private m_RTContext As CRTContext
    Private m_DtmFunctions As CRTDtmFunctions
    Private m_FunctionsDeviceType As CRTDtmInit
    Private m_PendingInvokes As New List(Of String)

    Public Sub New(ByVal aRTContext As CRTContext)
        m_RTContext = aRTContext
    End Sub

    ''' <summary>
    ''' The functions of the current device type; built again when the device type changes.
    ''' </summary>
    Public ReadOnly Property DtmFunctions() As CRTDtmFunctions
        Get
            If m_DtmFunctions Is Nothing OrElse m_FunctionsDeviceType IsNot m_RTContext.DtmDeviceInfo Then
                Dim functions As New CRTDtmFunctions()
                functions.BuildFunctions(m_RTContext, CRTOperationPhase.RTDtmOperationPhase.fpdAll)
                m_DtmFunctions = functions
                m_FunctionsDeviceType = m_RTContext.DtmDeviceInfo
            End If
            Return m_DtmFunctions
        End Get
    End Property

    Public Function GetFunctionsXML(ByVal aOperationPhase As CRTOperationPhase.RTDtmOperationPhase) As String
        Return DtmFunctions.CreateXML(m_RTContext, "DTMFunctions", aOperationPhase)
    End Function

    ''' <summary>
    ''' Tells the frame that the function list has changed.
    ''' </summary>
    Public Sub OnFunctionChanged()
        m_RTContext.FDTContainer.OnFunctionChanged(m_RTContext.SystemTag)
    End Sub

    Public Function GetDocumentationXML(ByVal aFunctionCall As CRTFunctionCall) As String
        Dim parameters As IRTParameterList = m_RTContext.DataModel.GetParameterList("", aFunctionCall)
        Return New CRTDtmDocumentation().CreateXML(m_RTContext, "DTMDoc", parameters, aFunctionCall)
    End Function

    ''' <summary>
    ''' The ActiveX user interface of the DTM (the type in the DTM's assembly that implements
    ''' IDtmActiveXControl) for a function of the list, or Nothing.
    ''' </summary>
    Public Function GetActiveXControl(ByVal aFunctionCall As CRTFunctionCall) As Type
        If DtmFunctions.Lookup(aFunctionCall.FunctionId) Is Nothing Then Return Nothing
        For Each t As Type In m_RTContext.DtmInterface.GetType().Assembly.GetExportedTypes()
            If GetType(Jigfdt.Fdt100.IDtmActiveXControl).IsAssignableFrom(t) AndAlso Not t.IsAbstract Then
                Return t
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Starts the function's linked method after the current frame call; the frame gets
    ''' OnInvokedFunctionFinished. False for a function without link, and for one that is not
    ''' available in the DTM's state (GetFunctions does not list it) or not enabled.
    ''' </summary>
    Public Function RequestInvokeFunction(ByVal aInvokeId As String, ByVal aFunctionCall As CRTFunctionCall) As Boolean
        Dim fct As CRTDtmFunctions.CRTFunction = DtmFunctions.Lookup(aFunctionCall.FunctionId)
        Dim ready As CRTDtmFunctions.RTFunctionStatusFlags = CRTDtmFunctions.RTFunctionStatusFlags.fsfAvailable Or CRTDtmFunctions.RTFunctionStatusFlags.fsfEnabled
        If fct Is Nothing OrElse fct.Link = "" OrElse (fct.Flags And ready) <> ready Then
            Return False
        End If
        SyncLock m_PendingInvokes
            m_PendingInvokes.Add(aInvokeId)
        End SyncLock
        m_RTContext.DtmInterface.InQueue.AsyncInvoke(Me, "RunFunction", aInvokeId, fct.Id)
        Return True
    End Function

    ''' <summary>
    ''' Runs an invoked function: a method that returns a control is shown in a dialog of its own
    ''' (when private dialogs are enabled) and the function ends when the dialog is closed.
    ''' </summary>
    Public Sub RunFunction(ByVal aInvokeId As String, ByVal aFunctionId As String)
        Dim arguments As IFunctionArgument() = Nothing
        Dim environment As IAppEnvironment = Nothing
        Dim result As Object = Nothing
        Try
            result = InvokeLinkFunction(aFunctionId, arguments, environment)
        Catch ex As Exception
            m_RTContext.Tracer.ReportException(ex)
            FinishFunction(aInvokeId, False)
            Return
        End Try
        Dim control As IExternGUIControl = TryCast(result, IExternGUIControl)
        If control Is Nothing Then
            FinishFunction(aInvokeId, Not (TypeOf result Is Boolean AndAlso Not CBool(result)))
        ElseIf Not m_RTContext.PrivateDialogEnabled Then
            FinishFunction(aInvokeId, False)
        Else
            Dim dialogThread As New Threading.Thread(Sub() ShowFunctionDialog(aInvokeId, aFunctionId, control, arguments, environment))
            dialogThread.SetApartmentState(Threading.ApartmentState.STA)
            dialogThread.Start()
        End If
    End Sub

    Private Sub ShowFunctionDialog(ByVal aInvokeId As String, ByVal aFunctionId As String, ByVal aControl As IExternGUIControl, _
                                   ByVal aArguments As IFunctionArgument(), ByVal aEnvironment As IAppEnvironment)
        m_RTContext.FDTContainer.BeginUserDialog()
        Try
            Using dialog As New Windows.Forms.Form()
                Dim fct As CRTDtmFunctions.CRTFunction = DtmFunctions.Lookup(aFunctionId)
                dialog.Text = If(fct Is Nothing, aFunctionId, fct.Label) & " " & m_RTContext.SystemGuiLabel
                aControl.ExternControl.Dock = Windows.Forms.DockStyle.Fill
                dialog.ClientSize = aControl.ExternControl.Size
                dialog.Controls.Add(aControl.ExternControl)
                aControl.UpdateDataToExternalControl(aArguments, aEnvironment)
                AddHandler dialog.FormClosing, Sub(sender As Object, e As Windows.Forms.FormClosingEventArgs) e.Cancel = Not aControl.Close()
                dialog.ShowDialog()
                aControl.UpdateDataFromExternalControl(aArguments, aEnvironment)
            End Using
            FinishFunction(aInvokeId, True)
        Catch ex As Exception
            m_RTContext.Tracer.ReportException(ex)
            FinishFunction(aInvokeId, False)
        Finally
            m_RTContext.FDTContainer.EndUserDialog()
        End Try
    End Sub

    Private Sub FinishFunction(ByVal aInvokeId As String, ByVal abSuccess As Boolean)
        SyncLock m_PendingInvokes
            If Not m_PendingInvokes.Remove(aInvokeId) Then Return
        End SyncLock
        m_RTContext.FDTContainer.OnInvokedFunctionFinished(aInvokeId, m_RTContext.SystemTag, abSuccess)
        m_RTContext.FDTContainer.AppClosedTasks.TaskHasFinished(aInvokeId, abSuccess)
    End Sub

    ''' <summary>
    ''' Calls the method linked to the function with its arguments and an application
    ''' environment, and returns its result (a private function returns its IExternGUIControl);
    ''' a link that names a class creates it with them. An argument in quotes is a constant.
    ''' The arguments and environment used are returned too, for the control's data exchange.
    ''' </summary>
    Public Function InvokeLinkFunction(ByVal aFunctionId As String, ByRef aArguments As IFunctionArgument(), ByRef aEnvironment As IAppEnvironment) As Object
        Dim fct As CRTDtmFunctions.CRTFunction = DtmFunctions.Lookup(aFunctionId)
        If fct Is Nothing OrElse fct.Link = "" Then
            Throw New ArgumentException(String.Format("Function '{0}' has no linked method", aFunctionId))
        End If
        Dim linkRow As DataRow = Nothing
        For Each row As DataRow In m_RTContext.DtmInformation.DataSet.Tables("LINK_FUNC").Rows
            If CRTDtmInit.GetItem(row, "ID") = fct.Link Then linkRow = row
        Next
        If linkRow Is Nothing Then
            Throw New ArgumentException(String.Format("Link '{0}' not found in LINK_FUNC", fct.Link))
        End If
        Dim functionName As String = CRTDtmInit.GetItem(linkRow, "Function")
        Dim separator As Integer = functionName.LastIndexOf("."c)
        Dim linkAssembly As Assembly = Assembly.LoadFrom(IO.Path.Combine(m_RTContext.XmlHelpers.AppPath, CRTDtmInit.GetItem(linkRow, "Dll")))
        Dim linkClass As Type = linkAssembly.GetType(functionName)
        Dim method As MethodInfo = Nothing
        If linkClass Is Nothing Then
            method = linkAssembly.GetType(functionName.Substring(0, separator), True).GetMethod(functionName.Substring(separator + 1), BindingFlags.Public Or BindingFlags.Static)
            If method Is Nothing Then
                Throw New MissingMethodException(functionName)
            End If
        End If
        Dim argNames As New List(Of String)
        For Each argName As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(CRTDtmInit.GetItem(linkRow, "Args"), """[^""]*""|[^;]+")
            argNames.Add(argName.Value)
        Next
        aArguments = m_RTContext.CreateFunctionArguments(argNames.ToArray())
        aEnvironment = m_RTContext.CreateAppEnvironment()
        If method Is Nothing Then Return Activator.CreateInstance(linkClass, New Object() {aArguments, aEnvironment})
        Return method.Invoke(Nothing, New Object() {aArguments, aEnvironment})
    End Function

    ''' <summary>
    ''' Adds the running invoked functions to aTasks.
    ''' </summary>
    Public Sub EnterPendingInvokeFunctions(ByVal aTasks As CRTTaskList)
        SyncLock m_PendingInvokes
            For Each invokeId As String In m_PendingInvokes
                aTasks.AddTask(invokeId)
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Forgets the running invoked functions; they end without a response.
    ''' </summary>
    Public Sub ClearPendingInvokeFunctions()
        SyncLock m_PendingInvokes
            m_PendingInvokes.Clear()
        End SyncLock
    End Sub

End Class
