' Stand-in for an FDT frame application (a host program, not rebuilt): the shortest frame that
' does the host's part. It creates a DTM main object by its ProgId or type name (no COM: the
' class is looked up in the assemblies of the frame's folder), hands it the frame as container
' and a HART channel with the device stand-in behind it, runs InitNew and Config, lists the
' DTM's functions and opens one in the DTM's GUI control (or has the DTM run it), and asks the
' DTM to connect, upload, download, compare its data with the device, save and load its data.
'
'     FdtFrame.exe <DTM ProgId or type name> [device type name] [device data file]
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Xml
Imports Jigfdt.COMInterop
Imports Jigfdt.Fdt100
Imports HartDevice

Public Class CFdtFrame
    Inherits Form
    Implements IFdtContainer, IDtmEvents

    Private Const SYSTEM_TAG As String = "DTM1"
    Private Const USER_INFO As String = "<FDT><UserInformation userLevel=""planningEngineer"" name=""Frame""/></FDT>"

    ''' <summary>
    ''' The communication channel handed to the DTM, with the device behind it.
    ''' </summary>
    Public ReadOnly Channel As New CHartChannel(New CHartDevice())
    ''' <summary>
    ''' What the frame did and what the DTM reported, as shown in the log.
    ''' </summary>
    Public ReadOnly Events As New List(Of String)

    Private m_Dtm As Object
    Private m_strProgId As String
    Private m_nInvokeId As Integer
    Private m_FunctionIds As New List(Of String)
    Private WithEvents lstFunctions As New ListBox With {.Dock = DockStyle.Left, .Width = 250}
    Private lstLog As New ListBox With {.Dock = DockStyle.Fill, .HorizontalScrollbar = True}
    Private pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}

    <STAThread()> _
    Public Shared Sub Main(ByVal args As String())
        Dim frame As New CFdtFrame()
        If args.Length > 2 Then frame.Channel.Device.Load(args(2))
        frame.Start(args(0), If(args.Length > 1, args(1), ""))
        Application.Run(frame)
    End Sub

    Public Sub New()
        Text = "FDT Frame"
        ClientSize = New Drawing.Size(900, 500)
        Controls.Add(lstLog)
        Controls.Add(lstFunctions)
        Controls.Add(pnlButtons)
        AddButton("Open function", Sub() OpenFunction(SelectedFunction()))
        AddButton("Invoke function", Sub() InvokeFunction(SelectedFunction()))
        AddButton("About", AddressOf About)
        AddButton("Connect", AddressOf Connect)
        AddButton("Upload", AddressOf Upload)
        AddButton("Download", AddressOf Download)
        AddButton("Compare", Sub() Compare())
        AddButton("Device status", Sub() DeviceStatus())
        AddButton("Save...", Sub() WithFileDialog(New SaveFileDialog(), AddressOf SaveData))
        AddButton("Load...", Sub() WithFileDialog(New OpenFileDialog(), AddressOf LoadData))
    End Sub

    Private Sub AddButton(ByVal aText As String, ByVal aAction As Action)
        Dim button As New Button With {.Text = aText, .AutoSize = True}
        AddHandler button.Click, Sub(sender As Object, e As EventArgs) aAction()
        pnlButtons.Controls.Add(button)
    End Sub

    Private Shared Sub WithFileDialog(ByVal aDialog As FileDialog, ByVal aAction As Action(Of String))
        Using aDialog
            If aDialog.ShowDialog() = DialogResult.OK Then aAction(aDialog.FileName)
        End Using
    End Sub

    Private Function SelectedFunction() As String
        If lstFunctions.SelectedIndex < 0 Then Return ""
        Return m_FunctionIds(lstFunctions.SelectedIndex)
    End Function

    Private Sub lstFunctions_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lstFunctions.DoubleClick
        OpenFunction(SelectedFunction())
    End Sub

    ''' <summary>
    ''' Adds a line to the log (from any thread).
    ''' </summary>
    Private Sub Log(ByVal aText As String)
        SyncLock Events
            Events.Add(aText)
        End SyncLock
        OnUIThread(Sub() lstLog.Items.Add(aText))
    End Sub

    Private Sub OnUIThread(ByVal aAction As Action)
        If IsHandleCreated AndAlso InvokeRequired Then
            BeginInvoke(aAction)
        Else
            aAction()
        End If
    End Sub

    Private Function Logged(ByVal aCall As String, ByVal abResult As Boolean) As Boolean
        Log(aCall & ": " & abResult.ToString())
        Return abResult
    End Function

    Private Function Logged(ByVal aCall As String, ByVal aResult As String) As String
        Log(aCall & ": " & aResult)
        Return aResult
    End Function

    Private Function NextInvokeId() As String
        m_nInvokeId += 1
        Return "F" & m_nInvokeId.ToString()
    End Function

    ''' <summary>
    ''' The class whose ProgId or full name is aProgId, in the loaded assemblies or in those of
    ''' the frame's folder (the assembly named by the ProgId's first part first).
    ''' </summary>
    Public Shared Function CreateObject(ByVal aProgId As String) As Object
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim files As New List(Of String)(Directory.GetFiles(folder, "*.dll"))
        files.Insert(0, Path.Combine(folder, aProgId.Split("."c)(0) & ".dll"))
        Dim assemblies As New List(Of Assembly)(AppDomain.CurrentDomain.GetAssemblies())
        For i As Integer = 0 To assemblies.Count + files.Count - 1
            Try
                Dim candidate As Assembly = If(i < assemblies.Count, assemblies(i), Assembly.LoadFrom(files(i - assemblies.Count)))
                For Each t As Type In candidate.GetExportedTypes()
                    Dim progId As ProgIdAttribute = CType(Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute)), ProgIdAttribute)
                    If t.FullName = aProgId OrElse (progId IsNot Nothing AndAlso progId.Value = aProgId) Then
                        Return Activator.CreateInstance(t)
                    End If
                Next
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is BadImageFormatException OrElse TypeOf ex Is TypeLoadException OrElse TypeOf ex Is ReflectionTypeLoadException
            End Try
        Next
        Throw New TypeLoadException("No class with the ProgId " & aProgId)
    End Function

    Public ReadOnly Property Dtm() As Object
        Get
            Return m_Dtm
        End Get
    End Property

    ''' <summary>
    ''' Creates the DTM and runs it to Configured for the device type of that name (the first of
    ''' the DTM's device types when empty); lists its functions.
    ''' </summary>
    Public Function Start(ByVal aProgId As String, ByVal aDeviceTypeName As String) As Boolean
        Return CreateDtm(aProgId) AndAlso InitNew(aDeviceTypeName)
    End Function

    ''' <summary>
    ''' Creates a new DTM and hands it the frame.
    ''' </summary>
    Public Function CreateDtm(ByVal aProgId As String) As Boolean
        m_strProgId = aProgId
        m_Dtm = CreateObject(aProgId)
        CType(m_Dtm, UCOMIPersistStreamInit).InitNew()
        Return Logged("Environment", CType(m_Dtm, IDtm).Environment(SYSTEM_TAG, Me))
    End Function

    Public Function InitNew(ByVal aDeviceTypeName As String) As Boolean
        Dim info As New XmlDocument()
        info.LoadXml(CType(m_Dtm, IDtmInformation).GetInformation())
        Dim deviceType As XmlNode = info.SelectSingleNode(If(aDeviceTypeName = "", "//DtmDeviceType", "//DtmDeviceType[@name='" & aDeviceTypeName & "']"))
        If deviceType Is Nothing OrElse Not Logged("InitNew " & deviceType.Attributes("name").Value, CType(m_Dtm, IDtm).InitNew("<FDT>" & deviceType.OuterXml & "</FDT>")) Then Return False
        Return Configure()
    End Function

    Private Function Configure() As Boolean
        If Not Logged("Config", CType(m_Dtm, IDtm).Config(USER_INFO)) Then Return False
        ShowFunctions()
        Return True
    End Function

    ''' <summary>
    ''' Lists the functions of the DTM (functionId and label of each).
    ''' </summary>
    Private Sub ShowFunctions()
        Dim functions As New XmlDocument()
        functions.LoadXml(CType(m_Dtm, IDtm).GetFunctions("<FDT/>"))
        m_FunctionIds.Clear()
        lstFunctions.Items.Clear()
        For Each node As XmlElement In functions.SelectNodes("//Functions/*")
            m_FunctionIds.Add(node.GetAttribute("functionId"))
            lstFunctions.Items.Add(node.GetAttribute("label") & If(node.GetAttribute("enabled") = "false", " (disabled)", ""))
        Next
    End Sub

    Public ReadOnly Property FunctionIds() As IList(Of String)
        Get
            Return m_FunctionIds
        End Get
    End Property

    ''' <summary>
    ''' Opens the function in the DTM's GUI control, sited in a window of its own before Init as
    ''' a frame sites an ActiveX control; the window closes when the control agrees. Nothing when
    ''' the DTM has no control for the function.
    ''' </summary>
    Public Function OpenFunction(ByVal aFunctionId As String) As Form
        Dim functionCall As String = "<FDT><FunctionCall functionId=""" & aFunctionId & """/></FDT>"
        Dim progId As String = CType(m_Dtm, IDtmActiveXInformation).GetActiveXProgId(functionCall)
        If progId = "" Then
            Logged("GetActiveXProgId " & aFunctionId, False)
            Return Nothing
        End If
        Dim control As IDtmActiveXControl = CType(CreateObject(progId), IDtmActiveXControl)
        Dim window As New Form With {.Text = aFunctionId & " - " & SYSTEM_TAG}
        Dim activeX As Control = CType(control, Control)
        window.ClientSize = activeX.Size
        activeX.Dock = DockStyle.Fill
        window.Controls.Add(activeX)
        window.Show()
        If Not Logged("Init " & progId & " " & aFunctionId, control.Init(CType(m_Dtm, IDtm), functionCall)) Then
            window.Dispose()
            Return Nothing
        End If
        AddHandler window.FormClosing, Sub(sender As Object, e As FormClosingEventArgs) e.Cancel = Not control.PrepareToRelease()
        Return window
    End Function

    ''' <summary>
    ''' Asks the DTM to run the function itself (a function without user interface); the DTM
    ''' reports the end through OnInvokedFunctionFinished.
    ''' </summary>
    Public Function InvokeFunction(ByVal aFunctionId As String) As Boolean
        Return Logged("InvokeFunctionRequest " & aFunctionId, CType(m_Dtm, IDtm).InvokeFunctionRequest(NextInvokeId(), "<FDT><FunctionCall functionId=""" & aFunctionId & """/></FDT>"))
    End Function

    ''' <summary>
    ''' Shows the DTM's About box (a method of the DTM's own COM interface, called late bound).
    ''' </summary>
    Public Sub About()
        CallByName(m_Dtm, "AboutDialog", CallType.Method)
    End Sub

    ''' <summary>
    ''' Hands the channel to the DTM; the DTM connects when it first talks to the device.
    ''' </summary>
    Public Function Connect() As Boolean
        Return Logged("SetCommunication", CType(m_Dtm, IDtm).SetCommunication(Channel))
    End Function

    Public Function Upload() As Boolean
        Return Logged("UploadRequest", CType(m_Dtm, IDtmOnlineParameter).UploadRequest(NextInvokeId(), ""))
    End Function

    Public Function Download() As Boolean
        Return Logged("DownloadRequest", CType(m_Dtm, IDtmOnlineParameter).DownloadRequest(NextInvokeId(), ""))
    End Function

    ''' <summary>
    ''' The DTM compares its data set with the device (IDtmOnlineDiagnosis); its answer, logged.
    ''' </summary>
    Public Function Compare() As String
        Return Logged("Compare", CType(m_Dtm, IDtmOnlineDiagnosis).Compare())
    End Function

    Public Function DeviceStatus() As String
        Return Logged("GetDeviceStatus", CType(m_Dtm, IDtmOnlineDiagnosis).GetDeviceStatus())
    End Function

    Public Sub SaveData(ByVal aFileName As String)
        Using stream As New FileStream(aFileName, FileMode.Create)
            CType(m_Dtm, UCOMIPersistStreamInit).Save(New CComStream(stream), True)
        End Using
        Log("Saved " & aFileName)
    End Sub

    ''' <summary>
    ''' Creates the DTM again from the saved data and runs it to Configured.
    ''' </summary>
    Public Function LoadData(ByVal aFileName As String) As Boolean
        m_Dtm = CreateObject(m_strProgId)
        Using stream As New FileStream(aFileName, FileMode.Open)
            CType(m_Dtm, UCOMIPersistStreamInit).Load(New CComStream(stream))
        End Using
        Return Logged("Environment", CType(m_Dtm, IDtm).Environment(SYSTEM_TAG, Me)) AndAlso Configure()
    End Function

#Region "IFdtContainer, IDtmEvents"

    Public Function LockDataSet(ByVal systemTag As String) As Boolean Implements IFdtContainer.LockDataSet
        Return True
    End Function

    Public Function UnlockDataSet(ByVal systemTag As String) As Boolean Implements IFdtContainer.UnlockDataSet
        Return True
    End Function

    Public Sub OnErrorMessage(ByVal systemTag As String, ByVal errorMessage As String) Implements IDtmEvents.OnErrorMessage
        Log("Error: " & errorMessage)
    End Sub

    Public Sub OnFunctionChanged(ByVal systemTag As String) Implements IDtmEvents.OnFunctionChanged
        OnUIThread(AddressOf ShowFunctions)
    End Sub

    Public Sub OnInvokedFunctionFinished(ByVal invokeId As String, ByVal systemTag As String, ByVal success As Boolean) Implements IDtmEvents.OnInvokedFunctionFinished
        Log("Function finished: " & success.ToString())
    End Sub

    Public Sub OnUploadFinished(ByVal invokeId As String, ByVal success As Boolean) Implements IDtmEvents.OnUploadFinished
        Log("Upload finished: " & success.ToString())
    End Sub

    Public Sub OnDownloadFinished(ByVal invokeId As String, ByVal success As Boolean) Implements IDtmEvents.OnDownloadFinished
        Log("Download finished: " & success.ToString())
    End Sub

    Public Sub OnOnlineStateChanged(ByVal systemTag As String, ByVal onlineState As Boolean) Implements IDtmEvents.OnOnlineStateChanged
        Log("Online: " & onlineState.ToString())
    End Sub

    Public Sub OnParameterChanged(ByVal systemTag As String, ByVal parameter As String) Implements IDtmEvents.OnParameterChanged
    End Sub

    Public Sub OnPreparedToRelease(ByVal systemTag As String) Implements IDtmEvents.OnPreparedToRelease
    End Sub

    Public Sub OnPreparedToReleaseCommunication(ByVal systemTag As String) Implements IDtmEvents.OnPreparedToReleaseCommunication
    End Sub

    Public Function SaveRequest(ByVal systemTag As String) As Boolean Implements IDtmEvents.SaveRequest
        Return False
    End Function

    Public Sub OnItemListResponse(ByVal invokeId As String, ByVal response As String) Implements IDtmEvents.OnItemListResponse
    End Sub

    Public Sub OnReadResponse(ByVal invokeId As String, ByVal response As String) Implements IDtmEvents.OnReadResponse
    End Sub

    Public Sub OnWriteResponse(ByVal invokeId As String, ByVal response As String) Implements IDtmEvents.OnWriteResponse
    End Sub

#End Region

End Class
