Option Strict On
Option Explicit On
Option Infer Off

Imports MIDETRA.DTM.FDT.Channels
Imports MIDETRA.DTM.FDT.Runtime.Binary
Imports MIDETRA.DTM.Global.ArrayHelpers
Imports MIDETRA.DTM.Global.Extensions
Imports MIDETRA.DTM.Global.Tracing
Imports Jigfdt.COMInterop
Imports Jigfdt.Fdt100

''' <summary>
''' Provides the dtm interface functions
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Partial Public MustInherit Class CRTDtmInterface
    Inherits CRTInterfaceWrapper
    Implements UCOMIPersistStreamInit, IDtmChannel, IDtm, IFdtEvents, IDtmInformation, IDtmOnlineParameter, IDtmParameter, IFdtCommunicationEvents, IDtmActiveXInformation, IDtmDocumentation, IDtmDiagnosis, IDtmOnlineDiagnosis, IDtm2, IFdtCommunicationEvents2, IDtmInformation2, IDtmSingleInstanceDataAccess, IDtmSingleDeviceDataAccess

    ''' <summary>
    ''' Handles a change of the communication state
    ''' </summary>
    ''' <param name="aNewState">The new communication state</param>
    ''' <param name="aOldState">The previous communication state</param>
    Private Sub ChangeCommState(ByVal aNewState As CRTCommunicator.RTCommunicatorCommState, ByVal aOldState As CRTCommunicator.RTCommunicatorCommState)
        Tracer.ReportMessage(Tracer.CurrentMethod, aOldState, "OldState")
        Tracer.ReportMessage(Tracer.CurrentMethod, aNewState, "NewState")
        ' Posted asynchronously through the call queue and resolved by the method name
        ' "DtmEvent", with the old state as parameter. The base DtmEvent takes no action for
        ' CommStateChanged.
        m_InQueue.AsyncInvoke(Me, "DtmEvent", RTDtmEventType.CommStateChanged, aOldState)
    End Sub

    ''' <summary>
    ''' Activates the interface after loading data from the container
    ''' </summary>
    ''' <param name="systemTag">
    ''' System identifier
    ''' </param>
    ''' <param name="container">
    ''' FDT container
    ''' </param>
    ''' <param name="frameInfo">
    ''' Optional
    ''' Container information string
    ''' </param>
    Protected Overridable Function SetEnvironment(ByVal systemTag As String, ByVal container As Jigfdt.Fdt100.IFdtContainer, ByVal frameInfo As String) As Boolean
        ' Shared by Environment, which passes no frame info, and Environment2. The frame
        ' version starts at the default and is only raised when frame info is given and can be
        ' read. DtmFdtVersion, used further down, depends on this value being set first.
        With RTContext
            .SystemTag = systemTag
            .FDTContainer.FdtContainer = container
            .FDTContainer.FrameFdtVersion = CRTFdtVersionInfo.DefaultFdtVersion

            If frameInfo <> "" Then
                ' FDT 1.2.1 DTM
                Dim fdtVersionInfo As New CRTFdtVersionInfo()
                ' Unreadable frame info fails the whole call. The caller then releases the
                ' environment.
                If Not fdtVersionInfo.ReadXML(frameInfo, RTContext) Then
                    Return False
                End If

                If fdtVersionInfo.FrameFdtVersion.Equals("1.2.0.1") AndAlso _
                   Environment.CommandLine.IndexOf("PACTware 3.6\App\PACTware.exe") >= 0 Then
                    ' pactware 3.6 beta fix
                    fdtVersionInfo.FrameFdtVersion.Parse("1.2.1.0")
                End If

                .FDTContainer.FrameFdtVersion = fdtVersionInfo.FrameFdtVersion
            End If

            ' Only Load puts the DTM into ExistingCreated, so the property bag stored by that
            ' Load is expected here. After InitNew the state becomes NewEnabled, and
            ' IDtm.InitNew chooses the device type later.
            If FdtState = RTDtmFdtState.dfsExistingCreated Then
                ' read data from property bag
                If m_PropertyBag Is Nothing Then
                    Tracer.ReportMessage(NO_PROPERTYBAG_LOADED)
                    ReleaseEnvironment()
                    Return False
                End If

                ' get and analyze DTM information 
                Dim dtmInit As New CRTDtmInit()
                dtmInit.ReadFromPropBag(m_PropertyBag)

                Dim oldDataSetFormatId As String = Nothing
                Dim newDataSetFormatId As String = Nothing

                ' Read before UpdateDeviceInformation, which replaces the current format.
                ' UpdateLoadedDataSet can then see both the stored format and the format in
                ' use.
                oldDataSetFormatId = dtmInit.CurrentDataSetFormat.ID

                ' An unknown device type or data set format stops activation. The environment
                ' is released and the state stays ExistingCreated.
                If Not UpdateDeviceInformation(dtmInit) Then
                    ReleaseEnvironment()
                    Return False
                End If

                ' Written back so the device type information in the bag matches what was
                ' found for this DTM before the data model and instance data are read from it.
                dtmInit.WriteToPropBag(m_PropertyBag)
                newDataSetFormatId = dtmInit.CurrentDataSetFormat.ID

                ' Relies on the frame version stored above.
                If DtmFdtVersion.Includes(CRTFdtVersionInfo.FdtVersion121) Then
                    .XmlHelpers.PreferredSchemaSubDirectories = dtmInit.BusCategories
                End If

                ' initialize new datamodel
                .DataModel.CreateDataModel(dtmInit)

                ' load DTM information
                If ProhibitKeyOperation(RTKeyOperation.LoadData) Then
                    ' init DTM instance (or with plugged DLL data)
                    m_PropertyBag.Clear()
                    ' With loading prohibited, the stored instance data is dropped, and only
                    ' the device type information remains for the steps below.
                    dtmInit.WriteToPropBag(m_PropertyBag)
                End If

                ' notification of data loaded
                UpdateLoadedDataSet(m_PropertyBag, oldDataSetFormatId, newDataSetFormatId)

                ' read instance data from property bag
                .DtmDataState.ReadFromPropBag(m_PropertyBag)
                ' The data has just been loaded from the frame's stream, so it starts out as
                ' not dirty.
                .DtmDataState.DataPersistState = IRTPersist.RTDataPersistState.dpsPersistent

                ' release property bag temp. data
                m_PropertyBag.Clear()
                ' The bag is only needed for this one activation. A later activation needs a
                ' new Load to supply it again.
                m_PropertyBag = Nothing

                ' change state
                ChangeFdtState(RTDtmFdtState.dfsRunning)
            Else
                ' initialize new DTM instance
                ChangeFdtState(RTDtmFdtState.dfsNewEnabled)
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' releases the environment after activating
    ''' </summary>
    Protected Overridable Sub ReleaseEnvironment()
        With RTContext
            ' Only undoes the system tag and container set by SetEnvironment. The frame
            ' version, data model and instance data are left as they are.
            .SystemTag = ""
            .FDTContainer.FdtContainer = Nothing
        End With
    End Sub


    ''' <summary>
    ''' Will try to unlock incoming calls from frame
    ''' </summary>
    Protected Sub SafeUnlockInQueue()
        ' Used in Finally blocks, so a failing unlock is only traced and never replaces the
        ' method's result or exception.
        Try
            m_InQueue.UnlockQueue()
        Catch ex As Exception
            Tracer.ReportException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Changes the current state of the dtm
    ''' </summary>
    ''' <param name="aNewState">
    ''' New state of the dtm
    ''' </param>
    ''' <param name="aStateParameter">
    ''' Additional information
    ''' </param>
    Protected Sub ChangeFdtState(ByVal aNewState As RTDtmFdtState, Optional ByVal aStateParameter As Object = Nothing)
        ' Setting the current state again does nothing. No trace, no container notification
        ' and no FdtStateChanged event are sent.
        If aNewState = m_FdtState Then
            Exit Sub
        End If

        Dim oldState As RTDtmFdtState = m_FdtState

        m_FdtState = aNewState
        Tracer.ReportMessage(Tracer.CurrentMethod, m_FdtState, "changed FDT state to")

        If m_FdtState = RTDtmFdtState.dfsRunning Then
            With RTContext.DtmDeviceInfo
                Tracer.ReportMessage(String.Format("DTM for device type Manufacturer={0} DeviceType={1} SubDeviceType={2} now running.", _
                                                   .ManufacturerId, _
                                                   .DeviceTypeId, _
                                                   .SubDeviceType))
            End With
        End If
        ' Only the new state decides whether the container is told here. Transitions into any
        ' other state, for example back to Configured, send no container notification.
        If (aNewState = RTDtmFdtState.dfsCommunicationSet) OrElse _
           (aNewState = RTDtmFdtState.dfsGoingOnline) OrElse _
           (aNewState = RTDtmFdtState.dfsOnline) OrElse _
           (aNewState = RTDtmFdtState.dfsGoingOffline) Then
            With RTContext
                Dim fdtStateChangeSent As Boolean = False
                ' FDT 1.2.1 frames get the state-change XML with the previous state and, when
                ' present, the communication error info. Older frames only get the online
                ' flag.
                If DtmFdtVersion.Includes(CRTFdtVersionInfo.FdtVersion121) Then
                    ' Create FDT State Change XML DataObject
                    Dim stateChangeXMLObj As New CRTDtmStateChange()
                    stateChangeXMLObj.CurrentState = aNewState
                    stateChangeXMLObj.PreviousState = oldState
                    ' Only an RTFdtCommErrorInfo parameter is carried into the XML. A
                    ' parameter of any other type is ignored.
                    If aStateParameter IsNot Nothing Then
                        If TypeOf (aStateParameter) Is Comm.CRTCommPacket.RTFdtCommErrorInfo Then
                            stateChangeXMLObj.CommErrorInfo = CType(aStateParameter, Comm.CRTCommPacket.RTFdtCommErrorInfo)
                        End If
                    End If
                    Dim stateChangeXML As String = stateChangeXMLObj.CreateXML(RTContext)
                    If stateChangeXML.Length > 0 Then
                        .FDTContainer.OnStateChanged(.SystemTag, stateChangeXML)
                    End If
                    ' This flag is set even when the XML came out empty, so an empty XML sends
                    ' neither the 1.2.1 notification nor the older online flag.
                    fdtStateChangeSent = True
                End If
                ' For older frames, Online and GoingOffline count as online, and the frame is
                ' only told when that boundary is crossed. Example: CommunicationSet to
                ' GoingOnline sends nothing, GoingOnline to Online sends True, and
                ' GoingOffline to CommunicationSet sends False.
                If Not fdtStateChangeSent Then
                    ' Inform the container about the online state change
                    Dim wasOnline As Boolean = (oldState = RTDtmFdtState.dfsOnline) OrElse (oldState = RTDtmFdtState.dfsGoingOffline)
                    Dim willBeOnline As Boolean = (aNewState = RTDtmFdtState.dfsOnline) OrElse (aNewState = RTDtmFdtState.dfsGoingOffline)
                    If willBeOnline <> wasOnline Then
                        .FDTContainer.OnOnlineStateChanged(.SystemTag, willBeOnline)
                    End If
                End If
            End With
        End If

        ' The event goes out after the container has been informed and before the single-data
        ' queue is locked or unlocked.
        DtmEvent(RTDtmEventType.FdtStateChanged, oldState)

        ' Entering GoingOffline stops new device accesses from starting. Leaving GoingOffline,
        ' in any direction, lets the queued ones continue.
        If aNewState = RTDtmFdtState.dfsGoingOffline Then
            ' do not start a sent task after goint offline
            RTContext.DtmSingleData.LockDeviceAccessQueue()
        ElseIf oldState = RTDtmFdtState.dfsGoingOffline Then
            ' continue to process single data queue
            RTContext.DtmSingleData.UnlockDeviceAccessQueue()
        End If
    End Sub

    ''' <summary>
    ''' defines the current state of the dtm
    ''' </summary>
    Private m_FdtState As RTDtmFdtState = RTDtmFdtState.dfsUp
    ''' <summary>
    ''' returns the current state
    ''' </summary>
    Public ReadOnly Property FdtState() As RTDtmFdtState
        Get
            Return m_FdtState
        End Get
    End Property

    ''' <summary>
    ''' contains incoming calls from the frame
    ''' </summary>
    Private m_InQueue As New CRTCallQueue(True)
    ''' <summary>
    ''' returns the method queue
    ''' </summary>
    Public ReadOnly Property InQueue() As CRTCallQueue
        Get
            Return m_InQueue
        End Get
    End Property

    ''' <summary>
    ''' holds the loaded instance data until the environment is set
    ''' </summary>
    Private m_PropertyBag As CRTPropertyBag = Nothing

    ''' <summary>
    ''' checks if a communication request is permitted in the current state
    ''' </summary>
    Protected Function FdtCommRequestPermitted() As Boolean
        ' Decides whether a call that starts device communication may run in the current
        ' state.
        Select Case FdtState
            Case RTDtmFdtState.dfsOnline, RTDtmFdtState.dfsGoingOnline, RTDtmFdtState.dfsCommunicationSet
                Return True
            Case RTDtmFdtState.dfsGoingOffline
                ' While going offline, a request is only accepted if the context allows it and
                ' no release of communication has yet registered its completion delegate. Once
                ' that delegate is set, new requests are refused.
                If RTContext.AcceptCommRequestWhileGoingOffline AndAlso _
                   (RTContext.FDTContainer.ReleaseCommTasks.TasksDoneDelegate Is Nothing) Then
                    RTContext.Tracer.ReportMessage("Call accepted while going offline")
                    Return True
                Else
                    Return False
                End If
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Checks all user interface close action
    ''' </summary>
    ''' <param name="aDoneDelegate">The delegate that is called when closed</param>
    ''' <returns>True, if there were pending (or may be pending) tasks, False if all tasks were done</returns>
    Protected Function PendingResponsesOnGuiCloseAll(ByVal aDoneDelegate As CRTTaskList.DTasksDone) As Boolean
        ' Cleared first so tasks left from an earlier close do not hold up this one.
        With RTContext.FDTContainer.AppClosedTasks
            ' remove pending tasks
            .Clear()

            ' find and collect all pending GUI actions
            DtmEvent(RTDtmEventType.GuiCloseAll)

            ' find and collect pending InvokeFunctions
            If RTContext.FunctionMan IsNot Nothing Then
                RTContext.FunctionMan.EnterPendingInvokeFunctions(RTContext.FDTContainer.AppClosedTasks)
            End If

            ' With tasks pending, the done delegate is registered and True is returned. The
            ' caller must then not carry on itself, because the delegate finishes the job
            ' later. With nothing pending, no delegate is registered and the caller continues
            ' directly.
            If .IsPending Then
                ' tasks pending, register a deferral
                .TasksDoneDelegate = aDoneDelegate
                Return True
            End If
        End With
        Return False
    End Function

    ''' <summary>
    ''' Checks the device type information and completes it with the supported device information
    ''' </summary>
    ''' <param name="aDeviceInfo">The device type information to update</param>
    ''' <returns>False, if the device type or the data set format is not supported</returns>
    Protected Overridable Function UpdateDeviceInformation(ByVal aDeviceInfo As CRTDtmInit) As Boolean
        With aDeviceInfo
            ' A zero manufacturer id or device type id is rejected before any lookup.
            If (.ManufacturerId = 0) OrElse (.DeviceTypeId = 0) Then
                Return False
            End If

            ' find the supported device type
            Dim matchingInfo As CRTDtmInit = .GetMatchingDeviceInformation(RTContext)
            If matchingInfo Is Nothing Then
                RTContext.LogErrorMessage(String.Format(RTContext.GetRuntimeDictionaryMessage("devtype_x_y_z_not_supported"), .ManufacturerId, .DeviceTypeId, .SubDeviceType))
                Return False
            End If

            Dim supportedFormats As CRTDtmInit.RTDataSetFormat() = matchingInfo.SupportedDataSetFormats
            ' The format check only runs when the matching device type names a current format.
            ' Otherwise the format is taken over from it without a check.
            If matchingInfo.CurrentDataSetFormat.ID <> "" Then
                ' A data set that names no format is treated as the generic format.
                If .CurrentDataSetFormat.ID = "" Then
                    .CurrentDataSetFormat = GenericDataSetFormat
                End If
                ' A device type without its own list of formats accepts the generic formats.
                If supportedFormats Is Nothing Then
                    supportedFormats = SupportedGenericDataSetFormats
                End If

                ' check the data set format
                If Not CRTContext.GuidStringsMatch(.CurrentDataSetFormat.ID, matchingInfo.CurrentDataSetFormat.ID) Then
                    ' The given format passes if it matches the current format or any
                    ' supported format, compared as GUID strings. Example: for a device type
                    ' with current format F1 and supported list {F2}, data in F2 passes, while
                    ' data in F3 logs the not-supported message and returns False.
                    Dim formatSupported As Boolean = False
                    For i As Integer = 0 To supportedFormats.Length - 1
                        If CRTContext.GuidStringsMatch(.CurrentDataSetFormat.ID, supportedFormats(i).ID) Then
                            formatSupported = True
                            Exit For
                        End If
                    Next
                    If Not formatSupported Then
                        RTContext.LogErrorMessage(String.Format(RTContext.GetRuntimeDictionaryMessage("datasetformat_x_y_not_supported"), .CurrentDataSetFormat.ID, .CurrentDataSetFormat.Description))
                        Return False
                    End If
                End If
            End If

            ' take over the device information
            .CurrentDataSetFormat = matchingInfo.CurrentDataSetFormat
            ' After the check, the data set format is replaced by the device type's current
            ' one. A caller that needs the stored format must read it before this call.
            .SupportedDataSetFormats = supportedFormats
            .DeviceTypeInformation = matchingInfo.DeviceTypeInformation
            .ClassificationId = matchingInfo.ClassificationId
            .DeviceName = matchingInfo.DeviceName
            .DeviceVendor = matchingInfo.DeviceVendor
            .DeviceVersion = matchingInfo.DeviceVersion
            .DeviceDate = matchingInfo.DeviceDate
            .DeviceDescriptor = matchingInfo.DeviceDescriptor
            .DeviceTypeInformationPath = matchingInfo.DeviceTypeInformationPath
            .DtmDevTypeID = matchingInfo.DtmDevTypeID
            .DtmDevTypeIDVersion = matchingInfo.DtmDevTypeIDVersion
            .DeviceIcons = matchingInfo.DeviceIcons
            .DtmDocuments = matchingInfo.DtmDocuments
            .DeviceBitmaps = matchingInfo.DeviceBitmaps
            .DeviceTypeVariants = matchingInfo.DeviceTypeVariants
            .LanguageIds = matchingInfo.LanguageIds
            .BusCategoryObjects = matchingInfo.BusCategoryObjects
        End With
        Return True
    End Function

    ''' <summary>
    ''' Called after the instance data has been loaded from the property bag
    ''' </summary>
    ''' <param name="aPropBag">The loaded property bag</param>
    ''' <param name="aLoadedFormatId">The data set format of the loaded data</param>
    ''' <param name="aCurrentFormatId">The current data set format</param>
    Protected Overridable Sub UpdateLoadedDataSet(ByVal aPropBag As CRTPropertyBag, ByVal aLoadedFormatId As String, ByVal aCurrentFormatId As String)
    End Sub

    ''' <summary>
    ''' Deletes the instance when all pending tasks are done
    ''' </summary>
    Protected Overridable Sub DoPrepareToDelete(ByVal bSuccess As Boolean)
        ' no more calls from the frame
        m_InQueue.Clear()

        ' remove all running InvokeFunctions
        If RTContext.FunctionMan IsNot Nothing Then
            RTContext.FunctionMan.ClearPendingInvokeFunctions()
        End If

        ' A deleted data set is marked zombie. The later PrepareToRelease therefore does not
        ' request a save for it, and Verify fails. Destroyed is one of the three states
        ' PrepareToRelease accepts.
        RTContext.DtmDataState.DataSetState = CRTDtmDataState.RTDtmDataSetState.dssZombie
        ChangeFdtState(RTDtmFdtState.dfsDestroyed)
    End Sub


    ''' <summary>
    ''' checks if an operation key prohibits an operation
    ''' </summary>
    ''' <returns>
    ''' True, if the specified operation is prohibited
    ''' </returns>
    Public Overridable Function ProhibitKeyOperation(ByVal aOperationKey As RTKeyOperation) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' throws a DTM event
    ''' </summary>
    ''' <param name="aEvent">
    ''' Event identifier
    ''' </param>
    Public Overridable Sub DtmEvent(ByVal aEvent As RTDtmEventType, Optional ByVal aEventParameter As Object = Nothing)
        Tracer.ReportMessage(Tracer.CurrentMethod, aEvent, "raised DTM event")
        ' Base handling. GUI events raised from here come back through this overridable
        ' method, so derived classes receive them.
        Select Case aEvent
            Case RTDtmEventType.FdtStateChanged
                Select Case FdtState
                    ' The function list is only refreshed in Configured, CommunicationSet and
                    ' Online.
                    Case RTDtmFdtState.dfsConfigured, RTDtmFdtState.dfsCommunicationSet, RTDtmFdtState.dfsOnline
                        If RTContext.FunctionMan IsNot Nothing Then
                            RTContext.FunctionMan.OnFunctionChanged()
                        End If
                End Select
            ' A lock or unlock refreshes the functions and then passes the event on as the
            ' matching GUI event.
            Case RTDtmEventType.FdtLock
                If RTContext.FunctionMan IsNot Nothing Then
                    RTContext.FunctionMan.OnFunctionChanged()
                End If
                DtmEvent(RTDtmEventType.GuiLock)
            Case RTDtmEventType.FdtUnlock
                If RTContext.FunctionMan IsNot Nothing Then
                    RTContext.FunctionMan.OnFunctionChanged()
                End If
                DtmEvent(RTDtmEventType.GuiUnlock)
            Case RTDtmEventType.DtmLanguageChanged
                ' Refreshes the active device information, and the result is ignored. A failed
                ' check returns before the device fields are copied, so they keep their
                ' earlier values.
                UpdateDeviceInformation(RTContext.DtmDeviceInfo)
                Select Case FdtState
                    Case RTDtmFdtState.dfsRunning, RTDtmFdtState.dfsConfigured, RTDtmFdtState.dfsNewEnabled, RTDtmFdtState.dfsGoingOffline, RTDtmFdtState.dfsOnline, _
                         RTDtmFdtState.dfsGoingOnline, RTDtmFdtState.dfsCommunicationSet
                        RTContext.FunctionMan.OnFunctionChanged()
                End Select
                DtmEvent(RTDtmEventType.GuiLanguageChanged)
            Case RTDtmEventType.CommStateChanged
                ' do nothing
        End Select
    End Sub


    ''' <summary>
    ''' Called during "prepare to release", requests a save if required
    ''' </summary>
    Protected Overridable Sub DoPrepareToRelease(ByVal bSuccess As Boolean)
        ' no more calls from the frame
        m_InQueue.Clear()

        ' remove all running InvokeFunctions
        If RTContext.FunctionMan IsNot Nothing Then
            RTContext.FunctionMan.ClearPendingInvokeFunctions()
        End If

        ' A save is only requested for unsaved data that has not been deleted, when the user
        ' level allows access, and only in Configured or one of the online states.
        If (RTContext.DtmDataState.DataPersistState = IRTPersist.RTDataPersistState.dpsTransient) AndAlso _
           (RTContext.DtmDataState.DataSetState <> CRTDtmDataState.RTDtmDataSetState.dssZombie) AndAlso _
           (RTContext.UserInformation.UserLevel > Global.Jigfdt.Fdt100.FdtUserLevel.fulNoAccess) Then
            If (FdtState = RTDtmFdtState.dfsConfigured) OrElse _
               (FdtState = RTDtmFdtState.dfsGoingOffline) OrElse _
               (FdtState = RTDtmFdtState.dfsOnline) OrElse _
               (FdtState = RTDtmFdtState.dfsGoingOnline) OrElse _
               (FdtState = RTDtmFdtState.dfsCommunicationSet) Then

                ' In asynchronous mode the system tag is registered as a pending task. The
                ' frame's following IPersistStreamInit.Save finishes that task, which then
                ' calls DoPrepareToReleasePart2.
                If RTContext.AsyncSaveBehavior Then
                    m_SaveTask.Clear()
                    m_SaveTask.AddTask(RTContext.SystemTag)

                    If RTContext.FDTContainer.SaveRequest(RTContext.SystemTag) Then
                        ' The frame may already have saved inside SaveRequest. In that case
                        ' nothing is pending and the release continues at once.
                        If m_SaveTask.IsPending Then
                            m_SaveTask.TasksDoneDelegate = AddressOf DoPrepareToReleasePart2

                            Exit Sub
                        End If
                    Else
                        ' The frame refused the save, so the task is dropped and does not stay
                        ' pending.
                        m_SaveTask.RemoveTask(RTContext.SystemTag)
                    End If
                Else
                    ' Synchronous mode ignores the frame's answer and continues the release.
                    RTContext.FDTContainer.SaveRequest(RTContext.SystemTag)
                End If
            End If
        End If

        DoPrepareToReleasePart2(bSuccess)
    End Sub


    ''' <summary>
    ''' the second part of prepare to release
    ''' </summary>
    Protected Overridable Sub DoPrepareToReleasePart2(ByVal bSuccess As Boolean)
        ' Read before the switch to Zombie below.
        Dim fdtStateBeforeRelease As RTDtmFdtState = FdtState

        ' disable instance data
        RTContext.DtmDataState.DataSetState = CRTDtmDataState.RTDtmDataSetState.dssZombie

        ' change to zombie state
        ChangeFdtState(RTDtmFdtState.dfsZombie)

        ' dtm will not call events in ready to release state
        If fdtStateBeforeRelease <> RTDtmFdtState.dfsRunning Then
            ' Running is only released from IDtm.Config when the transition to Configured is
            ' prohibited. Config then returns False to the frame, and no OnPreparedToRelease
            ' is sent.
            RTContext.FDTContainer.OnPreparedToRelease(RTContext.SystemTag)
        End If
        ' The environment is released after the frame has been told, so OnPreparedToRelease
        ' still gets the system tag. The call queue is disposed next, so a later InitNew or
        ' Load from Zombie has to create a new one.
        ReleaseEnvironment()

        ' release query queue, if not already done
        m_InQueue.Dispose()
        System.GC.Collect()
    End Sub

    ''' <summary>
    ''' release the communication
    ''' </summary>
    Protected Overridable Sub DoPrepareToReleaseCommunication(ByVal bSuccess As Boolean)
        ' release communication call back
        RTContext.FDTContainer.ReleaseCommTasks.TasksDoneDelegate = AddressOf DoPrepareToReleaseCommunicationPart2

        ' The completion delegate is set before shutdown starts, so a shutdown that completes
        ' during the call still reaches part 2.
        Dim invokeId As String = CRTContext.CreateInvokeId()
        ' If shutdown cannot be started, communication is aborted and part 2 runs at once, so
        ' the frame still receives OnPreparedToReleaseCommunication.
        If Not RTContext.Communicator.ShutdownCommunication(invokeId) Then
            RTContext.LogErrorMessage(RTContext.GetRuntimeDictionaryMessage("cannot_shut_down_comm"))
            RTContext.FDTContainer.ReleaseCommTasks.Clear()
            RTContext.Communicator.AbortCommunication()

            DoPrepareToReleaseCommunicationPart2(True)
        End If
    End Sub

    ''' <summary>
    ''' the second part of DoPrepareToReleaseCommunication
    ''' </summary>
    Protected Overridable Sub DoPrepareToReleaseCommunicationPart2(ByVal bSuccess As Boolean)
        ' Reached either through the task list's completion or directly after a failed
        ' shutdown. In both paths the frame is told.
        RTContext.FDTContainer.ReleaseCommTasks.Clear()
        RTContext.FDTContainer.OnPreparedToReleaseCommunication(RTContext.SystemTag)
    End Sub

    ''' <summary>
    ''' Checks if the instance data has been changed since the last save
    ''' </summary>
    ''' <returns>1, if the instance data is not persistent, otherwise 0</returns>
    Protected Overridable Function IPersistStreamInit_IsDirty() As Integer Implements UCOMIPersistStreamInit.IsDirty
        ' The GUI is validated first so edits not yet taken over count as changes. Only the
        ' persist state is checked: 1 for transient data, otherwise 0.
        Tracer.EnterMethod(Tracer.CurrentMethod)
        ' Stays 0 if any exception occurs, since exceptions are only traced.
        Dim dirty As Integer = 0
        Try
            ' synch from GUI
            DtmEvent(RTDtmEventType.GuiValidateData)

            If RTContext.DtmDataState.DataPersistState = IRTPersist.RTDataPersistState.dpsTransient Then
                dirty = 1
            End If
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(dirty)
        End Try
        Return dirty
    End Function

    ''' <summary>
    ''' Returns the class id of the dtm
    ''' </summary>
    ''' <param name="pClassID">The class id</param>
    Protected Overridable Sub IPersistStreamInit_GetClassID(ByRef pClassID As Guid)
        pClassID = Me.GetType().GUID
    End Sub

    ''' <summary>
    ''' Returns the maximum size of the persistent data
    ''' </summary>
    ''' <param name="pcbSize">The maximum size in bytes</param>
    Private Sub GetSizeMax(ByRef pcbSize As Long) Implements UCOMIPersistStreamInit.GetSizeMax
        Tracer.EnterMethod(Tracer.CurrentMethod, pcbSize)
        Try
            ' The size is measured once by serializing into a temporary bag. It is then reused
            ' until InitNew resets it, or Load or Save stores a new one.
            If m_nLastPersistentSize = 0 Then
                ' synch from GUI
                DtmEvent(RTDtmEventType.GuiValidateData)

                Dim propBag As New CRTPropertyBag()
                RTContext.DtmDataState.WriteToPropBag(propBag)
                m_nLastPersistentSize = propBag.GetSize()
            End If

            ' Half again as much plus 40000 bytes of margin, in integer arithmetic. Example:
            ' 10000 bytes gives 10000 * 3 \ 2 + 40000 = 55000.
            pcbSize = m_nLastPersistentSize * 3 \ 2 + 40000
        Catch ex As Exception
            Tracer.ReportException(ex)
            ' On failure, 0 is reported and the exception is not passed on.
            pcbSize = 0
        Finally
            Tracer.LeaveMethod()
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    Protected Overridable Sub IPersistStreamInit_InitNew() Implements UCOMIPersistStreamInit.InitNew
        Tracer.EnterMethod(Tracer.CurrentMethod)
        Try
            ' Only allowed from Up or Zombie. Any other state throws, and the exception is
            ' passed back to the frame.
            If (FdtState <> RTDtmFdtState.dfsUp) AndAlso _
               (FdtState <> RTDtmFdtState.dfsZombie) Then
                Throw New InvalidOperationException(INVALID_FDT_TRANSITION)
            End If

            ' Coming from Zombie, the call queue disposed during release is replaced before
            ' the state changes.
            If FdtState = RTDtmFdtState.dfsZombie Then
                ' restart the call queue
                m_InQueue = New CRTCallQueue(True)
                Tracer.ReportMessage(NOTSUPPORTED_TRANSITION_FROM_ZOMBIE, ITracer.RTSeverity.rtsImportant)
            End If

            ' Forces GetSizeMax to measure the new data.
            m_nLastPersistentSize = 0

            ' change state
            ChangeFdtState(RTDtmFdtState.dfsNewCreated)
        Catch ex As Exception
            Tracer.ReportException(ex)
            Throw
        Finally
            Tracer.LeaveMethod()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the instance data from the stream
    ''' </summary>
    ''' <param name="pStm">The stream with the instance data</param>
    Protected Overridable Sub IPersistStreamInit_Load(ByVal pStm As System.Runtime.InteropServices.UCOMIStream) Implements UCOMIPersistStreamInit.Load
        Tracer.EnterMethod(Tracer.CurrentMethod, pStm)
        Try
            If (FdtState <> RTDtmFdtState.dfsUp) AndAlso _
               (FdtState <> RTDtmFdtState.dfsZombie) Then
                Throw New InvalidOperationException(INVALID_FDT_TRANSITION)
            End If

            If FdtState = RTDtmFdtState.dfsZombie Then
                ' restart the call queue
                m_InQueue = New CRTCallQueue(True)
                Tracer.ReportMessage(NOTSUPPORTED_TRANSITION_FROM_ZOMBIE, ITracer.RTSeverity.rtsImportant)
            End If

            ' keep the data until the environment is set
            m_PropertyBag = New CRTPropertyBag()
            ' The loaded bag is only stored here. Its contents are read in SetEnvironment,
            ' once the container and frame version are known.
            m_PropertyBag.LoadFromCOMStream(pStm, False)
            ' Lets GetSizeMax answer from the loaded data without serializing again.
            m_nLastPersistentSize = m_PropertyBag.GetSize()

            ' change state
            ChangeFdtState(RTDtmFdtState.dfsExistingCreated)
        Catch ex As Exception
            Tracer.ReportException(ex)
            Throw
        Finally
            Tracer.LeaveMethod()
        End Try
    End Sub

    ''' <summary>
    ''' Saves the instance data to the stream
    ''' </summary>
    ''' <param name="pStm">The target stream</param>
    ''' <param name="fClearDirty">True, if the data becomes persistent</param>
    Protected Overridable Sub IPersistStreamInit_Save(ByVal pStm As System.Runtime.InteropServices.UCOMIStream, ByVal fClearDirty As Boolean) Implements UCOMIPersistStreamInit.Save
        Tracer.EnterMethod(Tracer.CurrentMethod, pStm, fClearDirty)
        Try
            Dim dataLocked As Boolean = False
            Try
                ' Saving is only valid from Configured onward. Earlier states and Zombie
                ' throw.
                If (FdtState <> RTDtmFdtState.dfsConfigured) AndAlso _
                   (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
                   (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
                   (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
                   (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                    Throw New InvalidOperationException(INVALID_FDT_TRANSITION)
                End If

                ' synch from GUI
                DtmEvent(RTDtmEventType.GuiValidateData)

                ' Only unsaved data is locked. Saved data needs neither the lock nor the frame
                ' notification further down.
                If RTContext.DtmDataState.DataPersistState = IRTPersist.RTDataPersistState.dpsTransient Then
                    dataLocked = RTContext.DtmDataState.LockData()
                End If

                Dim propBag As New CRTPropertyBag()
                RTContext.DtmDataState.WriteToPropBag(propBag)

                ' With saving prohibited, only the device type information is written and the
                ' instance data is left out of the stream.
                If ProhibitKeyOperation(RTKeyOperation.SaveData) Then
                    ' save only the device type information
                    Dim dtmInit As New CRTDtmInit()
                    dtmInit.ReadFromPropBag(propBag)
                    propBag.Clear()
                    dtmInit.WriteToPropBag(propBag)
                End If

                Tracer.ReportMessage(Tracer.CurrentMethod, pStm, "saving instance data to")

                propBag.SaveToCOMStream(pStm, fClearDirty)
                ' Records the size actually written, including a stripped bag.
                m_nLastPersistentSize = propBag.GetSize()

                ' Without fClearDirty the data stays transient and the frame is not told.
                If fClearDirty Then
                    RTContext.DtmDataState.DataPersistState = IRTPersist.RTDataPersistState.dpsPersistent
                    ' The frame is only told when this save turned unsaved data into saved
                    ' data.
                    If dataLocked Then
                        ' inform the frame about the saved data
                        Dim persistenceXml As String = CRTDtmParamPersist.CreatePrivatePersistenceXML(RTContext, RTContext.DtmDataState.GetType().Name, propBag)
                        RTContext.FDTContainer.OnParameterChanged(RTContext.SystemTag, persistenceXml)
                    End If
                End If

                DtmEvent(RTDtmEventType.GuiUpdateAll)
                ' Completes the asynchronous save requested by DoPrepareToRelease, which then
                ' continues the release.
                m_SaveTask.TaskHasFinished(RTContext.SystemTag, True)
            Finally
                ' The lock taken above is released even when writing fails.
                If dataLocked Then
                    RTContext.DtmDataState.UnlockData()
                End If
            End Try
        Catch ex As Exception
            Tracer.ReportException(ex)
            ' Rethrown so the frame sees the save fail.
            Throw
        Finally
            Tracer.LeaveMethod()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the configuration of the dtm
    ''' </summary>
    ''' <returns>True, if the transition could be performed</returns>
    Protected Overridable Function IDtm_Config(ByVal userInfo As String) As Boolean Implements IDtm.Config
        Tracer.EnterMethod(Tracer.CurrentMethod, userInfo)
        Dim Config As Boolean = False
        Try
            ' Configuration is only possible from Running.
            If FdtState <> RTDtmFdtState.dfsRunning Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return Config
            End If

            ' read XML config
            If Not RTContext.UserInformation.ReadXML(userInfo, RTContext) Then
                ' Unreadable user information leaves the state at Running.
                Return Config
            End If

            ' A prohibited transition releases the DTM at once and returns False. The state
            ' ends as Zombie.
            If ProhibitKeyOperation(RTKeyOperation.TransitionToConfigured) Then
                ' transition not allowed
                DoPrepareToRelease(True)
                Return Config
            End If

            ' change state
            ChangeFdtState(RTDtmFdtState.dfsConfigured)
            Config = True
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(Config)
        End Try
        Return Config
    End Function

    ''' <summary>
    ''' Gives the dtm its environment
    ''' </summary>
    ''' <param name="SystemTag">
    ''' Device identifier
    ''' </param>
    Protected Overridable Function IDtm_Environment(ByVal SystemTag As String, ByVal container As Jigfdt.Fdt100.IFdtContainer) As Boolean Implements IDtm.Environment
        Tracer.EnterMethod(Tracer.CurrentMethod, SystemTag, container)
        Dim bEnvironment As Boolean = False
        Try
            ' Only valid after IPersistStreamInit.InitNew or Load.
            If (FdtState <> RTDtmFdtState.dfsNewCreated) AndAlso _
               (FdtState <> RTDtmFdtState.dfsExistingCreated) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return bEnvironment
            End If

            ' The container must also implement IDtmEvents.
            If (SystemTag = "") OrElse (container Is Nothing) OrElse _
               Not (TypeOf (container) Is IDtmEvents) Then
                Tracer.ReportMessage(INVALID_ARGUMENTS_IN_FDT_CALL, ITracer.RTSeverity.rtsError)
                Return bEnvironment
            End If

            ' FDT 1.2.0 behavior
            bEnvironment = SetEnvironment(SystemTag, container, Nothing)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            ' Any failure, including an exception, releases whatever SetEnvironment has
            ' stored.
            If Not bEnvironment Then
                ReleaseEnvironment()
            End If

            Tracer.LeaveMethod(bEnvironment)
        End Try
        Return bEnvironment
    End Function

    ''' <summary>
    ''' Returns the FDT functions in the current state
    ''' </summary>
    ''' <returns>The functions as XML</returns>
    Protected Overridable Function IDtm_GetFunctions(ByVal OperationState As String) As String Implements IDtm.GetFunctions
        Tracer.EnterMethod(Tracer.CurrentMethod, OperationState)
        Dim Functions As String = String.Empty
        Try
            ' check FDT state
            If (FdtState <> RTDtmFdtState.dfsRunning) AndAlso _
               (FdtState <> RTDtmFdtState.dfsConfigured) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return Functions
            End If

            ' read XML OperationState
            Dim opPhaseObj As New CRTOperationPhase
            If Not opPhaseObj.ReadXML(OperationState, RTContext) Then
                Return Functions
            End If

            ' Without a function manager, the function list is built anew on every call.
            If RTContext.FunctionMan Is Nothing Then
                ' function manager does not yet manage the functions, so do it
                Dim fctObj As New CRTDtmFunctions()
                fctObj.BuildFunctions(RTContext, opPhaseObj.OperationPhase)
                Functions = fctObj.CreateXML(RTContext)
            Else
                Functions = RTContext.FunctionMan.GetFunctionsXML(opPhaseObj.OperationPhase)
            End If
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(Functions)
        End Try
        Return Functions
    End Function

    ''' <summary>
    ''' Initializes the dtm for a new device type
    ''' </summary>
    ''' <returns>True, if the transition could be performed</returns>
    Protected Overridable Function IDtm_InitNew(ByVal deviceType As String) As Boolean Implements IDtm.InitNew
        Tracer.EnterMethod(Tracer.CurrentMethod, deviceType)
        Dim Success As Boolean = False
        Try
            ' Only reachable through Environment after IPersistStreamInit.InitNew.
            If (FdtState <> RTDtmFdtState.dfsNewEnabled) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return Success
            End If

            ' get the DTM information from the XML definition
            Dim dtmInit As New CRTDtmInit()
            ' Unreadable device type XML, or an unsupported device type, leaves the state at
            ' NewEnabled.
            If Not dtmInit.ReadXML(deviceType, RTContext) Then
                Return Success
            End If

            ' check for valid data and replace default properties by manufacturer specific values 
            If Not UpdateDeviceInformation(dtmInit) Then
                Return Success
            End If

            If DtmFdtVersion.Includes(CRTFdtVersionInfo.FdtVersion121) Then
                RTContext.XmlHelpers.PreferredSchemaSubDirectories = dtmInit.BusCategories
            End If

            ' initialize new datamodel
            RTContext.DataModel.CreateDataModel(dtmInit)

            ' init new instance
            RTContext.DtmDataState.InitNew(dtmInit)

            ' the data is not yet persistent
            RTContext.DtmDataState.DataPersistState = IRTPersist.RTDataPersistState.dpsTransient

            ' change state
            ChangeFdtState(RTDtmFdtState.dfsRunning)
            Success = True
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(Success)
        End Try
        Return Success
    End Function


    ''' <summary>
    ''' Invokes a function
    ''' </summary>
    ''' <param name="InvokeId">The id of the request or empty for a modal action without Response</param>
    ''' <param name="FunctionCall">The function call in XML form</param>
    ''' <returns>True, if the request has successfully being started.</returns>
    Protected Overridable Function IDtm_InvokeFunctionRequest(ByVal InvokeId As String, ByVal FunctionCall As String) As Boolean Implements IDtm.InvokeFunctionRequest
        Tracer.EnterMethod(Tracer.CurrentMethod, InvokeId, FunctionCall)
        Dim bResult As Boolean = False
        Try
            If (FdtState <> RTDtmFdtState.dfsConfigured) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return bResult
            End If

            ' deserialize XML
            Dim functionCallObj As New CRTFunctionCall()
            If Not functionCallObj.ReadXML(FunctionCall, RTContext) Then
                Return bResult
            End If

            ' Without a function manager no function can be started, so False is returned.
            If RTContext.FunctionMan Is Nothing Then
                Return bResult
            End If

            bResult = RTContext.FunctionMan.RequestInvokeFunction(InvokeId, functionCallObj)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(bResult)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Announces that no more parameter changes or calls will be made after PrepareToRelease()
    ''' </summary>
    Protected Overridable Function IDtm_PrepareToDelete() As Boolean Implements IDtm.PrepareToDelete
        Tracer.EnterMethod(Tracer.CurrentMethod)
        Dim bOK As Boolean = False
        Try
            ' Deletion is only announced from Configured.
            If (FdtState <> RTDtmFdtState.dfsConfigured) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return bOK
            End If


            ' With GUI actions or functions pending, True is returned now and
            ' DoPrepareToDelete runs later through the task list. Otherwise it runs
            ' immediately.
            If PendingResponsesOnGuiCloseAll(AddressOf DoPrepareToDelete) Then
                bOK = True
                Return bOK
            End If

            ' no pending transactions, release tasks directly
            DoPrepareToDelete(True)

            bOK = True
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(bOK)
        End Try
        Return bOK
    End Function

    ''' <summary>
    ''' Announces that no more parameter changes or calls will be made
    ''' </summary>
    Protected Overridable Function IDtm_PrepareToRelease() As Boolean Implements IDtm.PrepareToRelease
        Tracer.EnterMethod(Tracer.CurrentMethod)
        Dim PreparedToRelease As Boolean = False
        Try
            ' Accepted in NewEnabled, Configured, or Destroyed after PrepareToDelete.
            If (FdtState <> RTDtmFdtState.dfsNewEnabled) AndAlso _
               (FdtState <> RTDtmFdtState.dfsConfigured) AndAlso _
               (FdtState <> RTDtmFdtState.dfsDestroyed) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return PreparedToRelease
            End If


            ' Refused while a user dialog is open. The frame gets False and has to call again.
            If RTContext.FDTContainer.IsUserDialogInvoked Then
                Tracer.ReportMessage(RELEASE_BLOCKED_BY_USERDIALOG, ITracer.RTSeverity.rtsImportant)
                Return PreparedToRelease
            End If


            ' Only Configured can have GUI or function tasks to wait for.
            If FdtState = RTDtmFdtState.dfsConfigured Then
                ' wait when there are pending transactions
                If PendingResponsesOnGuiCloseAll(AddressOf DoPrepareToRelease) Then
                    PreparedToRelease = True
                    Return PreparedToRelease
                End If
            End If

            ' no pending transactions, continue release task
            DoPrepareToRelease(True)

            PreparedToRelease = True
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(PreparedToRelease)
        End Try
        Return PreparedToRelease
    End Function

    ''' <summary>
    ''' Announces that no device communication will occur after a releaseCommunication() call
    ''' </summary>
    Protected Overridable Function IDtm_PrepareToReleaseCommunication() As Boolean Implements IDtm.PrepareToReleaseCommunication
        Tracer.EnterMethod(Tracer.CurrentMethod)
        Dim PreparedToReleaseCommunication As Boolean = False
        Try
            If (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return PreparedToReleaseCommunication
            End If

            ' Refused while an up- or download is still running.
            If RTContext.OnlineParameters.OnlineTransactionState <> IRTOnlineParameters.RTOnlineTransactionState.ooaNone Then
                ' still busy with some action
                Return PreparedToReleaseCommunication
            End If

            ' The method is looked up by name through reflection. Renaming it breaks the
            ' lookup, and adding an overload makes GetMethod throw AmbiguousMatchException. An
            ' override in a derived class is the method found.
            Dim Method As Reflection.MethodBase = Me.GetType().GetMethod("DoPrepareToReleaseCommunication", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)

            ' Queued, so it runs after calls already in the queue rather than inside this
            ' frame call.
            m_InQueue.QueueCall(Me, Method, True)

            PreparedToReleaseCommunication = True
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(PreparedToReleaseCommunication)
        End Try
        Return PreparedToReleaseCommunication
    End Function

    ''' <summary>
    ''' Indicates if an already open dialog is blocked by the frame
    ''' or if it can be active in parallel with calls from the frame (modeless)
    ''' </summary>
    ''' <returns>True, if the frame accepted the request</returns>
    Protected Overridable Function IDtm_PrivateDialogEnabled(ByVal enabled As Boolean) As Boolean Implements IDtm.PrivateDialogEnabled
        Tracer.EnterMethod(Tracer.CurrentMethod, enabled)
        Dim bData As Boolean = False
        Try
            If (FdtState <> RTDtmFdtState.dfsConfigured) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return bData
            End If

            RTContext.PrivateDialogEnabled = enabled

            bData = True
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(bData)
        End Try
        Return bData
    End Function

    ''' <summary>
    ''' Releases the communication reference
    ''' </summary>
    Protected Overridable Function IDtm_ReleaseCommunication() As Boolean Implements IDtm.ReleaseCommunication
        Tracer.EnterMethod(Tracer.CurrentMethod)
        Dim bReleased As Boolean = False
        Try
            ' Only valid from CommunicationSet, that is, not online.
            If FdtState <> RTDtmFdtState.dfsCommunicationSet Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return bReleased
            End If

            ' Refused while communication is still active.
            If RTContext.Communicator.CommunicationIsActive Then
                Return bReleased
            End If

            ' The delegates are cleared so later communicator state changes no longer reach
            ' this DTM's state machine.
            With RTContext.Communicator
                ' reset FDT communication
                .FdtCommunication = Nothing

                ' clear the FDT state change and communication state change delegates
                .FdtStateChangeDelegate = Nothing
                .CommStateChangeDelegate = Nothing
            End With

            ' change device state
            ChangeFdtState(RTDtmFdtState.dfsConfigured)

            bReleased = True
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(bReleased)
        End Try
        Return bReleased
    End Function

    ''' <summary>
    ''' Transfers the communication reference to the FDT-DTM
    ''' </summary>
    ''' <returns>True, if the communication object was successfully transferred.</returns>
    Protected Overridable Function IDtm_SetCommunication(ByVal communication As Jigfdt.Fdt100.IFdtCommunication) As Boolean Implements IDtm.SetCommunication
        Tracer.EnterMethod(Tracer.CurrentMethod, communication)
        Dim bCommunicationIsSet As Boolean = False
        Try
            If FdtState <> RTDtmFdtState.dfsConfigured Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return bCommunicationIsSet
            End If

            ' From here on, the communicator drives the FDT state through ChangeFdtState and
            ' reports communication state changes through ChangeCommState.
            With RTContext.Communicator
                ' save comm object
                .FdtCommunication = communication

                ' connect the state change delegates
                .FdtStateChangeDelegate = New CRTCommunicator.DFdtStateChange(AddressOf ChangeFdtState)
                .CommStateChangeDelegate = New CRTCommunicator.DCommStateChange(AddressOf ChangeCommState)
            End With

            ' change device state
            ChangeFdtState(RTDtmFdtState.dfsCommunicationSet)

            bCommunicationIsSet = True
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(bCommunicationIsSet)
        End Try
        Return bCommunicationIsSet
    End Function

    ''' <summary>
    ''' After successful return, the device-specific information in all calls will use the specified language
    ''' </summary>
    ''' <returns>True if the language is set</returns>
    Protected Overridable Function IDtm_SetLanguage(ByVal LanguageId As Integer) As Boolean Implements IDtm.SetLanguage
        Tracer.EnterMethod(Tracer.CurrentMethod, LanguageId)
        Dim bLanguage As Boolean = False
        Try
            ' The language can only change in Running, Configured, CommunicationSet and
            ' NewEnabled. It cannot change while going online, while online or while going
            ' offline.
            Select Case FdtState
                Case RTDtmFdtState.dfsRunning, RTDtmFdtState.dfsConfigured, RTDtmFdtState.dfsCommunicationSet, RTDtmFdtState.dfsNewEnabled
                    ' transition is possible
                Case Else
                    Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                    Return bLanguage
            End Select

            ' get all language ids from the device type info
            Dim languageIds() As Integer = RTContext.DtmDeviceInfo.LanguageIds
            ' Without a language list on the active device information, only languages offered
            ' by every device type of this DTM are accepted.
            If languageIds Is Nothing Then
                With RTContext.DtmInformation
                    If .DtmDeviceTypes IsNot Nothing Then
                        For Each dt As CRTDtmInit In .DtmDeviceTypes
                            If dt.LanguageIds IsNot Nothing Then
                                ' The first list found is cloned because the loop below
                                ' overwrites and shrinks it in place. Without the copy, that
                                ' device type's own array would be changed.
                                If languageIds Is Nothing Then
                                    ' init language id list
                                    languageIds = CType(dt.LanguageIds.Clone(), Integer())
                                Else
                                    ' update language id list (remove every language missing in dt)
                                    Dim i As Integer = 0
                                    ' The list is intersected in place by swap-remove. A
                                    ' missing id is overwritten by the last element and the
                                    ' array shrinks by one. i is then not advanced, so the
                                    ' moved element is checked next. Order is not kept.
                                    ' Example: {1031, 7, 9} checked against a device type
                                    ' offering {9, 1031} becomes {1031, 9}. Shrinking a
                                    ' one-element array gives an upper bound of -1, an empty
                                    ' array.
                                    While i < languageIds.Length
                                        If Array.IndexOf(dt.LanguageIds, languageIds(i)) < 0 Then
                                            languageIds(i) = languageIds(languageIds.Length - 1)
                                            ReDim Preserve languageIds(languageIds.Length - 2)
                                        Else
                                            i += 1
                                        End If
                                    End While
                                End If
                            End If
                        Next
                    End If
                End With

                ' If no device type lists any language, an empty array keeps IndexOf and
                ' GetUpperBound working, and every requested id then fails below.
                If languageIds Is Nothing Then
                    ReDim languageIds(-1)
                End If
            End If

            ' Matching runs in three steps: the exact id, then its primary language (the low
            ' 10 bits, mask &H3FF), then the first listed id with the same primary language.
            ' Example: a request for &H0C07 against the list {&H0407} has no exact match, and
            ' &H07 itself is not listed. &H0407 shares primary language &H07, so it is used.
            ' With no match at all, False is returned and the language stays unchanged.
            If Array.IndexOf(languageIds, LanguageId) < 0 Then
                ' language id is not directly supported, test if primary language is supported
                Dim primaryLanguageId As Integer = LanguageId And &H3FF
                If Array.IndexOf(languageIds, primaryLanguageId) < 0 Then
                    ' primary language is not supported, search closest match
                    Dim mi As Integer = 0
                    While mi <= languageIds.GetUpperBound(0)
                        If (languageIds(mi) And &H3FF) = primaryLanguageId Then
                            Exit While
                        End If
                        mi += 1
                    End While
                    ' The loop ran past the end, so no listed id shares the primary language.
                    If mi > languageIds.GetUpperBound(0) Then
                        Return bLanguage
                    End If

                    ' use the found language id
                    LanguageId = languageIds(mi)
                Else
                    ' use the primary language
                    LanguageId = primaryLanguageId
                End If
            End If

            ' If the mapped id equals the current one, the call succeeds without raising a
            ' language-changed event.
            If LanguageId = RTContext.CurrentLanguageId Then
                bLanguage = True
                Return bLanguage
            End If

            Dim prevLanguageId As Integer = RTContext.CurrentLanguageId

            RTContext.CurrentLanguageId = LanguageId

            ' notify FDT
            If RTContext.CurrentLanguageId = prevLanguageId Then
                Return bLanguage
            End If
            DtmEvent(RTDtmEventType.DtmLanguageChanged)

            bLanguage = True
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(bLanguage)
        End Try
        Return bLanguage
    End Function

    ''' <summary>
    ''' Gives the dtm its environment
    ''' </summary>
    ''' <param name="SystemTag">
    ''' Device identifier
    ''' </param>
    Protected Overridable Function IDtm2_Environment2(ByVal SystemTag As String, _
                                                      ByVal container As Jigfdt.Fdt100.IFdtContainer, _
                                                      ByVal frameInfo As String) As Boolean Implements IDtm2.Environment2
        Tracer.EnterMethod(Tracer.CurrentMethod, SystemTag, container, frameInfo)
        Dim bEnvironment As Boolean = False
        Try
            If (FdtState <> RTDtmFdtState.dfsNewCreated) AndAlso _
               (FdtState <> RTDtmFdtState.dfsExistingCreated) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return bEnvironment
            End If

            ' Unlike Environment, this also requires IDtmEvents2 and non-empty frame info,
            ' which selects the FDT 1.2.1 handling in SetEnvironment.
            If (SystemTag = "") OrElse (container Is Nothing) OrElse _
               Not (TypeOf (container) Is IDtmEvents) OrElse _
               Not (TypeOf (container) Is IDtmEvents2) OrElse _
               (frameInfo = "") Then
                Tracer.ReportMessage(INVALID_ARGUMENTS_IN_FDT_CALL, ITracer.RTSeverity.rtsError)
                Return bEnvironment
            End If

            ' get FDT container information
            bEnvironment = SetEnvironment(SystemTag, container, frameInfo)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            If Not bEnvironment Then
                ReleaseEnvironment()
            End If

            Tracer.LeaveMethod(bEnvironment)
        End Try
        Return bEnvironment
    End Function

    ''' <summary>
    ''' Provides a general visual description for the system in the caption of the DTM user interface
    ''' </summary>
    ''' <returns>True, if the label could be set</returns>
    Protected Overridable Function IDtm2_SetSystemGuiLabel(ByVal systemGuiLabel As String) As Boolean Implements IDtm2.SetSystemGuiLabel
        Tracer.EnterMethod(Tracer.CurrentMethod, systemGuiLabel)
        Dim Config As Boolean = False
        Try
            'always possible, except in a rather undefined state,
            '.e.g. a change after SetEnvironment or before InitNew/InitFromData
            If (FdtState = RTDtmFdtState.dfsUp) OrElse _
               (FdtState = RTDtmFdtState.dfsNewCreated) OrElse _
               (FdtState = RTDtmFdtState.dfsExistingCreated) OrElse _
               (FdtState = RTDtmFdtState.dfsDestroyed) OrElse _
               (FdtState = RTDtmFdtState.dfsZombie) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return Config
            End If

            ' read XML config
            Dim sysGuiLabel As New CRTSystemGuiLabel()
            ' An unreadable label leaves the previous label in place.
            If sysGuiLabel.ReadXML(systemGuiLabel, RTContext) Then
                RTContext.SystemGuiLabel = sysGuiLabel.SystemGuiLabel
                Config = True
            End If
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(Config)
        End Try
        Return Config
    End Function

    ''' <summary>
    ''' Returns the GUID of the ActiveX control as string
    ''' </summary>
    ''' <param name="FunctionCall">the function call with the parameters of the ActiveX functions as XML string</param>
    ''' <returns>The GUID as string or empty string</returns>
    Protected Overridable Function IDtmActiveXInformation_GetActiveXGuid(ByVal FunctionCall As String) As String Implements IDtmActiveXInformation.GetActiveXGuid
        Tracer.EnterMethod(Tracer.CurrentMethod, FunctionCall)
        Dim sActiveXGuid As String = String.Empty
        Try
            ' Not available in NewEnabled, unlike GetInformation and
            ' GetDeviceIdentificationInformation.
            If (FdtState = RTDtmFdtState.dfsUp) OrElse _
               (FdtState = RTDtmFdtState.dfsNewCreated) OrElse _
               (FdtState = RTDtmFdtState.dfsExistingCreated) OrElse _
               (FdtState = RTDtmFdtState.dfsDestroyed) OrElse _
               (FdtState = RTDtmFdtState.dfsZombie) OrElse _
               (FdtState = RTDtmFdtState.dfsNewEnabled) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return sActiveXGuid
            End If

            ' deserialize function call XML
            Dim functionCallObj As New CRTFunctionCall
            If Not functionCallObj.ReadXML(FunctionCall, RTContext) Then
                Return sActiveXGuid
            End If

            ' build guid of the required ActiveX control
            Dim activeXFunction As System.Type = Nothing
            If RTContext.FunctionMan IsNot Nothing Then
                activeXFunction = RTContext.FunctionMan.GetActiveXControl(functionCallObj)
            End If
            If activeXFunction Is Nothing Then
                Return sActiveXGuid
            End If

            ' return activeX control GUID
            sActiveXGuid = activeXFunction.GUID.ToString
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(sActiveXGuid)
        End Try
        Return sActiveXGuid
    End Function

    ''' <summary>
    ''' Returns the ProgID of the ActiveX control as string
    ''' </summary>
    ''' <param name="FunctionCall">the function call with the parameters of the ActiveX functions as XML string</param>
    ''' <returns>The Prog ID as string or empty string</returns>
    Protected Overridable Function IDtmActiveXInformation_GetActiveXProgId(ByVal FunctionCall As String) As String Implements IDtmActiveXInformation.GetActiveXProgId
        Tracer.EnterMethod(Tracer.CurrentMethod, FunctionCall)
        Dim sActiveXProgId As String = String.Empty
        Try
            If (FdtState = RTDtmFdtState.dfsUp) OrElse _
               (FdtState = RTDtmFdtState.dfsNewCreated) OrElse _
               (FdtState = RTDtmFdtState.dfsExistingCreated) OrElse _
               (FdtState = RTDtmFdtState.dfsDestroyed) OrElse _
               (FdtState = RTDtmFdtState.dfsZombie) OrElse _
               (FdtState = RTDtmFdtState.dfsNewEnabled) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return sActiveXProgId
            End If

            ' deserialize function call XML
            Dim functionCallObj As New CRTFunctionCall
            If Not functionCallObj.ReadXML(FunctionCall, RTContext) Then
                Return sActiveXProgId
            End If

            ' build guid of the required ActiveX control
            Dim activeXFunction As System.Type = Nothing
            If RTContext.FunctionMan IsNot Nothing Then
                activeXFunction = RTContext.FunctionMan.GetActiveXControl(functionCallObj)
            End If
            ' With no function manager, or no control for the call, an empty string is
            ' returned.
            If activeXFunction Is Nothing Then
                Return sActiveXProgId
            End If

            ' return activeX control Prog ID
            sActiveXProgId = New System.Runtime.InteropServices.RegistrationServices().GetProgIdForType(activeXFunction)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(sActiveXProgId)
        End Try
        Return sActiveXProgId
    End Function

    ''' <summary>
    ''' Returns the channel collection
    ''' </summary>
    ''' <returns>The collection object or nothing in some error case</returns>
    Protected Overridable Function IDtmChannel_GetChannels() As IFdtChannelCollection Implements IDtmChannel.GetChannels
        Tracer.EnterMethod(Tracer.CurrentMethod)
        Dim channelCollection As IFdtChannelCollection = Nothing
        Try
            If (FdtState = RTDtmFdtState.dfsUp) OrElse _
               (FdtState = RTDtmFdtState.dfsNewCreated) OrElse _
               (FdtState = RTDtmFdtState.dfsExistingCreated) OrElse _
               (FdtState = RTDtmFdtState.dfsNewEnabled) OrElse _
               (FdtState = RTDtmFdtState.dfsDestroyed) OrElse _
               (FdtState = RTDtmFdtState.dfsZombie) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return channelCollection
            End If

            ' test status of reference channel
            DtmEvent(RTDtmEventType.GuiValidateData)

            Tracer.ReportMessage(Tracer.CurrentMethod, "channel collection", "builds")

            ' create and fill collection with channel instances
            Dim colChannels As New CRTFdtChannelCollection()
            Dim rtChannelList As IRTChannelList = RTContext.DataModel.GetChannelList()
            If rtChannelList IsNot Nothing Then
                ' trace for channel interface methods
                Dim methodTracer As New CMethodTracer(RTContext.Tracer.TraceService)
                methodTracer.MaxArgumentLength = RTContext.Tracer.MaxArgumentLength

                ' Only active channels are exposed. Each gets its own interface wrapper, but
                ' all share one method tracer. Without a channel list the collection is empty
                ' rather than Nothing.
                Dim rtChannel As IRTChannel = rtChannelList.First()
                While rtChannel IsNot Nothing
                    If rtChannel.Active Then
                        Dim channelInterface As New CRTDtmChannelInterface(RTContext, rtChannel, methodTracer)
                        colChannels.AddChannel(channelInterface, rtChannel.ChannelId)
                    End If
                    rtChannel = rtChannelList.NextOf(rtChannel)
                End While
            End If

            ' Nothing is returned only for a refused state or an exception.
            channelCollection = colChannels
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(channelCollection)
        End Try
        Return channelCollection
    End Function


    ''' <summary>
    ''' Returns the documentation of the current data set
    ''' </summary>
    ''' <param name="FunctionCall"><see cref="IDtmDocumentation.GetDocumentation">Camp specification</see></param>
    ''' <returns>The documentation as XHTML string</returns>
    Protected Overridable Function IDtmDocumentation_GetDocumentation(ByVal FunctionCall As String) As String Implements IDtmDocumentation.GetDocumentation
        Tracer.EnterMethod(Tracer.CurrentMethod, FunctionCall)
        Dim Documentation As String = String.Empty
        Try
            ' check FDT state
            If (FdtState <> RTDtmFdtState.dfsConfigured) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return Documentation
            End If

            ' With documentation prohibited, an empty-data-set report is built from all
            ' parameters. This happens before the GUI sync, and the function call is not read.
            If ProhibitKeyOperation(RTKeyOperation.GetDocumentation) Then
                ' create report for empty dataset
                Dim parameters As IRTParameterList = RTContext.DataModel.GetParameterList()
                Dim cDTMDoc As New CRTDtmDocumentation()
                Documentation = cDTMDoc.CreateXML(RTContext, "DTMDocEmpty", parameters, Nothing)

                Return Documentation
            End If

            ' Request data from the tables
            DtmEvent(RTDtmEventType.GuiValidateData)

            ' Function anlalysis
            Dim functionCallObj As New CRTFunctionCall()
            If Not functionCallObj.ReadXML(FunctionCall, RTContext) Then
                Return Documentation
            End If

            Tracer.ReportMessage(Tracer.CurrentMethod, functionCallObj.FunctionId, "building documentation for function")

            ' Without a function manager, the parameters are selected directly from the
            ' function call.
            If RTContext.FunctionMan Is Nothing Then
                Dim parameters As IRTParameterList = RTContext.DataModel.GetParameterList("", functionCallObj)
                Dim cDTMDoc As New CRTDtmDocumentation()
                Documentation = cDTMDoc.CreateXML(RTContext, "DTMDoc", parameters)
            Else
                Documentation = RTContext.FunctionMan.GetDocumentationXML(functionCallObj)
            End If
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(Documentation)
        End Try
        Return Documentation
    End Function


    ''' <summary>
    ''' Checks that the MASTER and SLAVE have the same data set
    ''' </summary>
    ''' <returns>True, if the data sets are equal</returns>
    Public Overridable Function Compare() As Boolean Implements IDtmDiagnosis.Compare
        Tracer.EnterMethod(Tracer.CurrentMethod)
        Dim bResult As Boolean = False
        'Block MASTER
        m_InQueue.LockQueue()
        ' The queue is locked before the Try so every path, including the state refusal,
        ' unlocks it in Finally.
        Try
            If (FdtState <> RTDtmFdtState.dfsConfigured) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return bResult
            End If

            If ProhibitKeyOperation(RTKeyOperation.CompareDataSet) Then
                Return bResult
            End If

            Tracer.ReportMessage(Tracer.CurrentMethod, "compare", "executing")

            bResult = RTContext.Diagnosis.Compare()
        Catch ex As Exception
            ' Only an exception logs an error. A comparison that returns False does not.
            RTContext.LogErrorMessage(RTContext.GetRuntimeDictionaryMessage("cannot_compare_dataset"))
            Tracer.ReportException(ex)
        Finally
            SafeUnlockInQueue()
            Tracer.LeaveMethod(bResult)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' starts the data set comparison
    ''' </summary>
    ''' <param name="systemTag">The system identifier</param>
    ''' <returns>True, if the transition could be performed</returns>
    Public Overridable Function InitCompare(ByVal systemTag As String) As Boolean Implements IDtmDiagnosis.InitCompare
        Tracer.EnterMethod(Tracer.CurrentMethod, systemTag)
        Dim bInit As Boolean = False
        Try
            If (FdtState <> RTDtmFdtState.dfsConfigured) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return bInit
            End If

            If ProhibitKeyOperation(RTKeyOperation.CompareDataSet) Then
                Return bInit
            End If

            ' synch from GUI
            DtmEvent(RTDtmEventType.GuiValidateData)

            Tracer.ReportMessage(Tracer.CurrentMethod, systemTag, "initializing compare with")

            bInit = RTContext.Diagnosis.InitCompare(systemTag)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            ' Any False result logs an error, including a refused state or a prohibited key.
            If Not bInit Then
                RTContext.LogErrorMessage(RTContext.GetRuntimeDictionaryMessage("cannot_init_compare_dataset"))
            End If
            Tracer.LeaveMethod(bInit)
        End Try
        Return bInit
    End Function

    ''' <summary>
    ''' releases the data set comparison
    ''' </summary>
    ''' <returns>True, if the transition could be performed</returns>
    Public Overridable Function ReleaseCompare() As Boolean Implements IDtmDiagnosis.ReleaseCompare
        Tracer.EnterMethod(Tracer.CurrentMethod)
        Dim bRelease As Boolean = False
        Try
            If (FdtState <> RTDtmFdtState.dfsConfigured) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return bRelease
            End If

            Tracer.ReportMessage(Tracer.CurrentMethod, "compare", "releasing")

            bRelease = RTContext.Diagnosis.ReleaseCompare()
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            ' Any False result logs an error, including a refused state.
            If Not bRelease Then
                RTContext.LogErrorMessage(RTContext.GetRuntimeDictionaryMessage("cannot_release_compare_dataset"))
            End If
            Tracer.LeaveMethod(bRelease)
        End Try
        Return bRelease
    End Function


    ''' <summary>
    ''' Checks the data set
    ''' </summary>
    ''' <returns>False, if the data set is invalid</returns>
    Public Overridable Function Verify() As Boolean Implements IDtmDiagnosis.Verify
        Tracer.EnterMethod(Tracer.CurrentMethod)
        Dim bVerify As Boolean = False
        ' MASTER is blocked
        m_InQueue.LockQueue()
        Try
            If (FdtState <> RTDtmFdtState.dfsConfigured) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return bVerify
            End If

            ' synch from GUI
            DtmEvent(RTDtmEventType.GuiValidateData)

            Tracer.ReportMessage(Tracer.CurrentMethod, "dataset", "verifying")
            ' Invalid-modified and zombie data sets fail. Every other data set state passes.
            bVerify = (RTContext.DtmDataState.DataSetState <> CRTDtmDataState.RTDtmDataSetState.dssInvalidModified) And _
                      (RTContext.DtmDataState.DataSetState <> CRTDtmDataState.RTDtmDataSetState.dssZombie)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            SafeUnlockInQueue()
            Tracer.LeaveMethod(bVerify)
        End Try
        Return bVerify
    End Function


    ''' <summary>
    ''' Compares the data set with the device
    ''' </summary>
    ''' <returns>The comparison result in XML or String.Empty in case of an error</returns>
    Public Overridable Function IDtmOnlineDiagnosis_Compare() As String Implements IDtmOnlineDiagnosis.Compare
        Tracer.EnterMethod(Tracer.CurrentMethod)
        Dim bComp As String = String.Empty
        Try
            ' Requires a state in which communication requests are permitted, which
            ' FdtCommRequestPermitted decides.
            If Not FdtCommRequestPermitted() Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return bComp
            End If

            If ProhibitKeyOperation(RTKeyOperation.CompareDataSet) Then
                Return bComp
            End If

            ' synch from GUI
            DtmEvent(RTDtmEventType.GuiValidateData)

            Tracer.ReportMessage(Tracer.CurrentMethod, "online-compare", "executes")

            bComp = RTContext.Diagnosis.OnlineCompare()
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            ' An empty result logs an error, whatever the cause.
            If bComp = String.Empty Then
                RTContext.LogErrorMessage(RTContext.GetRuntimeDictionaryMessage("cannot_compare_device"))
            End If
            Tracer.LeaveMethod(bComp)
        End Try
        Return bComp
    End Function


    ''' <summary>
    ''' Reads the device status
    ''' </summary>
    ''' <returns>The status structure in XML or String.Empty in case of an error</returns>
    Public Overridable Function GetDeviceStatus() As String Implements IDtmOnlineDiagnosis.GetDeviceStatus
        Tracer.EnterMethod(Tracer.CurrentMethod)
        Dim bDeviceData As String = String.Empty
        Try
            If Not FdtCommRequestPermitted() Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return bDeviceData
            End If

            Tracer.ReportMessage(Tracer.CurrentMethod, "DeviceStatus", "reads")

            bDeviceData = RTContext.Diagnosis.ReadDeviceStatus()
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            If bDeviceData = String.Empty Then
                RTContext.LogErrorMessage(RTContext.GetRuntimeDictionaryMessage("cannot_get_device_status"))
            End If
            Tracer.LeaveMethod(bDeviceData)
        End Try
        Return bDeviceData
    End Function


    ''' <summary>
    ''' Returns the state and version data
    ''' </summary>
    ''' <returns>The state data</returns>
    Protected Overridable Function IDtmInformation_GetInformation() As String Implements IDtmInformation.GetInformation
        Tracer.EnterMethod(Tracer.CurrentMethod)
        Dim bInfo As String = String.Empty
        Try
            If (FdtState = RTDtmFdtState.dfsUp) OrElse _
               (FdtState = RTDtmFdtState.dfsNewCreated) OrElse _
               (FdtState = RTDtmFdtState.dfsExistingCreated) OrElse _
               (FdtState = RTDtmFdtState.dfsDestroyed) OrElse _
               (FdtState = RTDtmFdtState.dfsZombie) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return bInfo
            End If

            bInfo = RTContext.DtmInformation.CreateXML(RTContext)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(bInfo)
        End Try
        Return bInfo
    End Function

    ''' <summary>
    ''' Returns the identification information of the requested device type
    ''' </summary>
    ''' <param name="request">The device type request as XML</param>
    ''' <param name="protocolId">The protocol identifier</param>
    ''' <returns>The identification information as XML or empty string on error</returns>
    Public Overridable Function GetDeviceIdentificationInformation(ByVal request As String, ByVal protocolId As String) As String Implements IDtmInformation2.GetDeviceIdentificationInformation
        Tracer.EnterMethod(Tracer.CurrentMethod, request, protocolId)
        Dim bData As String = String.Empty
        Try
            If (FdtState = RTDtmFdtState.dfsUp) OrElse _
               (FdtState = RTDtmFdtState.dfsNewCreated) OrElse _
               (FdtState = RTDtmFdtState.dfsExistingCreated) OrElse _
               (FdtState = RTDtmFdtState.dfsDestroyed) OrElse _
               (FdtState = RTDtmFdtState.dfsZombie) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return bData
            End If

            ' deserialize XML
            Dim typeRequestObj As New CRTDtmDeviceTypeIdent.CRTTypeRequest()
            If Not typeRequestObj.ReadXML(request, RTContext) Then
                Return bData
            End If

            ' update protocol id
            Dim deviceTypeIdent As New CRTDtmDeviceTypeIdent()
            deviceTypeIdent.DtmDeviceType = typeRequestObj.DtmDeviceType
            deviceTypeIdent.ProtocolId = protocolId

            ' update bus categorie directories for all schema files
            Dim preferredBusCategorySchemaDirs As String() = RTContext.XmlHelpers.PreferredSchemaSubDirectories
            ' Starts as the same array. ReDim Preserve creates a new one, so the context's
            ' array is never changed, and an identity check shows whether anything was added.
            Dim busCategorySchemaDirs As String() = preferredBusCategorySchemaDirs
            If typeRequestObj.DtmDeviceType.BusCategories IsNot Nothing Then
                For Each busCategorySchemaDir As String In typeRequestObj.DtmDeviceType.BusCategories
                    ' Missing bus categories are appended one at a time. Example: preferred
                    ' {"A"} and request categories {"A", "B"} give {"A", "B"}.
                    If Array.IndexOf(busCategorySchemaDirs, busCategorySchemaDir) < 0 Then
                        ' add condiguration schems directory
                        ReDim Preserve busCategorySchemaDirs(busCategorySchemaDirs.Length)
                        busCategorySchemaDirs(busCategorySchemaDirs.Length - 1) = busCategorySchemaDir
                    End If
                Next
            End If

            ' The extended list only applies while this XML is built. It is restored in
            ' Finally, even on error.
            If busCategorySchemaDirs IsNot preferredBusCategorySchemaDirs Then
                ' set test directories
                RTContext.XmlHelpers.PreferredSchemaSubDirectories = busCategorySchemaDirs
            End If

            Try
                bData = deviceTypeIdent.CreateXML(RTContext)
            Finally
                If busCategorySchemaDirs IsNot preferredBusCategorySchemaDirs Then
                    ' restore test directories
                    RTContext.XmlHelpers.PreferredSchemaSubDirectories = preferredBusCategorySchemaDirs
                End If
            End Try
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(bData)
        End Try
        Return bData
    End Function


    ''' <summary>
    ''' Cancels the current action
    ''' </summary>
    ''' <param name="InvokeId">The invoke identifier</param>
    ''' <returns>True, if there was an up/download running and the cancel process will be started. False, if nothing was running or the FDT state does not allow transactions</returns>
    Protected Overridable Function IDtmOnlineParameter_CancelAction(ByVal InvokeId As String) As Boolean Implements IDtmOnlineParameter.CancelAction
        Tracer.EnterMethod(Tracer.CurrentMethod, InvokeId)
        Dim cancel As Boolean = False
        'Block MASTER for setting in parameters

        m_InQueue.LockQueue()
        Try
            ' GoingOffline is not accepted here, unlike in CancelRequest.
            If (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return cancel
            End If

            Tracer.ReportMessage(Tracer.CurrentMethod, InvokeId, "cancels request")

            cancel = RTContext.DataModel.CancelUpDownload(InvokeId)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            SafeUnlockInQueue()
            Tracer.LeaveMethod(cancel)
        End Try
        Return cancel
    End Function

    ''' <summary>
    ''' Starts the parameter download
    ''' </summary>
    ''' <param name="InvokeId">The invoke identifier</param>
    ''' <param name="parameterPath">The path to the parameters</param>
    ''' <returns>True, if the download process could be started successfully</returns>
    Protected Overridable Function IDtmOnlineParameter_DownloadRequest(ByVal InvokeId As String, ByVal parameterPath As String) As Boolean Implements IDtmOnlineParameter.DownloadRequest
        Tracer.EnterMethod(Tracer.CurrentMethod, InvokeId, parameterPath)
        Dim bRequest As Boolean = False
        m_InQueue.LockQueue()
        Try
            If Not FdtCommRequestPermitted() Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return bRequest
            End If

            If ProhibitKeyOperation(RTKeyOperation.DownloadRequest) Then
                Return bRequest
            End If

            ' synch from GUI
            DtmEvent(RTDtmEventType.GuiValidateData)

            Tracer.ReportMessage(Tracer.CurrentMethod, InvokeId, "triggers download")

            bRequest = RTContext.DataModel.TriggerUpDownload(InvokeId, parameterPath, True)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            SafeUnlockInQueue()
            ' Every False result logs an error, including refusals and a prohibited key.
            If Not bRequest Then
                RTContext.LogErrorMessage(RTContext.GetRuntimeDictionaryMessage("cannot_start_param_download"))
            End If
            Tracer.LeaveMethod(bRequest)
        End Try
        Return bRequest
    End Function

    ''' <summary>
    ''' Starts the parameter upload
    ''' </summary>
    ''' <param name="InvokeId">The invoke identifier</param>
    ''' <param name="parameterPath">The path to the parameters</param>
    ''' <returns>True, if the upload process could be started successfully</returns>
    Protected Overridable Function IDtmOnlineParameter_UploadRequest(ByVal InvokeId As String, ByVal parameterPath As String) As Boolean Implements IDtmOnlineParameter.UploadRequest
        Tracer.EnterMethod(Tracer.CurrentMethod, InvokeId, parameterPath)
        Dim bRequest As Boolean = False
        m_InQueue.LockQueue()
        Try
            If Not FdtCommRequestPermitted() Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return bRequest
            End If

            If ProhibitKeyOperation(RTKeyOperation.UploadRequest) Then
                Return bRequest
            End If

            ' synch from GUI
            DtmEvent(RTDtmEventType.GuiValidateData)

            Tracer.ReportMessage(Tracer.CurrentMethod, InvokeId, "triggers upload")

            bRequest = RTContext.DataModel.TriggerUpDownload(InvokeId, parameterPath, False)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            SafeUnlockInQueue()
            ' Every False result logs an error, including refusals and a prohibited key.
            If Not bRequest Then
                RTContext.LogErrorMessage(RTContext.GetRuntimeDictionaryMessage("cannot_start_param_upload"))
            End If
            Tracer.LeaveMethod(bRequest)
        End Try
        Return bRequest
    End Function


    ''' <summary>
    ''' Returns the parameters and children as XML node structure
    ''' </summary>
    ''' <param name="parameterPath">The path of the parent parameter 
    ''' <value>empty string for all top level parameters</value></param>
    ''' <returns>The parameters and children in xml node format</returns>
    Protected Overridable Function IDtmParameter_GetParameters(ByVal parameterPath As String) As String Implements IDtmParameter.GetParameters
        Tracer.EnterMethod(Tracer.CurrentMethod, parameterPath)
        Dim Parameters As String = String.Empty
        m_InQueue.LockQueue()
        Try
            If (FdtState <> RTDtmFdtState.dfsConfigured) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return Parameters
            End If

            ' A prohibited read is not refused. The lookup and XML steps still run, but on a
            ' placeholder path instead of the requested one.
            If ProhibitKeyOperation(RTKeyOperation.GetParameters) Then
                ' build invalid path
                parameterPath = "_invalid_path_"
            End If

            ' synch from GUI
            DtmEvent(RTDtmEventType.GuiValidateData)

            Dim parameterList As IRTParameterList = RTContext.DataModel.GetParameterList(parameterPath)

            Tracer.ReportMessage(Tracer.CurrentMethod, parameterPath, "building DTM parameters for path")

            Parameters = RTContext.DtmParameters.CreateXML(RTContext, parameterList)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            SafeUnlockInQueue()
            Tracer.LeaveMethod(Parameters)
        End Try
        Return Parameters
    End Function

    ''' <summary>
    ''' Sets the values of existing parameters
    ''' </summary>
    ''' <param name="parameterPath">The path of the parent parameter 
    ''' <value>empty string for all top level parameters</value></param>
    ''' <param name="FdtXmlDocument">The parameters and children in xml node format</param>
    ''' <returns>True on success</returns>
    ''' <remarks>You may call this method only if the UserLevel permits it
    ''' <seealso cref="UserInformation"></seealso></remarks>
    Protected Overridable Function IDtmParameter_SetParameters(ByVal parameterPath As String, ByVal FdtXmlDocument As String) As Boolean Implements IDtmParameter.SetParameters
        ' Holds a specific error for the final log. If it stays empty, the generic message is
        ' used.
        Dim errorInfo As String = ""

        Tracer.EnterMethod(Tracer.CurrentMethod, parameterPath, FdtXmlDocument)
        Dim paramChanged As Boolean = False
        'Block MASTER for setting in parameters

        m_InQueue.LockQueue()
        Try
            If (FdtState <> RTDtmFdtState.dfsConfigured) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return paramChanged
            End If

            ' Without access no parameter can be changed, and the generic error is logged.
            If RTContext.UserInformation.UserLevel = Global.Jigfdt.Fdt100.FdtUserLevel.fulNoAccess Then
                Return paramChanged
            End If

            If ProhibitKeyOperation(RTKeyOperation.SetParameters) Then
                ' build invalid path
                parameterPath = "_invalid_path_"
            End If

            ' lock data set
            If Not RTContext.DtmDataState.LockData() Then
                ' Kept so the Finally logs the lock failure instead of the generic message.
                errorInfo = RTContext.GetRuntimeDictionaryMessage("cannot_lock_data_set")
                Return paramChanged
            End If

            ' write reversable parameter updates into audit trail
            Dim auditSequenceId As String = RTContext.AuditTrail.StartSequence("IDtmParameter::SetParameters()", CRTAuditTrail.RTAuditTrailEventType.attpVariableEvent, CRTAuditTrail.RTAuditTrailEventTarget.attgInstanceDataSet)
            DtmEvent(RTDtmEventType.ReversableParamUpdateStart)

            ' The end event, the end of the audit trail and the unlock run in this order even
            ' if reading the XML throws. The end event carries whether anything changed.
            Try
                Dim parameters As IRTParameterList = RTContext.DataModel.GetParameterList(parameterPath)

                Tracer.ReportMessage(Tracer.CurrentMethod, parameterPath, "setting DTM parameters for path")

                paramChanged = RTContext.DtmParameters.ReadXML(FdtXmlDocument, RTContext, parameters)
            Finally
                DtmEvent(RTDtmEventType.ReversableParamUpdateEnd, paramChanged)

                ' end audit trail
                RTContext.AuditTrail.EndSequence(auditSequenceId)

                ' unlock the FDT
                RTContext.DtmDataState.UnlockData()
            End Try
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            If Not paramChanged Then
                If errorInfo.Length = 0 Then
                    errorInfo = RTContext.GetRuntimeDictionaryMessage("cannot_set_parameters")
                End If
                RTContext.LogErrorMessage(errorInfo)
            End If

            SafeUnlockInQueue()
            Tracer.LeaveMethod(paramChanged)
        End Try
        Return paramChanged
    End Function


    ''' <summary>
    ''' Returns the item list
    ''' </summary>
    ''' <returns>Empty string on error</returns>
    Public Overridable Function GetItemList() As String Implements IDtmSingleDeviceDataAccess.GetItemList, _
                             IDtmSingleInstanceDataAccess.GetItemList

        Tracer.EnterMethod(Tracer.CurrentMethod)
        Dim itemList As String = String.Empty
        m_InQueue.LockQueue()
        Try
            If (FdtState <> RTDtmFdtState.dfsConfigured) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return itemList
            End If

            itemList = RTContext.DtmSingleData.CreateInstanceItemList()
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            SafeUnlockInQueue()
            Tracer.LeaveMethod(itemList)
        End Try
        Return itemList
    End Function

    ''' <summary>
    ''' Reads the instance data
    ''' </summary>
    ''' <returns>The instance data in XML format or empty string on error</returns>
    Public Overridable Function Read(ByVal itemSelectionList As String) As String Implements IDtmSingleDeviceDataAccess.Read, _
                                  IDtmSingleInstanceDataAccess.Read

        Tracer.EnterMethod(Tracer.CurrentMethod, itemSelectionList)
        Dim itemList As String = String.Empty
        m_InQueue.LockQueue()
        Try
            If (FdtState <> RTDtmFdtState.dfsConfigured) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return itemList
            End If

            If ProhibitKeyOperation(RTKeyOperation.SingleDataRead) Then
                itemList = RTContext.DtmSingleData.ReadInstanceData(itemSelectionList, CRTDtmSingleData.RTSingleDataError.sderDTMSpecific)
                Return itemList
            End If

            ' synch from GUI
            DtmEvent(RTDtmEventType.GuiValidateData)

            Tracer.ReportMessage(Tracer.CurrentMethod, itemSelectionList, "reads instance data")

            itemList = RTContext.DtmSingleData.ReadInstanceData(itemSelectionList, CRTDtmSingleData.RTSingleDataError.sderNone)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            SafeUnlockInQueue()
            Tracer.LeaveMethod(itemList)
        End Try
        Return itemList
    End Function


    ''' <summary>
    ''' Writes the instance data or gives an action command
    ''' </summary>
    ''' <returns>The result of the write operation in XML format or empty string on error</returns>
    Public Overridable Function Write(ByVal itemList As String) As String Implements IDtmSingleDeviceDataAccess.Write, _
                       IDtmSingleInstanceDataAccess.Write

        Tracer.EnterMethod(Tracer.CurrentMethod, itemList)
        Dim resultItemList As String = String.Empty
        m_InQueue.LockQueue()
        Try
            If (FdtState <> RTDtmFdtState.dfsConfigured) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return resultItemList
            End If

            If RTContext.UserInformation.UserLevel = Global.Jigfdt.Fdt100.FdtUserLevel.fulNoAccess Then
                Return resultItemList
            End If

            ' Prohibited writes and failed locks still return an item list, marked with the
            ' matching error, instead of an empty string.
            If ProhibitKeyOperation(RTKeyOperation.SingleDataWrite) Then
                resultItemList = RTContext.DtmSingleData.WriteInstanceData(itemList, CRTDtmSingleData.RTSingleDataError.sderDTMSpecific)
                Return resultItemList
            End If

            ' lock data set
            If Not RTContext.DtmDataState.LockData() Then
                resultItemList = RTContext.DtmSingleData.WriteInstanceData(itemList, CRTDtmSingleData.RTSingleDataError.sderNoLock)
                Return resultItemList
            End If

            Dim auditSequenceId As String = RTContext.AuditTrail.StartSequence("IDtmSingleInstanceDataAccess::Write()", CRTAuditTrail.RTAuditTrailEventType.attpVariableEvent, CRTAuditTrail.RTAuditTrailEventTarget.attgInstanceDataSet)
            DtmEvent(RTDtmEventType.ReversableParamUpdateStart)

            Try
                Tracer.ReportMessage(Tracer.CurrentMethod, itemList, "writes instance data")

                resultItemList = RTContext.DtmSingleData.WriteInstanceData(itemList, CRTDtmSingleData.RTSingleDataError.sderNone)
            Finally
                ' The end event always reports a change here, whatever the write result.
                DtmEvent(RTDtmEventType.ReversableParamUpdateEnd, True)

                ' end audit trail
                RTContext.AuditTrail.EndSequence(auditSequenceId)

                ' unlock the FDT
                RTContext.DtmDataState.UnlockData()
            End Try
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            SafeUnlockInQueue()
            Tracer.LeaveMethod(resultItemList)
        End Try
        Return resultItemList
    End Function

    ''' <summary>
    ''' Starts the instance/device data item list request
    ''' </summary>
    ''' <param name="invokeId">The ID that will be used for asynchonous result Response </param>
    Public Overridable Sub ItemListRequest(ByVal invokeId As String) Implements IDtmSingleDeviceDataAccess.ItemListRequest, _
                       IDtmSingleInstanceDataAccess.ItemListRequest

        Tracer.EnterMethod(Tracer.CurrentMethod, invokeId)
        m_InQueue.LockQueue()
        Try
            If (FdtState <> RTDtmFdtState.dfsConfigured) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Exit Sub
            End If

            RTContext.DtmSingleData.DeviceItemListRequest(invokeId)
        Catch ex As Exception
            Tracer.ReportException(ex)
            ' ensure that a response is sent
            RTContext.FDTContainer.OnItemListResponse(invokeId, String.Empty)
        Finally
            SafeUnlockInQueue()
            Tracer.LeaveMethod()
        End Try
    End Sub

    ''' <summary>
    ''' Starts the device read operation
    ''' </summary>
    ''' <param name="invokeId">The id of the request</param>
    Public Overridable Sub ReadRequest(ByVal invokeId As String, ByVal itemSelectionList As String) Implements IDtmSingleInstanceDataAccess.ReadRequest, _
                       IDtmSingleDeviceDataAccess.ReadRequest

        Tracer.EnterMethod(Tracer.CurrentMethod, invokeId, itemSelectionList)
        m_InQueue.LockQueue()
        Try
            If Not FdtCommRequestPermitted() Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Exit Sub
            End If

            ' mark as active task
            RTContext.FDTContainer.ReleaseCommTasks.AddTask(invokeId)

            ' The invoke id has already been registered as a communication task, so a release
            ' of communication waits for it. CancelRequest finishes it.
            If ProhibitKeyOperation(RTKeyOperation.SingleDataRead) Then
                RTContext.DtmSingleData.DeviceReadRequest(invokeId, itemSelectionList, CRTDtmSingleData.RTSingleDataError.sderDTMSpecific)
                Exit Sub
            End If

            Tracer.ReportMessage(Tracer.CurrentMethod, invokeId, "requests device read")

            RTContext.DtmSingleData.DeviceReadRequest(invokeId, itemSelectionList, CRTDtmSingleData.RTSingleDataError.sderNone)
        Catch ex As Exception
            Tracer.ReportException(ex)
            ' ensure that a response is sent
            RTContext.FDTContainer.OnReadResponse(invokeId, String.Empty)
        Finally
            SafeUnlockInQueue()
            Tracer.LeaveMethod()
        End Try
    End Sub

    ''' <summary>
    ''' Starts the device write operation
    ''' </summary>
    ''' <param name="invokeId">The id of the request</param>
    Public Overridable Sub WriteRequest(ByVal invokeId As String, ByVal itemList As String) Implements IDtmSingleInstanceDataAccess.WriteRequest, _
                       IDtmSingleDeviceDataAccess.WriteRequest

        Tracer.EnterMethod(Tracer.CurrentMethod, invokeId, itemList)
        m_InQueue.LockQueue()
        Try
            If Not FdtCommRequestPermitted() Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Exit Sub
            End If

            ' mark as active task
            RTContext.FDTContainer.ReleaseCommTasks.AddTask(invokeId)

            If ProhibitKeyOperation(RTKeyOperation.SingleDataWrite) Then
                RTContext.DtmSingleData.DeviceWriteRequest(invokeId, itemList, CRTDtmSingleData.RTSingleDataError.sderDTMSpecific)
                Exit Sub
            End If

            ' Both missing access and a failed lock answer with the no-lock error.
            If (RTContext.UserInformation.UserLevel = Global.Jigfdt.Fdt100.FdtUserLevel.fulNoAccess) OrElse Not RTContext.DtmDataState.LockData() Then
                RTContext.DtmSingleData.DeviceWriteRequest(invokeId, itemList, CRTDtmSingleData.RTSingleDataError.sderNoLock)
                Exit Sub
            End If

            Try
                Tracer.ReportMessage(Tracer.CurrentMethod, invokeId, "requests device write")
                RTContext.DtmSingleData.DeviceWriteRequest(invokeId, itemList, CRTDtmSingleData.RTSingleDataError.sderNone)
            Finally
                ' The data set is unlocked as soon as DeviceWriteRequest returns.
                RTContext.DtmDataState.UnlockData()
            End Try
        Catch ex As Exception
            Tracer.ReportException(ex)
            ' ensure that a response is sent
            RTContext.FDTContainer.OnWriteResponse(invokeId, String.Empty)
        Finally
            SafeUnlockInQueue()
            Tracer.LeaveMethod()
        End Try
    End Sub

    ''' <summary>
    ''' Cancels the DTM device data read or write operation
    ''' </summary>
    ''' <param name="invokeId">The id of the request</param>
    ''' <returns>True, if there was a request running and the cancel has been triggered</returns>
    Public Overridable Function CancelRequest(ByVal invokeId As String) As Boolean Implements IDtmSingleInstanceDataAccess.CancelRequest, _
                       IDtmSingleDeviceDataAccess.CancelRequest

        Tracer.EnterMethod(Tracer.CurrentMethod, invokeId)
        Dim cancelled As Boolean = False
        m_InQueue.LockQueue()
        Try
            If (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Return cancelled
            End If

            Tracer.ReportMessage(Tracer.CurrentMethod, invokeId, "cancels device read/write")

            cancelled = RTContext.DtmSingleData.DeviceCancelRequest(invokeId)
            ' A cancelled request no longer counts as an active communication task.
            If cancelled Then
                RTContext.FDTContainer.ReleaseCommTasks.TaskHasFinished(invokeId, True)
            End If
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            SafeUnlockInQueue()
            Tracer.LeaveMethod(cancelled)
        End Try
        Return cancelled
    End Function

    ''' <summary>
    ''' event that is raised if a transaction has to be cancelled
    ''' </summary>
    Protected Overridable Sub IFdtCommunicationEvents_OnAbort(ByVal CommunicationReference As String) Implements IFdtCommunicationEvents.OnAbort
        Tracer.EnterMethod(Tracer.CurrentMethod, CommunicationReference)
        Try
            If (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Exit Sub
            End If

            ' Frame communication events are not handled inside the frame call. They are
            ' queued and invoked on the communicator by method name, which must match its
            ' method.
            m_InQueue.QueueCall(RTContext.Communicator, "OnAbort", CommunicationReference)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod()
        End Try
    End Sub

    ''' <summary>
    ''' event that is raised if a connect Response has occured
    ''' </summary>
    Protected Overridable Sub IFdtCommunicationEvents_OnConnectResponse(ByVal InvokeId As String, ByVal Response As String) Implements IFdtCommunicationEvents.OnConnectResponse
        Tracer.EnterMethod(Tracer.CurrentMethod, InvokeId, Response)
        Try
            If (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Exit Sub
            End If

            m_InQueue.QueueCall(RTContext.Communicator, "OnConnectResponse", InvokeId, Response)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod()
        End Try
    End Sub

    ''' <summary>
    ''' event that is raised if a disconnect Response has occured
    ''' </summary>
    Protected Overridable Sub IFdtCommunicationEvents_OnDisconnectResponse(ByVal InvokeId As String, ByVal Response As String) Implements IFdtCommunicationEvents.OnDisconnectResponse
        Tracer.EnterMethod(Tracer.CurrentMethod, InvokeId, Response)
        Try
            If (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Exit Sub
            End If

            m_InQueue.QueueCall(RTContext.Communicator, "OnDisconnectResponse", InvokeId, Response)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod()
        End Try
    End Sub

    ''' <summary>
    ''' event that is raised if a transaction Response is invoked.
    ''' </summary>
    Protected Overridable Sub IFdtCommunicationEvents_OnTransactionResponse(ByVal InvokeId As String, ByVal Response As String) Implements IFdtCommunicationEvents.OnTransactionResponse
        Tracer.EnterMethod(Tracer.CurrentMethod, InvokeId, Response)
        Try
            If (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Exit Sub
            End If

            m_InQueue.QueueCall(RTContext.Communicator, "OnTransactionResponse", InvokeId, Response)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod()
        End Try
    End Sub

    ''' <summary>
    ''' event that is raised if a connect response 2 has occured
    ''' </summary>
    ''' <param name="InvokeId">
    ''' Request ID of the related connect() method
    ''' </param>
    ''' <param name="ParentInformation">
    ''' ParentInformation String from the preceding onConnectRequest2() event
    ''' </param>
    ''' <param name="Response">
    ''' response of the connect2() transaction.
    ''' </param>
    Protected Overridable Sub IFdtCommunicationEvents2_OnConnectResponse2(ByVal invokeId As String, ByVal parentInformation As String, ByVal response As String) Implements IFdtCommunicationEvents2.OnConnectResponse2
        Tracer.EnterMethod(Tracer.CurrentMethod, invokeId, parentInformation, response)
        Try
            If (FdtState <> RTDtmFdtState.dfsGoingOffline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsGoingOnline) AndAlso _
               (FdtState <> RTDtmFdtState.dfsCommunicationSet) Then
                Tracer.ReportMessage(INVALID_IN_FDT_CALL, ITracer.RTSeverity.rtsImportant)
                Exit Sub
            End If

            m_InQueue.QueueCall(RTContext.Communicator, "OnConnectResponse2", invokeId, parentInformation, response)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod()
        End Try
    End Sub

    ''' <summary>
    ''' event that is called if a child device parameter has changed
    ''' </summary>
    Protected Overridable Sub IFdtEvents_OnChildParameterChanged(ByVal aSystemTag As String) Implements IFdtEvents.OnChildParameterChanged
        Tracer.EnterMethod(Tracer.CurrentMethod, aSystemTag)
        Try
            ' Forwarded in any FDT state. The data state decides how to handle it.
            RTContext.DtmDataState.OnChildParameterChanged(aSystemTag)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod()
        End Try
    End Sub

    ''' <summary>
    ''' Adjust the DTM to a lock change
    ''' </summary>
    ''' <param name="aSystemTag">The dtm identifier</param>
    ''' <param name="aUserName">The name shown in the lock state (offline config)</param>
    Protected Overridable Sub IFdtEvents_OnLockDataSet(ByVal aSystemTag As String, ByVal aUserName As String) Implements IFdtEvents.OnLockDataSet
        Tracer.EnterMethod(Tracer.CurrentMethod, aSystemTag, aUserName)
        Try
            RTContext.DtmDataState.OnLockDataSet(aSystemTag, aUserName)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod()
        End Try
    End Sub

    ''' <summary>
    ''' event that is raised if the parameters have been changed
    ''' </summary>
    Protected Overridable Sub IFdtEvents_OnParameterChanged(ByVal aSystemTag As String, ByVal aParameter As String) Implements IFdtEvents.OnParameterChanged
        Tracer.EnterMethod(Tracer.CurrentMethod, aSystemTag, aParameter)
        Try
            RTContext.DtmDataState.OnParameterChanged(aSystemTag, aParameter)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod()
        End Try
    End Sub


    ''' <summary>
    ''' Adjust the DTM to a lock change
    ''' </summary>
    ''' <param name="aSystemTag">The dtm identifier</param>
    ''' <param name="aUserName">The name shown in the lock state (offline config)</param>
    Protected Overridable Function IFdtEvents_OnUnlockDataSet(ByVal aSystemTag As String, ByVal aUserName As String) As Boolean Implements IFdtEvents.OnUnlockDataSet
        Tracer.EnterMethod(Tracer.CurrentMethod, aSystemTag, aUserName)
        Dim bUnlock As Boolean = False
        Try
            bUnlock = RTContext.DtmDataState.OnUnlockDataSet(aSystemTag, aUserName)
        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod(bUnlock)
        End Try
        Return bUnlock
    End Function


    Public Sub New(ByVal aRTContext As CRTContext)
        MyBase.New(aRTContext)
    End Sub

    ''' <summary>
    ''' size of the last persisted instance data
    ''' </summary>
    Private m_nLastPersistentSize As Long = 0

    ''' <summary>
    ''' pending save request during "prepare to release"
    ''' </summary>
    Private m_SaveTask As New CRTTaskList()

    ''' <summary>
    ''' Returns the FDT version that is used by the installed frame
    ''' </summary>
    Public ReadOnly Property DtmFdtVersion() As CRTFdtVersionInfo.FdtVersion
        Get
            ' Only two versions can result: 1.2.1 if the frame's version includes it,
            ' otherwise the default.
            If RTContext.FDTContainer.FrameFdtVersion.Includes(CRTFdtVersionInfo.FdtVersion121) Then
                Return CRTFdtVersionInfo.FdtVersion121
            End If
            Return CRTFdtVersionInfo.DefaultFdtVersion
        End Get
    End Property

    ''' <summary>
    ''' Returns the FDT information of the default data set format
    ''' </summary>
    ''' <remarks>
    ''' This property is only compatible with FDT 1.2.1
    ''' </remarks>
    Public Shared ReadOnly Property GenericDataSetFormat() As CRTDtmInit.RTDataSetFormat
        Get
            Return m_GenericDataSetFormat
        End Get
    End Property
    ''' <summary>
    ''' Holds the FDT information of the default (generic) data set format
    ''' </summary>
    Private Shared ReadOnly m_GenericDataSetFormat As New CRTDtmInit.RTDataSetFormat("03B3C0A9-3A95-4f52-B5C8-68277160EECC", "DTMMaster Runtime FDT 1.2.1 generic dataset", Nothing)

    ''' <summary>
    ''' A list of FDT information for all generic data set formats supported by DTMRuntime
    ''' </summary>
    ''' <remarks>
    ''' This property is only compatible with FDT 1.2.1
    ''' </remarks>
    Public Shared ReadOnly Property SupportedGenericDataSetFormats() As CRTDtmInit.RTDataSetFormat()
        Get
            ' Returns a copy, so a caller that changes the array does not change the shared
            ' list.
            Return CType(m_SupportedGenericDataSetFormats.Clone(), CRTDtmInit.RTDataSetFormat())
        End Get
    End Property
    ''' <summary>
    ''' A list of FDT information for all generic data set formats supported by DTMRuntime
    ''' </summary>
    Private Shared ReadOnly m_SupportedGenericDataSetFormats As CRTDtmInit.RTDataSetFormat() = { _
         New CRTDtmInit.RTDataSetFormat("9FBF2E07-8C43-494a-90EE-23F710A5F9E2", "DTMMaster Runtime 3301 generic dataset", "full")}

End Class
