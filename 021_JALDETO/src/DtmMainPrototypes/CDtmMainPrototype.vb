' Device DTM that fits its function menu, finish timestamps and a diagnostic maintenance window to
' the device described in XMLData\DTMDataModel.xml. That file's _VERSION table maps the device's
' manufacturer, type, subtype and version to the names of its _MAIN and _TREE tables. _MAIN maps
' keys to parameter IDs, and _TREE gives each function's online or offline state. When the FDT
' state changes, the tree data drives the function filter. Upload, download and parameter-update
' events read or write the main-table parameters in the runtime data model. Once open, the
' maintenance window mirrors connect, disconnect, abort and transaction traffic, and an optional
' expiry date blocks configuration.
Imports System.Xml

Imports System.Runtime.InteropServices

Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.FDT.Runtime.CRTDtmFunctions

Imports MIDETRA.DTM.DeviceDTM.Business

Imports MIDETRA.DTM.Global.Tracing
Imports IXRIRIO.TurboDataSet
Imports JALDETO.MaintenanceWindow

Namespace DtmMainPrototypes

    '-------------------------------------------------------------------------
    '
    ' CDtmMainPrototype
    '
    '-------------------------------------------------------------------------
    Public Class CDtmMainPrototype
        Inherits CDeviceDtm

#Region " Constant Declarations "

        ''' <summary>
        ''' This key and the next are matched against the Type column of the _MAIN table; the
        ''' matching Name is the ID of the parameter that receives the finish timestamp.
        ''' </summary>
        Private Const KEY_LAST_UPLOAD_FINISHED As String = "LAST_UPLOAD_FINISHED"
        Private Const KEY_LAST_DOWNLOAD_FINISHED As String = "LAST_DOWNLOAD_FINISHED"
        ''' <summary>
        ''' Cache of the device's _MAIN table, filled on first use by GetMainTableEntry; it stays
        ''' Nothing while no _VERSION row matches, so the load is retried on the next lookup.
        ''' </summary>
        Private m_MainTable As CTurboDataTable
        ''' <summary>
        ''' Optional _TREE column holding 0, 1 or 2 per function, read as eDtmFunctionState; if the
        ''' column is absent, every function counts as online and offline.
        ''' </summary>
        Private Const DTM_FUNCTION_STATE As String = "DTM_FUNCTION_STATE"
        ''' <summary>
        ''' Key whose _MAIN entry names the parameter that opens the maintenance window when it is 1
        ''' and closes it otherwise.
        ''' </summary>
        Private Const KEY_MAINTENANCE_WND As String = "MAINTENANCE_WINDOW"

        ''' <summary>
        ''' The open maintenance window, or Nothing; the communication handlers forward traffic to
        ''' it only while it is set.
        ''' </summary>
        Private m_pMaintenanceWnd As CMaintenanceWnd
        ''' <summary>
        ''' Parameter ID for the maintenance window with any &amp; removed; it is empty until
        ''' DecideToDisplayMaintenanceWnd finds it and is reused after that.
        ''' </summary>
        Private m_MaintWdwId As String
        ''' <summary>
        ''' Read only by IDtm_Config, and only when m_TimeRestrictionEnabled is True, which only the
        ''' second constructor sets.
        ''' </summary>
        Private m_ExpiryDate As DateTime
        Private m_TimeRestrictionEnabled As Boolean

#End Region

        ''' <summary>
        ''' Builds the DTM with a fresh context and no time limit.
        ''' </summary>
        Public Sub New(ByVal a_InstallationPath As String)
            MyBase.New(New CDtmContext, a_InstallationPath)
            m_pMaintenanceWnd = Nothing
            m_MaintWdwId = String.Empty
            m_TimeRestrictionEnabled = False
            Create()
        End Sub

        Public Sub New(ByVal a_InstallationPath As String, ByVal a_ExpiryDate As DateTime)
            MyBase.New(New CDtmContext, a_InstallationPath)
            m_pMaintenanceWnd = Nothing
            m_MaintWdwId = String.Empty
            m_TimeRestrictionEnabled = False
            ' Create runs while m_TimeRestrictionEnabled is still False, so the expiry date and
            ' the restriction take effect only after it returns.
            Create()
            m_ExpiryDate = a_ExpiryDate
            m_TimeRestrictionEnabled = True
        End Sub

        ''' <summary>
        ''' Returns the _MAIN table for the current device, or Nothing when no _VERSION row matches.
        ''' </summary>
        Private Function GetMainTable() As CTurboDataTable
            'Load the data model from file...
            Dim strXmlFile As String = RTContext.XmlHelpers.AppPath & "XMLData\DTMDataModel.xml"
            Dim dataSet As New CTurboDataSet
            Dim mainTable As CTurboDataTable

            Dim manufacturerIdIndex, deviceTypeIdIndex, subDeviceTypeIndex, strNameIndex, versionIndex As Integer
            ' The file is read and parsed again on every call; the result is cached by
            ' GetMainTableEntry, not here.
            dataSet.readXml(strXmlFile)

            Dim versionTable As CTurboDataTable = dataSet.getTable("_VERSION")

            ' Retreiving table name
            Dim row() As String = Nothing
            manufacturerIdIndex = versionTable.indexOfColumn("manufacturerId")
            deviceTypeIdIndex = versionTable.indexOfColumn("deviceTypeId")
            subDeviceTypeIndex = versionTable.indexOfColumn("subDeviceType")
            versionIndex = versionTable.indexOfColumn("version")
            ' The _MAIN cell of a _VERSION row holds the name of another table in the same data
            ' set.
            strNameIndex = versionTable.indexOfColumn("_MAIN")

            Dim i As Integer
            For i = 0 To versionTable.getRowCount - 1
                row = versionTable.getRow(i)
                ' All four cells must equal the device info as text, so numeric IDs are compared
                ' through ToString; the first matching row wins.
                If row(manufacturerIdIndex) = RTContext.DtmDeviceInfo.ManufacturerId.ToString And row(deviceTypeIdIndex) = RTContext.DtmDeviceInfo.DeviceTypeId.ToString And row(subDeviceTypeIndex) = RTContext.DtmDeviceInfo.SubDeviceType And row(versionIndex) = RTContext.DtmDeviceInfo.DeviceVersion Then
                    mainTable = dataSet.getTable(row(strNameIndex))
                    Exit For
                End If
            Next
            ' Still Nothing here when the loop found no matching row.
            Return mainTable
        End Function

        ''' <summary>
        ''' Same lookup as GetMainTable but follows the _TREE column; nothing is cached, so each
        ''' call rereads the file.
        ''' </summary>
        Private Function GetTreeTable() As CTurboDataTable
            Dim manufacturerIdIndex, deviceTypeIdIndex, subDeviceTypeIndex, strNameIndex, versionIndex As Integer
            Dim strXmlFile As String = RTContext.XmlHelpers.AppPath & "XMLData\DTMDataModel.xml"
            Dim dataSet As New CTurboDataSet
            Dim treeTable As CTurboDataTable

            dataSet.readXml(strXmlFile)

            Dim versionTable As CTurboDataTable = dataSet.getTable("_VERSION")

            Dim row() As String = Nothing
            manufacturerIdIndex = versionTable.indexOfColumn("manufacturerId")
            deviceTypeIdIndex = versionTable.indexOfColumn("deviceTypeId")
            subDeviceTypeIndex = versionTable.indexOfColumn("subDeviceType")
            versionIndex = versionTable.indexOfColumn("version")
            strNameIndex = versionTable.indexOfColumn("_TREE")

            Dim i As Integer
            For i = 0 To versionTable.getRowCount - 1
                row = versionTable.getRow(i)
                If row(manufacturerIdIndex) = RTContext.DtmDeviceInfo.ManufacturerId.ToString And row(deviceTypeIdIndex) = RTContext.DtmDeviceInfo.DeviceTypeId.ToString And row(subDeviceTypeIndex) = RTContext.DtmDeviceInfo.SubDeviceType And row(versionIndex) = RTContext.DtmDeviceInfo.DeviceVersion Then
                    treeTable = dataSet.getTable(row(strNameIndex))
                    Exit For
                End If
            Next
            Return treeTable
        End Function

        ''' <summary>
        ''' Returns the Name of the first _MAIN row whose Type equals aKey, or Nothing when the
        ''' table is missing.
        ''' </summary>
        Private Function GetMainTableEntry(ByVal aKey As String) As String
            Dim MainTable As CTurboDataTable
            If m_MainTable Is Nothing Then
                m_MainTable = GetMainTable()
                MainTable = m_MainTable
            Else
                MainTable = m_MainTable
            End If
            If MainTable Is Nothing Then
                Return Nothing
            End If
            For i As Integer = 0 To MainTable.getRowCount - 1
                ' If no row matches, the loop ends and the function returns its default value,
                ' Nothing.
                If MainTable.getItem("Type", i) = aKey Then
                    Return MainTable.getItem("Name", i)
                End If
            Next i
        End Function

        ''' <summary>
        ''' Writes aValue to the data-model parameter with ID aId; any exception, including one from
        ''' a failed lookup, is traced and swallowed, so the caller sees no failure.
        ''' </summary>
        Private Sub SetDbValue(ByVal aId As String, ByVal aValue As Object)
            Try
                Dim paramAll As IRTParameterList = RTContext.DataModel.GetParameterList("", Nothing)
                Dim myParam As IRTParameter = paramAll.Lookup(aId)
                myParam.Value = aValue
            Catch ex As System.Exception
                Tracer.ReportException(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the parameter with ID aId, or Nothing if the lookup throws, because the Catch
        ''' block leaves the return value unset.
        ''' </summary>
        Private Function GetDbValue(ByVal aId As String) As IRTParameter
            Try
                Dim paramAll As IRTParameterList = RTContext.DataModel.GetParameterList("", Nothing)
                Dim myParam As IRTParameter = paramAll.Lookup(aId)
                Return myParam
            Catch ex As System.Exception
                Tracer.ReportException(ex)
            End Try
        End Function

        ''' <summary>
        ''' Values mirror the integers stored in the DTM_FUNCTION_STATE column.
        ''' </summary>
        Private Enum eDtmFunctionState
            dfs_OnlineOffline = 0
            dfs_OfflineOnly = 1
            dfs_OnlineOnly = 2
        End Enum

        ''' <summary>
        ''' Maps a function node's functionId attribute to the state in its _TREE row. A missing
        ''' column, missing row or empty cell gives dfs_OnlineOffline; a cell of "2" gives
        ''' dfs_OnlineOnly.
        ''' </summary>
        Private Function GetDtmFunctionState(ByVal a_FunctionNode As XmlNode) As eDtmFunctionState
            Dim treeTable As CTurboDataTable = GetTreeTable()
            If treeTable.containsColumn(DTM_FUNCTION_STATE) Then
                Dim dtmFunctionStateIndex As Integer = treeTable.indexOfColumn(DTM_FUNCTION_STATE)
                Dim row() As String = treeTable.findRow("ID", a_FunctionNode.Attributes.GetNamedItem("functionId").Value)
                If row Is Nothing Then
                    Return eDtmFunctionState.dfs_OnlineOffline
                End If
                If row(dtmFunctionStateIndex) <> String.Empty Then

                    ' Integer.Parse throws on non-numeric text; a number outside 0 to 2 matches no
                    ' Case, so the function returns the enum default 0, dfs_OnlineOffline.
                    Select Case Integer.Parse(row(dtmFunctionStateIndex))
                        Case 0
                            Return eDtmFunctionState.dfs_OnlineOffline
                        Case 1
                            Return eDtmFunctionState.dfs_OfflineOnly
                        Case 2
                            Return eDtmFunctionState.dfs_OnlineOnly
                    End Select
                Else
                    Return eDtmFunctionState.dfs_OnlineOffline
                End If
            Else
                Return eDtmFunctionState.dfs_OnlineOffline
            End If
        End Function

        ''' <summary>
        ''' Functions are always enabled; fsfAvailable is added only when the function's state
        ''' allows the current mode. For example, a dfs_OfflineOnly function in
        ''' dfsOnline gets fsfEnabled alone.
        ''' </summary>
        Private Function GetStatusFlags(ByVal a_FunctionNode As XmlNode) As RTFunctionStatusFlags
            Select Case FdtState
                ' Only dfsOnline counts as online. Every other state falls to Case Else and is
                ' treated as offline.
                Case CRTDtmInterface.RTDtmFdtState.dfsOnline
                    ' Or does not short-circuit, so GetDtmFunctionState runs twice here, and the
                    ' XML file is reread each time.
                    If GetDtmFunctionState(a_FunctionNode) = eDtmFunctionState.dfs_OnlineOffline Or GetDtmFunctionState(a_FunctionNode) = eDtmFunctionState.dfs_OnlineOnly Then
                        Return RTFunctionStatusFlags.fsfAvailable Or RTFunctionStatusFlags.fsfEnabled
                    Else
                        Return RTFunctionStatusFlags.fsfEnabled
                    End If

                Case Else
                    ' In the offline case, dfs_OnlineOnly functions lose fsfAvailable and keep
                    ' only fsfEnabled.
                    If GetDtmFunctionState(a_FunctionNode) = eDtmFunctionState.dfs_OnlineOffline Or GetDtmFunctionState(a_FunctionNode) = eDtmFunctionState.dfs_OfflineOnly Then
                        Return RTFunctionStatusFlags.fsfAvailable Or RTFunctionStatusFlags.fsfEnabled
                    Else
                        Return RTFunctionStatusFlags.fsfEnabled
                    End If
            End Select
        End Function

        ''' <summary>
        ''' Rebuilds the filter entry for each standard and ordinary function the function manager
        ''' lists, using GetStatusFlags for each one.
        ''' </summary>
        Private Sub SetFunctionFilter()
            ' set selected function state
            ' RTFS_ERROR     - function not defined by DTM
            ' RTFS_DISABLED  - disabled function
            ' RTFS_AVAILABLE - available function
            ' RTFS_ENABLED   - enabled function
            Dim m_objFunctionManager As CRTDtmFunctions = RTContext.FunctionMan.DtmFunctions
            Dim objFDTMenuXML As New Xml.XmlDocument
            ' The manager's function list is serialized to XML and parsed again so that its nodes
            ' can be selected by path.
            objFDTMenuXML.LoadXml(m_objFunctionManager.CreateXML(RTContext, "DTMFunctions", Global.MIDETRA.DTM.FDT.Runtime.CRTOperationPhase.RTDtmOperationPhase.fpdFunctionObject))
            ' Standard functions are handled first, ordinary ones by the second query below; each
            ' node's fdt:name attribute names the function to the manager.
            Dim SelectedNodes As XmlNodeList = RTContext.XmlHelpers.SelectNodes(objFDTMenuXML.DocumentElement, "Functions//StandardFunction", False, Nothing)
            Dim FuncNode As XmlNode
            If SelectedNodes.Count > 0 Then
                For Each FuncNode In SelectedNodes
                    m_objFunctionManager.SetFunctionFilter(FuncNode.Attributes.GetNamedItem("fdt:name").Value, GetStatusFlags(FuncNode), False, Global.MIDETRA.DTM.FDT.Runtime.CRTOperationPhase.RTDtmOperationPhase.fpdAll)
                Next
            End If
            SelectedNodes = RTContext.XmlHelpers.SelectNodes(objFDTMenuXML.DocumentElement, "Functions//Function", False, Nothing)
            If SelectedNodes.Count > 0 Then
                For Each FuncNode In SelectedNodes
                    m_objFunctionManager.SetFunctionFilter(FuncNode.Attributes.GetNamedItem("fdt:name").Value, GetStatusFlags(FuncNode), False, Global.MIDETRA.DTM.FDT.Runtime.CRTOperationPhase.RTDtmOperationPhase.fpdAll)
                Next
            End If
            m_objFunctionManager = Nothing
        End Sub

        ''' <summary>
        ''' Adds behavior to four events and passes every other event to the base handler; the base
        ''' handler runs first, except on FdtStateChanged.
        ''' </summary>
        Public Overrides Sub DtmEvent(ByVal aEvent As MIDETRA.DTM.FDT.Runtime.CRTDtmInterface.RTDtmEventType, Optional ByVal aEventParameter As Object = Nothing)
            Dim StrInfoParameters As String = String.Empty

            Select Case aEvent
                Case CRTDtmInterface.RTDtmEventType.ReversableParamUpdateEnd
                    MyBase.DtmEvent(aEvent, aEventParameter)
                    ' A finished parameter update may have changed the maintenance-window
                    ' parameter, so its value is checked again here.
                    DecideToDisplayMaintenanceWnd()

                Case CRTDtmInterface.RTDtmEventType.DownloadFinished
                    MyBase.DtmEvent(aEvent, aEventParameter)
                    ' CBool of Nothing is False, so a finish event without a parameter writes no
                    ' timestamp.
                    If CBool(aEventParameter) Then
                        StrInfoParameters = GetMainTableEntry(KEY_LAST_DOWNLOAD_FINISHED)
                    End If

                Case CRTDtmInterface.RTDtmEventType.UploadFinished
                    MyBase.DtmEvent(aEvent, aEventParameter)
                    If CBool(aEventParameter) Then
                        StrInfoParameters = GetMainTableEntry(KEY_LAST_UPLOAD_FINISHED)
                    End If

                Case CRTDtmInterface.RTDtmEventType.FdtStateChanged
                    ' Relies on the enum order: every state from dfsConfigured upward except
                    ' dfsGoingOnline. Filters are applied before the base handler sees
                    ' the state change.
                    If (FdtState >= CRTDtmInterface.RTDtmFdtState.dfsConfigured) And (FdtState <> CRTDtmInterface.RTDtmFdtState.dfsGoingOnline) Then
                        SetFunctionFilter()
                    End If
                    MyBase.DtmEvent(aEvent, aEventParameter)
                Case Else
                    MyBase.DtmEvent(aEvent, aEventParameter)
            End Select

            ' A Nothing result from GetMainTableEntry compares equal to String.Empty in VB, so a
            ' missing key skips the write.
            If StrInfoParameters <> String.Empty Then
                Try
                    ' The parameter ID loses any & characters; the time uses the RFC1123 pattern
                    ' with the invariant culture, so day and month names do not depend on the
                    ' user's locale.
                    SetDbValue(StrInfoParameters.Replace("&", ""), Date.Now.ToString(System.Globalization.DateTimeFormatInfo.CurrentInfo.RFC1123Pattern, System.Globalization.CultureInfo.InvariantCulture))
                Catch ex As Exception
                    RTContext.Tracer.ReportException(ex)
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Shows the assembly version of this object's runtime type, so a subclass in another
        ''' assembly reports its own version; without a context, only the prefix text is shown.
        ''' </summary>
        Public Overrides Sub AboutDialog()
            Dim strAboutText As String = "Developer DTM Version: "
            If RTContext Is Nothing = False Then
                Dim ver As Version = Reflection.Assembly.GetAssembly(Me.GetType).GetName.Version
                If ver IsNot Nothing Then
                    strAboutText += String.Format("{0}.{1}.{2}.{3}", ver.Major, ver.Minor, ver.Build, ver.Revision)
                Else
                    strAboutText += "not yet accessible"
                End If
            End If
            MessageBox.Show(strAboutText, "About Developer DTM")
        End Sub

        '-------------------------------------------------------------------------
        '
        ' Handling of conventional DTM methods 
        '
        '-------------------------------------------------------------------------
        Protected Overrides Function IDtm_Config(ByVal userInfo As String) As Boolean
            ' This method is called from framework to display device specific settings.

            ' Trace entry
            Tracer.EnterMethod(System.Reflection.MethodInfo.GetCurrentMethod(), userInfo)
            ' This starting False is what the caller gets if an exception is caught below.
            IDtm_Config = False

            Try
                ' With a time limit, the base configuration must succeed and the current time must
                ' be before the expiry; after expiry the user is told and False is returned.
                If (m_TimeRestrictionEnabled) Then
                    If (MyBase.IDtm_Config(userInfo)) Then
                        If (Date.Now < m_ExpiryDate) Then
                            Return True
                        Else
                            ' FDT harness is displayed here in this window, therefore ownerowndow is set to nothing
                            MessageBox.Show("The evaluation time has expired for safety reasons." & ControlChars.NewLine _
                                   & "Contact the manufacturer to get a released version.", RTContext.DtmDeviceInfo.DeviceName & " Betaversion!")
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    Return MyBase.IDtm_Config(userInfo)
                End If
            Catch ex As System.Exception
                RTContext.Tracer.ReportException(ex)
            Finally
                RTContext.Tracer.LeaveMethod(IDtm_Config)
            End Try
        End Function

        '-------------------------------------------------------------------------
        '
        ' Handling of events IFdtCommunicationEvents 
        '
        '-------------------------------------------------------------------------

        Protected Overloads Overrides Sub IFdtCommunicationEvents_OnConnectResponse(ByVal InvokeId As String, ByVal Response As String)
            ' Trace entry
            Tracer.EnterMethod(System.Reflection.MethodInfo.GetCurrentMethod(), InvokeId, Response)

            ' The window display is optional and its failures are only traced; the base handler
            ' always runs in Finally, after the window has been updated.
            Try
                If Not m_pMaintenanceWnd Is Nothing Then
                    m_pMaintenanceWnd.DisplayInfo(MMaintenanceWindowEnums.MaintenanceMsgSender.mmsOnConnectResponse, Response)
                End If
            Catch ex As Exception
                Tracer.ReportException(ex)
            Finally
                MyBase.IFdtCommunicationEvents_OnConnectResponse(InvokeId, Response)
                Tracer.LeaveMethod()
            End Try
        End Sub

        Protected Overloads Overrides Sub IFdtCommunicationEvents_OnDisconnectResponse(ByVal InvokeId As String, ByVal Response As String)
            ' Trace entry
            Tracer.EnterMethod(System.Reflection.MethodInfo.GetCurrentMethod(), InvokeId, Response)

            ' Disconnect responses go to the window the same way as connect responses, and Finally
            ' still guarantees the base call.
            Try
                If Not m_pMaintenanceWnd Is Nothing Then
                    m_pMaintenanceWnd.DisplayInfo(MMaintenanceWindowEnums.MaintenanceMsgSender.mmsOnDisconnectResponse, Response)
                End If
            Catch ex As Exception
                Tracer.ReportException(ex)
            Finally
                MyBase.IFdtCommunicationEvents_OnDisconnectResponse(InvokeId, Response)
                Tracer.LeaveMethod()
            End Try
        End Sub

        Protected Overloads Overrides Sub IFdtCommunicationEvents_OnAbort(ByVal CommunicationReference As String)
            ' Trace entry
            Tracer.EnterMethod(System.Reflection.MethodInfo.GetCurrentMethod(), CommunicationReference)

            ' For an abort, the window gets the communication reference instead of a response
            ' text.
            Try
                If Not m_pMaintenanceWnd Is Nothing Then
                    m_pMaintenanceWnd.DisplayInfo(MMaintenanceWindowEnums.MaintenanceMsgSender.mmsOnAbort, CommunicationReference)
                End If
            Catch ex As Exception
                Tracer.ReportException(ex)
            Finally
                MyBase.IFdtCommunicationEvents_OnAbort(CommunicationReference)
                Tracer.LeaveMethod()
            End Try
        End Sub

        Protected Overloads Overrides Sub IFdtCommunicationEvents_OnTransactionResponse(ByVal InvokeId As String, ByVal Response As String)
            ' Trace entry
            Tracer.EnterMethod(System.Reflection.MethodInfo.GetCurrentMethod(), InvokeId, Response)

            ' Incoming transaction responses; the matching outgoing requests arrive through
            ' TransactionRequestSent.
            Try
                If Not m_pMaintenanceWnd Is Nothing Then
                    m_pMaintenanceWnd.DisplayInfo(MMaintenanceWindowEnums.MaintenanceMsgSender.mmsOnTransactionResponse, Response)
                End If
            Catch ex As Exception
                Tracer.ReportException(ex)
            Finally
                MyBase.IFdtCommunicationEvents_OnTransactionResponse(InvokeId, Response)
                Tracer.LeaveMethod()
            End Try
        End Sub

        ''' <summary>
        ''' Opens the maintenance window when its parameter reads 1 and closes it for any other
        ''' value.
        ''' </summary>
        Private Sub DecideToDisplayMaintenanceWnd()
            If m_MaintWdwId = String.Empty Then
                ' The ID is fetched once and cached; while the _MAIN entry is missing it compares
                ' equal to empty, and the lookup repeats on each call.
                m_MaintWdwId = Replace(GetMainTableEntry(KEY_MAINTENANCE_WND), "&", "")
            End If

            If m_MaintWdwId = String.Empty Then
                ' Both warnings leave an already open window as it is.
                RTContext.Tracer.ReportMessage("Cannot find parameter ID for the maintenance window in the _MAIN table, maybe it has been forgotten!", ITracer.RTSeverity.Warning)
            ElseIf GetDbValue(m_MaintWdwId) Is Nothing Then
                RTContext.Tracer.ReportMessage("Cannot find the maintenance window parameter in the parameter list.", ITracer.RTSeverity.Warning)
            Else
                ' CInt throws if the value cannot be converted to an integer, and nothing here
                ' catches that.
                Select Case CInt(GetDbValue(m_MaintWdwId).Value)
                    Case 1
                        ' A window that is already open is kept, so repeated values of 1 do not
                        ' open a second one.
                        If m_pMaintenanceWnd Is Nothing Then
                            m_pMaintenanceWnd = New CMaintenanceWnd
                            m_pMaintenanceWnd.Init("Vendor = " & RTContext.DtmDeviceInfo.DeviceVendor & ",  Device Name = " & RTContext.DtmDeviceInfo.DeviceName, RTContext.XmlHelpers.AppPath)
                            m_pMaintenanceWnd.Show()
                            RTContext.Tracer.ReportMessage("Maintenance window opened", ITracer.RTSeverity.Info)
                        End If
                    Case Else
                        If m_pMaintenanceWnd Is Nothing Then
                        Else
                            m_pMaintenanceWnd.ExternalCloseRequest()
                            ' Dropping the reference lets a later value of 1 create a fresh
                            ' window.
                            m_pMaintenanceWnd = Nothing
                            ' After closing, the parameter is reset to 0, so it no longer reads as
                            ' a request to open the window.
                            SetDbValue(m_MaintWdwId, 0)
                            RTContext.Tracer.ReportMessage("Maintenance window closed", ITracer.RTSeverity.Info)
                        End If
                End Select
            End If
        End Sub

        '-------------------------------------------------------------------------
        '
        ' Handling of conventional DTM methods 
        '
        '-------------------------------------------------------------------------
        Protected Overrides Function IDtm_PrepareToRelease() As Boolean
            ' Trace entry
            Tracer.EnterMethod(System.Reflection.MethodInfo.GetCurrentMethod())

            ' Release and close dialog
            Try
                ' close all forms
                If Not m_pMaintenanceWnd Is Nothing Then
                    ' The window is asked to close before the base release runs; an exception
                    ' skips the base call and returns False.
                    m_pMaintenanceWnd.ExternalCloseRequest()
                End If
                Return MyBase.IDtm_PrepareToRelease()

            Catch ex As Exception
                Tracer.ReportException(ex)
            Finally
                ' Trace exit
                Tracer.LeaveMethod(IDtm_PrepareToRelease)
            End Try
        End Function

        '-------------------------------------------------------------------------
        ' 
        ' Communication object
        '
        '-------------------------------------------------------------------------

        Protected Overloads Overrides Function CreateFdtCommunicationInterface(ByVal aRtContext As CRTContext) As CDtmFdtCommunicationInterface
            ' Uses this DTM's own communication interface, whose TransactionRequestSent event
            ' feeds outgoing requests to the maintenance window.
            Dim myInstance As New CJaldetoDtmFdtCommunicationInterface(aRtContext)
            AddHandler myInstance.TransactionRequestSent, AddressOf TransactionRequestSent
            Return CType(myInstance, CDtmFdtCommunicationInterface)
        End Function

        ''' <summary>
        ''' Handler for outgoing transaction requests; it does nothing while no maintenance window
        ''' is open.
        ''' </summary>
        Sub TransactionRequestSent(ByVal s As Object, ByVal req As String)
            If Not m_pMaintenanceWnd Is Nothing Then
                m_pMaintenanceWnd.DisplayInfo(MMaintenanceWindowEnums.MaintenanceMsgSender.mmsTransactionRequest, req)
            End If
        End Sub
    End Class

End Namespace
