' Keeps a Profibus slave's BMCP hex string and its per-slot module-type parameters in step with
' each other, and builds and lays out the data model's channels from the channel database.
' CreateChannels records the BMCP parameter address and creates one channel per channel definition
' under every module default. InitNew and ReadFromPropBag then fill m_ParamValues and hook each
' buffered parameter to OnResolveDepend. On a resolve that finds a changed value, OnResolveDepend
' rebuilds the module parameters from the BMCP or the BMCP from the module parameters.
' ConfigureChannelsFromBMCP activates the channels of the filled slots and assigns their bit
' positions in the input and output process images. Every method that reads the BMCP goes through
' GetBMCPObjectFromModule, which builds a new slave BMCP object from the channel database on each
' call.
Option Explicit On

Imports MIDETRA.DTM.Global.Tracing
Imports MIDETRA.DTM.Model.DataServer
Imports MIDETRA.DTM.Model.DataModel
Imports MIDETRA.DTM.Model.ChannelModel
Imports MIDETRA.DTM.Model.ChannelModel.Profibus
Imports MIDETRA.DTM.Model.CommunicationModel
Imports MIDETRA.DTM.Model.CommunicationModel.Profibus
Imports MIDETRA.DTM.FDT.Comm_PB
Imports MIDETRA.DTM.FDT.Runtime
Imports LANTAVIA.Libraries.ProcessModel
Imports LANTAVIA.Libraries.Core

Namespace DeviceDTM.Business
''' <summary>
''' Represents a profibus slave DTM data model.
''' </summary>
''' <remarks></remarks>
<System.Runtime.InteropServices.ComVisible(False)>
Public Class CProfibusDtmDataModel

    Inherits CDtmDataModel


#Region "Dependencies"

    ' Dynamic parameter dependencies in case of the BMCP parameter and all profibus slot modules
    Private m_ParamValues As New Hashtable

    ' Address to BMCP parameter
    Private m_BMCPParamAddress As String = ""

    ''' <summary>
    ''' Adds a parameter to the dependency list.
    ''' </summary>
    ''' <param name="aParameter"></param>
    ''' <remarks></remarks>
    Protected Sub AddDynamicDependency(ByVal aParameter As CParameter)
        ' A null parameter is skipped without a message, so an address that yields no parameter
        ' simply stays out of the buffer and never triggers OnResolveDepend.
        If aParameter IsNot Nothing Then
            ' Add parameter to dependency list (assumed that parameter list is thread safe)
            SyncLock m_ParamValues
                ' Hooking the callback ties every later resolve of this parameter to
                ' OnResolveDepend, which compares the current value against the string buffered on
                ' the next line.
                aParameter.OnResolveDepend = AddressOf OnResolveDepend
                ' Hashtable.Add throws on a key that is already present, so an address may be
                ' added only once between clears; InitDependencyBuffer clears the table before
                ' adding for this reason. The value is buffered as its string form, the same form
                ' that RefreshDynamicDependencyBuffer and OnResolveDepend compare against.
                m_ParamValues.Add(aParameter.Address, aParameter.Value.ToString())
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Initialzes the value buffer for dependent parameters.
    ''' </summary>
    ''' <remarks>Call this method after configurtaion</remarks>
    Protected Sub InitDependencyBuffer()

        ' SyncLock is reentrant on the same thread, so the nested locks taken by
        ' AddDynamicDependency during this rebuild do not block.
        SyncLock m_ParamValues
            ' Clear values in case of reconfiguration
            m_ParamValues.Clear()

            ' Find parameters that depend on the board type
            Dim lServer As CDtmServer = Me.GetDataServer(CProcessTransServer.MainServerId)
            ' The channel database hangs off the main server once it is cast to CTransServer; when
            ' it is absent, the buffer stays empty and no callbacks are hooked.
            Dim lChannelModule As CChannelModule = CType(lServer, CTransServer).ChannelModule

            ' An empty m_BMCPParamAddress means CreateChannels found no BMCP parameter; in that
            ' case nothing is buffered at all, so no parameter change can trigger an update.
            If lChannelModule IsNot Nothing AndAlso m_BMCPParamAddress <> "" Then
                ' The BMCP parameter is registered first; its changes are routed by
                ' OnResolveDepend to UpdateParametersfromBMCP.
                AddDynamicDependency(lServer.GetParameter(m_BMCPParamAddress))

                ' Find BMCP parameters
                For Each lPBDefaults As CProfibusModuleDefault In CType(lChannelModule.CfgDataDefaults, SortedList).Values
                    ' Each module default contributes its associated parameter; changes to any of
                    ' these are routed to UpdateBMCPFromParameters.
                    AddDynamicDependency(lServer.GetParameter(lPBDefaults.AssocParameter))
                Next
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Compares the given parameter with the buffered old value.
    ''' The old value is overwritten in case of changes.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub RefreshDynamicDependencyBuffer(ByVal aParameter As CParameter)
        SyncLock m_ParamValues
            ' The Hashtable indexer returns Nothing for a missing key, so a parameter that was
            ' never registered is ignored here.
            Dim lParameterValue As String = DirectCast(m_ParamValues.Item(aParameter.Address), String)
            If lParameterValue IsNot Nothing Then
                Dim lParamCurrentValue As String = aParameter.Value.ToString()
                ' Only the buffer is updated and no update method runs. Callers use this right
                ' after they have written the parameter themselves, so a later OnResolveDepend
                ' sees no difference and does not start the opposite update.
                If lParameterValue <> lParamCurrentValue Then
                    m_ParamValues.Item(aParameter.Address) = lParamCurrentValue
                End If
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Callback method for dependent parameter which must be resolved actively
    ''' </summary>
    ''' <param name="aParameter"></param>
    ''' <remarks></remarks>
    Protected Sub OnResolveDepend(ByVal aParameter As CParameter)
        ' The whole compare-and-update, including the update method it calls, runs under the lock,
        ' so concurrent resolves are serialized; the RefreshDynamicDependencyBuffer calls made
        ' inside the update reenter the same lock on this thread.
        SyncLock m_ParamValues
            Dim lParameterValue As String = DirectCast(m_ParamValues.Item(aParameter.Address), String)
            If lParameterValue IsNot Nothing Then
                Dim lParamCurrentValue As String = aParameter.Value.ToString()
                ' The buffer takes the new value before the update runs. Example: the buffer holds
                ' the old BMCP string and the parameter now reads a different one; the buffer is
                ' set to the new string, and the writes made by the update are refreshed in the
                ' buffer too, so they compare equal when they come back through here.
                If lParameterValue <> lParamCurrentValue Then
                    m_ParamValues.Item(aParameter.Address) = lParamCurrentValue

                    ' The address decides the direction: the BMCP parameter drives the module
                    ' parameters, while any other registered address, which can only be a module
                    ' parameter, drives the BMCP.
                    If aParameter.Address = m_BMCPParamAddress Then 'Is this the BMCP parameter?
                        ' Get all board types and actual BMCP parameter and configures the slave on this base.
                        UpdateParametersfromBMCP()

                    Else 'No, it is a module parameter type
                        ' Recreate the BMCP if the module type is changed
                        UpdateBMCPFromParameters()
                    End If
                End If
            End If
        End SyncLock
    End Sub

#End Region
#Region "Help methods"

    ''' <summary>
    ''' Tranforms the profibus module type (i.e. "MIDETRA_ADAP_L") to a module type ID (i.e. "MIDETRA_B_068").
    ''' </summary>
    ''' <param name="aModuleTypeDescr"></param>
    ''' <returns>The module type id or an empty string in an error ocures</returns>
    ''' <remarks></remarks>
    Protected Function GetModuleTypeIdFromModuleTypeDescr(ByVal aModuleTypeDescr As String) As String
        ' Looks the description up by a linear search over the module codes; the first code whose
        ' TypeD matches exactly, using the case-sensitive String.Compare overload, gives the ID.
        Dim lServer As CDtmServer = Me.GetDataServer(CProcessTransServer.MainServerId)
        Dim lChannelModule As CChannelModule = CType(lServer, CTransServer).ChannelModule

        ' Without a channel database no lookup is possible and the empty string is returned.
        If lChannelModule IsNot Nothing Then

            For Each lPBModuleCode As CProfibusModuleCode In CType(lChannelModule.CfgDataCodes, SortedList).Values
                If String.Compare(lPBModuleCode.TypeD, aModuleTypeDescr) = 0 Then Return lPBModuleCode.ID
            Next
        End If

        ' The empty string means no match; UpdateBMCPFromParameters reports such a description as
        ' unknown and leaves that slot unchanged.
        Return ""
    End Function

    ''' <summary>
    ''' Creates a BMCP object using the channel database.
    ''' </summary>
    ''' <returns>BMCP object</returns>
    ''' <remarks>May be recursive</remarks>
    Protected Function GetBMCPObjectFromModule(aBMCPString As String) As LANTAVIA.DTM.Comm_PB.BMCP.CSlaveBMCP

        ' Static keeps one array for all calls. These are the default IDs whose absence is
        ' reported when the object is built from defaults; a missing one is only logged and
        ' building continues.
        Static lMandatoryDefaultIDs() As String = _
           {"SI_Flag", "Slave_Type", "Max_Diag_Data_Len", "Max_Alarm_Len", "Max_Channel_Data_Len", "Diag_Update_Delay", "Alarm_Mode", _
            "Add_SI_Flag", "C1_Timeout", "Prm_Data_Station_Status", "Prm_Data_WD_Fact_1", "Prm_Data_WD_Fact_2", "Prm_Data_Min_Tsdr", _
            "Prm_Data_Ident_Number", "Prm_Data_Group_Ident", "Prm_Data_DPV1_Status_1", "Prm_Data_DPV1_Status_2", "Prm_Data_DPV1_Status_3"}

        ' A new object per call, so each caller edits its own instance and nothing is shared
        ' between calls.
        Dim lBMCPSlave As New LANTAVIA.DTM.Comm_PB.BMCP.CSlaveBMCP(False)

        'Initialize BMCP module codes.
        Dim lServer As CDtmServer = Me.GetDataServer(CProcessTransServer.MainServerId)
        Dim lChannelModule As CChannelModule = CType(lServer, CTransServer).ChannelModule

        ' Without a channel database the object is returned as constructed, with no module types
        ' registered and no content, and a minor error is logged.
        If lChannelModule IsNot Nothing Then

            ' Every module code is registered before any slot content is applied; a code that
            ' cannot be added is logged and the loop carries on with the next code.
            For Each lPBModuleCode As CProfibusModuleCode In CType(lChannelModule.CfgDataCodes, SortedList).Values
                If Not lBMCPSlave.AddModuleType(lPBModuleCode.ID, lPBModuleCode.HexCode, lPBModuleCode.TypeD) Then
                    RTContext.Tracer.ReportMessage(String.Format("Cannot add BMCP data code of entry {0}", lPBModuleCode.ID), _
                                                      ITracer.RTSeverity.tscError, False)
                End If
            Next

            'Initialize BMCP object
            If aBMCPString <> "" Then
                ' A non-empty string is parsed as the whole BMCP. A parse failure is logged, and
                ' the object is still returned rather than raising an exception.
                If Not lBMCPSlave.SetBMCP(aBMCPString) Then
                    RTContext.Tracer.ReportMessage(String.Format("Cannot initialize BMCP object from invalid string '{0}'", aBMCPString), _
                                                      ITracer.RTSeverity.tscError, False)
                End If
            Else
                ' Initialize BMCP with cfg data defaults while reading file

                'Check mandatory parameter
                For Each lID As String In lMandatoryDefaultIDs
                    ' Missing mandatory IDs are only reported; the object is still filled from
                    ' whatever default entries exist.
                    If lChannelModule.BMCPDefaults.Item(lID) Is Nothing Then
                        RTContext.Tracer.ReportMessage(String.Format("Mandatory BMCP default code entry {0} not defined", lID), _
                                                          ITracer.RTSeverity.tscError, False)
                    End If
                Next

                ' Each default entry copies its HexValue into the BMCP field selected by its ID.
                For Each lPBBMCPDefault As CProfibusBMCPDefault In CType(lChannelModule.BMCPDefaults, SortedList).Values
                    Dim lBMCPDefaultType As String = lPBBMCPDefault.ID

                    Select Case lBMCPDefaultType
                        Case "SI_Flag"
                            lBMCPSlave.Std_Sl_Flag = lPBBMCPDefault.HexValue

                        Case "Slave_Type"
                            lBMCPSlave.Std_Slave_Type = lPBBMCPDefault.HexValue

                        Case "Max_Diag_Data_Len"
                            lBMCPSlave.Std_Max_Diag_Data_Len = lPBBMCPDefault.HexValue

                        Case "Max_Alarm_Len"
                            lBMCPSlave.Std_Max_Alarm_Len = lPBBMCPDefault.HexValue

                        Case "Max_Channel_Data_Len"
                            lBMCPSlave.Std_Max_Channel_Data_Len = lPBBMCPDefault.HexValue

                        Case "Diag_Update_Delay"
                            lBMCPSlave.Std_Diag_Update_Delay = lPBBMCPDefault.HexValue

                        Case "Alarm_Mode"
                            lBMCPSlave.Std_Alarm_Mode = lPBBMCPDefault.HexValue

                        Case "Add_SI_Flag"
                            lBMCPSlave.Std_Add_Sl_Flag = lPBBMCPDefault.HexValue

                        Case "C1_Timeout"
                            lBMCPSlave.Std_C1_Timeout = lPBBMCPDefault.HexValue

                        Case "Prm_Data_Station_Status"
                            lBMCPSlave.Prm_Station_Status = lPBBMCPDefault.HexValue

                        Case "Prm_Data_WD_Fact_1"
                            lBMCPSlave.Prm_WD_Fact_1 = lPBBMCPDefault.HexValue

                        Case "Prm_Data_WD_Fact_2"
                            lBMCPSlave.Prm_WD_Fact_2 = lPBBMCPDefault.HexValue

                        Case "Prm_Data_Min_Tsdr"
                            lBMCPSlave.Prm_Min_Tsdr = lPBBMCPDefault.HexValue

                        Case "Prm_Data_Ident_Number"
                            lBMCPSlave.Prm_Ident_Number = lPBBMCPDefault.HexValue

                        Case "Prm_Data_Group_Ident"
                            lBMCPSlave.Prm_Group_Ident = lPBBMCPDefault.HexValue

                        Case "Prm_Data_DPV1_Status_1"
                            lBMCPSlave.Prm_DPV1_Status_1 = lPBBMCPDefault.HexValue

                        Case "Prm_Data_DPV1_Status_2"
                            lBMCPSlave.Prm_DPV1_Status_2 = lPBBMCPDefault.HexValue

                        Case "Prm_Data_DPV1_Status_3"
                            lBMCPSlave.Prm_DPV1_Status_3 = lPBBMCPDefault.HexValue

                        ' These last four IDs are accepted when present but are not in the
                        ' mandatory list, so their absence is not reported.
                        Case "User_Prm_Data"
                            lBMCPSlave.Prm_User_Prm_Data = lPBBMCPDefault.HexValue

                        Case "Add_Tab"
                            lBMCPSlave.Add_Tab = lPBBMCPDefault.HexValue

                        Case "Slave_User_Data"
                            lBMCPSlave.Slave_User_Data = lPBBMCPDefault.HexValue

                        Case "Ext_Prm_Data"
                            lBMCPSlave.Ext_Prm_Data = lPBBMCPDefault.HexValue

                        Case Else
                            ' An unknown ID is logged and skipped; it does not stop the remaining
                            ' defaults from being applied.
                            RTContext.Tracer.ReportMessage(String.Format("Unknown BMCP default code {0}", lPBBMCPDefault.ID), _
                                                              ITracer.RTSeverity.tscError, False)
                    End Select
                Next

                'Create BMCP Module default
                If lChannelModule.CfgDataDefaults.Count > 0 Then
                    ' Slot numbers are 1-based and advance only on success, so a rejected default
                    ' leaves no gap. Example: with defaults A, B of an unknown type, and C, the
                    ' BMCP gets A in slot 1 and C in slot 2.
                    Dim lModuleSlotNumber As Integer = 0
                    ' Iterate over channel module types
                    For Each lPBModuleDefault As CProfibusModuleDefault In CType(lChannelModule.CfgDataDefaults, SortedList).Values
                        If lBMCPSlave.ModuleTypeExists(lPBModuleDefault.ModuleTypeID) Then
                            If lBMCPSlave.SetModuleTypeID(lModuleSlotNumber + 1, lPBModuleDefault.ModuleTypeID) Then
                                lModuleSlotNumber += 1
                            Else
                                RTContext.Tracer.ReportMessage(String.Format("Cannot add BMCP cfg data default of entry {0}", lPBModuleDefault.ID), _
                                                               ITracer.RTSeverity.tscError, False)
                            End If
                        Else
                            RTContext.Tracer.ReportMessage(String.Format("Unknown module type Id {0}", lPBModuleDefault.ModuleTypeID), _
                                                           ITracer.RTSeverity.tscError, False)
                        End If
                    Next
                Else
                    ' With no module defaults the BMCP keeps only the standard and parameter
                    ' fields set above.
                    RTContext.Tracer.ReportMessage("No cfg data defaults defined", ITracer.RTSeverity.tscMinorError, False)
                End If
            End If
        Else

            ' The returned object is then empty apart from what its constructor sets.
            RTContext.Tracer.ReportMessage("No valid channel database found", ITracer.RTSeverity.tscMinorError, False)
        End If

        ' Returned on every path, never Nothing, so callers use it without a null check.
        Return lBMCPSlave
    End Function

    ''' <summary>
    ''' Creates a profibus channel in the data model form the given communication element.
    ''' </summary>
    ''' <param name="aModelChannel"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function CreateProfibusChannel(ByVal aModelChannel As CProfibusIOChannel) As Boolean
        Try
            ' Starts unspecified; any device type or string encoding not handled below stays
            ' unspecified and the channel is rejected.
            Dim lDataType As CRTChannelElement.eDataType = CRTChannelElement.eDataType.eDTUNSPECIFIED

            ' The channel's data type text is parsed into device type, encoding and size
            ' information used for both the type mapping and the bit length.
            Dim lProfibusDataAttr As CCommandDataType = New CProfibusCommandDesc().Parse(aModelChannel.DataType)
            Dim lChannelName As String = aModelChannel.ChannelName

            ' Signed integers of 8, 16 and 32 bits all map to one integer type and both float
            ' widths to one float type; the width survives only in the bit length computed below.
            Select Case lProfibusDataAttr.DeviceType
                Case CCommandDataType.eDataType.eDTBit
                    lDataType = CRTChannelElement.eDataType.eDTBIT
                Case CCommandDataType.eDataType.eDTWord
                    lDataType = CRTChannelElement.eDataType.eDTUNSIGNED16
                Case CCommandDataType.eDataType.eDTByte
                    lDataType = CRTChannelElement.eDataType.eDTUNSIGNED8
                Case CCommandDataType.eDataType.eDTInt8, CCommandDataType.eDataType.eDTInt16, CCommandDataType.eDataType.eDTInt32
                    lDataType = CRTChannelElement.eDataType.eDTINTEGER
                Case CCommandDataType.eDataType.eDTFloat32, CCommandDataType.eDataType.eDTFloat64
                    lDataType = CRTChannelElement.eDataType.eDTFLOAT
                Case CCommandDataType.eDataType.eDTBitString
                    lDataType = CRTChannelElement.eDataType.eDTBITSTRING
                Case CCommandDataType.eDataType.eDTString
                    ' A string with an encoding other than the two handled here leaves the type
                    ' unspecified and is rejected.
                    Select Case lProfibusDataAttr.Encoding
                        Case CCommandDataType.eStringEncoding.eSTRING_ASCII
                            lDataType = CRTChannelElement.eDataType.eDTSTRING
                        Case CCommandDataType.eStringEncoding.eSTRING_Dates
                            lDataType = CRTChannelElement.eDataType.eDTTIME
                    End Select
                Case CCommandDataType.eDataType.eDTData
                    lDataType = CRTChannelElement.eDataType.eDTBYTESTRING
            End Select

            If lDataType = CRTChannelElement.eDataType.eDTUNSPECIFIED Then
                Me.RTContext.Tracer.ReportMessage(String.Format("Not supported datatype {0} in channel {1}", _
                                                              lProfibusDataAttr.DeviceType.ToString(), lChannelName), _
                                                 ITracer.RTSeverity.tscMinorError, False)
                ' Rejected channels are only reported as minor errors; CreateChannels continues
                ' with the next definition.
                Return False
            End If

            Dim lBitLen As Integer = aModelChannel.BitLength
            ' -1 marks a length that the data type does not fix.
            Dim lHardBitLen As Integer = -1

            ' Bit types report their size in bits and the others in bytes, so a SizeOf of 2 gives
            ' 16 bits.
            If lProfibusDataAttr.IsBitType Then
                lHardBitLen = lProfibusDataAttr.BitSizeOf
            Else
                lHardBitLen = 8 * lProfibusDataAttr.SizeOf
            End If

            ' When neither the type nor the configuration gives a length, the channel cannot be
            ' placed in the process image and is rejected.
            If lHardBitLen < 0 AndAlso lBitLen < 0 Then
                Me.RTContext.Tracer.ReportMessage(String.Format("BitLength of variable data type {0} not configured in channel {1}", _
                                                              lProfibusDataAttr.DeviceType.ToString(), lChannelName), _
                                                 ITracer.RTSeverity.tscMinorError, False)
                Return False
            End If

            ' A negative configured length takes the type's length; otherwise a configured length
            ' must equal any fixed type length. Example: a SizeOf of 4 gives 32 bits, so a
            ' configured 16 is rejected, a configured -1 becomes 32, and a type with no fixed
            ' length keeps the configured value.
            If lBitLen < 0 Then
                lBitLen = lHardBitLen
            ElseIf lHardBitLen >= 0 AndAlso lHardBitLen <> lBitLen Then
                Me.RTContext.Tracer.ReportMessage(String.Format("Configured BitLength of channel {0} doesn't match data type length", _
                                                                lChannelName), _
                                                  ITracer.RTSeverity.tscMinorError, False)
                Return False
            End If

            ' Channel names are the keys of Channels and must be unique across all module
            ' defaults; a duplicate is rejected instead of replacing the first channel.
            If Me.Channels.ContainsKey(lChannelName) Then
                Me.RTContext.Tracer.ReportMessage(String.Format("Channel '{0}' already registered. Check unambiguousness of channel definitions.", _
                                                                lChannelName), _
                                                  ITracer.RTSeverity.tscMinorError, False)
                Return False
            End If

            ' Any signal type other than Output is treated as input.
            Dim lProfibusSignalType As CRTChannelElement.eSignalType = CRTChannelElement.eSignalType.eSTINPUT
            If aModelChannel.SignalType = CProfibusIOChannel.eSignalType.Output Then
                lProfibusSignalType = CRTChannelElement.eSignalType.eSTOUTPUT
            End If

            ' The fourth argument numbers channels 1, 2, 3 and so on in creation order, taken from
            ' the count before this channel is added.
            Dim lParameter As CProfibusChannelParameter = New CProfibusChannelParameter(Me, _
                                                                                        lChannelName, _
                                                                                        False, _
                                                                                        Me.Channels.Count + 1, _
                                                                                        lDataType, _
                                                                                        lProfibusSignalType, _
                                                                                        0, _
                                                                                        lBitLen, _
                                                                                        aModelChannel.Api, _
                                                                                        aModelChannel.Slot, _
                                                                                        aModelChannel.Index)

            ' The channel is keyed by name; later lookups from ConfigureChannelsFromBMCP and the
            ' lock and update methods use the same name.
            Me.Channels.Add(lChannelName, New CDtmChannel(Me.RTContext, lParameter))

            Return True
        Catch lEx As Exception
            ' Any exception is traced and turned into a False return, so one bad definition does
            ' not stop CreateChannels from creating the rest.
            Me.RTContext.Tracer.ReportException(lEx, System.Reflection.MethodBase.GetCurrentMethod, False)
        End Try
        Return False
    End Function

#End Region
#Region "Overridable methods from base class"

    ''' <summary>
    ''' Create channels
    ''' </summary>
    ''' <remarks>Inherited class shall implement this method to create all channels in the data model.</remarks>
    Protected Overrides Sub CreateChannels()

        ' Create Channels from channel database
        Dim lServer As CDtmServer = Me.GetDataServer(CProcessTransServer.MainServerId)
        ' The BMCP parameter is looked up by the name mapped from the BMCP device-data key; its
        ' address is stored for all later BMCP work in this class.
        Dim lBMCPParam As CDtmParameter = lServer.GetParameter(Me.DeviceDataKeyToParamName(IRTDataModel.RTDeviceDataKey.eBMCP))

        If lBMCPParam IsNot Nothing Then
            m_BMCPParamAddress = lBMCPParam.Address

            ' Find BMCP parameters
            Dim lChannelModule As CChannelModule = CType(lServer, CTransServer).ChannelModule

            If lChannelModule IsNot Nothing Then
                Dim lCreatedChannels As ArrayList = New ArrayList

                ' Channels are created for every module default, not only for the slots the BMCP
                ' currently fills; which of them are active is decided later by
                ' ConfigureChannelsFromBMCP.
                For Each lPBDefaults As CProfibusModuleDefault In CType(lChannelModule.CfgDataDefaults, SortedList).Values
                    For Each lPBChannel As CProfibusIOChannel In CType(lPBDefaults.Children, SortedList).Values
                        If CreateProfibusChannel(lPBChannel) Then
                            lCreatedChannels.Add(lPBChannel.ChannelName)
                        End If
                    Next
                Next

                ' Only names of successfully created channels are listed in the trace.
                Dim lChannelNames() As String = CType(lCreatedChannels.ToArray(GetType(String)), String())
                Me.RTContext.Tracer.ReportMessage(String.Format("Created data model channels: {0}", String.Join(",", lChannelNames)), ITracer.RTSeverity.tscNone, False)
            End If
        Else
            ' With an empty address, the methods that test it do nothing, so no BMCP-based
            ' updates, layouts or locks take place.
            m_BMCPParamAddress = "" ' Initialize in case of reading config file
            Me.RTContext.Tracer.ReportMessage("BMCP parameter not found. Could not create channel objects.", ITracer.RTSeverity.tscMinorError, False)
        End If

    End Sub

    ''' <summary>
    ''' Update the BMCP value from the parameter values on the base of the codes-section.
    ''' </summary>
    ''' <remarks>Implementation of this bindable method must be threadsafe because parameters will be requested.</remarks>
    Protected Overrides Sub UpdateBMCPFromParameters()
        Dim lServer As CDtmServer = Me.GetDataServer(CProcessTransServer.MainServerId)
        Dim lChannelModule As CChannelModule = CType(lServer, CTransServer).ChannelModule
        ' Create BMCP from data base defaults.
        If lChannelModule IsNot Nothing AndAlso m_BMCPParamAddress <> "" Then
            Dim lBMCPParam As IRTParameter = lServer.GetParameter(m_BMCPParamAddress)
            ' The current BMCP string is parsed into a new object that is edited slot by slot and
            ' written back only when at least one slot changed.
            Dim lBMCPSlave As LANTAVIA.DTM.Comm_PB.BMCP.CSlaveBMCP = Me.GetBMCPObjectFromModule(lBMCPParam.Value.ToString())

            Dim lNewBMCP As Boolean = False
            ' Slots are 1-based and follow the order of the module defaults: the first default is
            ' slot 1, the second is slot 2, and so on.
            Dim lModuleSlot As Integer = 0

            For Each lPBDefaults As CProfibusModuleDefault In CType(lChannelModule.CfgDataDefaults, SortedList).Values
                lModuleSlot += 1
                Dim lActualModuleTypeID As String = lBMCPSlave.GetModuleTypeID(lModuleSlot)

                Dim lPBModuleParam As CDtmParameter = lServer.GetParameter(lPBDefaults.AssocParameter)
                If lPBModuleParam IsNot Nothing Then
                    ' The module parameter's display value is the module type description, which
                    ' is mapped back to a type ID through the module codes.
                    Dim lModuleTypeDescr As String = lPBModuleParam.GetClassDisplayValue()
                    Dim lModuleTypeID As String = GetModuleTypeIdFromModuleTypeDescr(lModuleTypeDescr)

                    If lModuleTypeID <> "" Then
                        ' The IDs are compared ignoring case, so an ID differing only in case does
                        ' not count as a change.
                        If String.Compare(lActualModuleTypeID, lModuleTypeID, True) <> 0 Then
                            ' Outside the configured state the whole update stops at the first
                            ' differing slot; edits already made to the local object are discarded
                            ' because nothing is written back.
                            If Me.RTContext.DtmInterface.FdtState <> CRTDtmInterface.RTDtmFdtState.dfsConfigured Then
                                Me.RTContext.Tracer.ReportMessage("BMCP may be changed in configured-state only.", _
                                                           ITracer.RTSeverity.tscMinorError, False)
                                Exit Sub
                            End If

                            ' Check that all active IO channels are not protected
                            For Each lModelChannel As CProfibusIOChannel In CType(lPBDefaults.Children, SortedList).Values
                                Dim lDtmChannel As CDtmChannel = Me.Channels(lModelChannel.ChannelName)
                                ' One active channel of this slot that is protected by a channel
                                ' assignment blocks the change of this slot only; clearing the ID
                                ' makes the check below skip the slot while later slots are still
                                ' processed.
                                If lDtmChannel IsNot Nothing AndAlso lDtmChannel.Active AndAlso _
                                lDtmChannel.ChannelParameter.FDTChannelElement.ProtectedByChannelAssignment Then
                                    Me.RTContext.Tracer.ReportMessage(String.Format("Cannot change module type of slot {0} because associated channel '{1}' is protected.", _
                                                                                    lModuleSlot.ToString(), lModelChannel.Name), _
                                                                      ITracer.RTSeverity.tscMinorError, False)
                                    lModuleTypeID = ""
                                    Exit For
                                End If
                            Next


                            If lModuleTypeID <> "" Then
                                'Slave type in client is different compared with the bmcp code
                                If lBMCPSlave.SetModuleTypeID(lModuleSlot, lModuleTypeID) Then
                                    ' The flag records that the BMCP object now differs from the
                                    ' stored string and must be written back after the loop.
                                    lNewBMCP = True 'ModuleTypeID correctly set
                                Else
                                    Me.RTContext.Tracer.ReportMessage(String.Format("Cannot set module type id '{0}' to the BMCP.", lModuleTypeID), _
                                                                      ITracer.RTSeverity.tscMinorError, False)
                                End If
                            End If
                        End If
                    Else
                        ' An unknown description leaves the slot as it is in the BMCP.
                        Me.RTContext.Tracer.ReportMessage(String.Format("Unknown module type description '{0}'.", lModuleTypeDescr), _
                                                          ITracer.RTSeverity.tscMinorError, False)
                    End If

                ElseIf lActualModuleTypeID.Length = 0 Then ' BMCP module is empty and parameter doesn't exists
                    ' A slot without a module parameter is reported only when the BMCP has nothing
                    ' in it either; a filled slot without a parameter is left as it is.
                    Me.RTContext.Tracer.ReportMessage(String.Format("Module slot No. {0} is not defined in BMCP.", lModuleSlot.ToString), _
                                                      ITracer.RTSeverity.tscMinorError, False)
                End If
            Next

            ' Writing the value back and refreshing the buffer immediately after keeps
            ' OnResolveDepend from treating this write as a user change and calling
            ' UpdateParametersfromBMCP in turn.
            If lNewBMCP Then
                'The hex string of the BMCP
                lBMCPParam.Value = lBMCPSlave.GetBMCP()
                Me.RefreshDynamicDependencyBuffer(lBMCPParam)
                Me.RTContext.Tracer.ReportMessage(String.Format("New BMCP '{0}' created.", lBMCPParam.Value), ITracer.RTSeverity.tscNone, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Update the parameters from the BMCP value on the base of the codes-section.
    ''' </summary>
    ''' <remarks>Implementation of this bindable method must be threadsafe because parameters will be requested.</remarks>
    Protected Overrides Sub UpdateParametersfromBMCP()
        Dim lServer As CDtmServer = Me.GetDataServer(CProcessTransServer.MainServerId)
        Dim lChannelModule As CChannelModule = CType(lServer, CTransServer).ChannelModule

        If lChannelModule IsNot Nothing AndAlso m_BMCPParamAddress <> "" Then
            Dim lBMCPParam As IRTParameter = lServer.GetParameter(m_BMCPParamAddress)

            ' The stored BMCP string is parsed against the channel database so each slot's type ID
            ' can be read.
            Dim lBMCPSlave As LANTAVIA.DTM.Comm_PB.BMCP.CSlaveBMCP = Me.GetBMCPObjectFromModule(lBMCPParam.Value.ToString())
            Dim lModuleSlot As Integer = 0

            ' Walks slots 1, 2, 3 and so on until the BMCP reports an empty type ID; slots after
            ' the first empty one are never read.
            While True
                lModuleSlot += 1
                Dim lBMCPModuleTypeId As String = lBMCPSlave.GetModuleTypeID(lModuleSlot)

                'if the slot is empty, we have found all the modules
                If lBMCPModuleTypeId = "" Then
                    Exit While
                End If

                'Get the defaults
                Dim lPBDefaults As CProfibusModuleDefault = lChannelModule.CfgDataDefaults.Item(lModuleSlot - 1)
                ' Defaults are fetched by zero-based position, so slot 1 maps to the first module
                ' default, matching the slot order used by UpdateBMCPFromParameters.
                If lPBDefaults IsNot Nothing Then
                    'Get the parameter associated
                    Dim lPBModuleParam As CDtmParameter = lServer.GetParameter(lPBDefaults.AssocParameter)
                    ' A slot whose default has no associated parameter is skipped without a
                    ' message.
                    If lPBModuleParam IsNot Nothing Then

                        'Get the module code
                        Dim lPBModuleCode As CProfibusModuleCode = lChannelModule.CfgDataCodes.Item(lBMCPModuleTypeId)
                        ' The code is looked up by the slot's type ID, and its description is
                        ' written into the parameter, the same description that
                        ' UpdateBMCPFromParameters maps back to an ID.
                        If lPBModuleCode IsNot Nothing Then
                            'Set the parameter to a value when added found.
                            lPBModuleParam.ValueFromString(lPBModuleCode.TypeD)
                            ' The refresh keeps the write above from being seen as a user change,
                            ' which would otherwise make OnResolveDepend rebuild the BMCP.
                            Me.RefreshDynamicDependencyBuffer(lPBModuleParam)
                        Else
                            Me.RTContext.Tracer.ReportMessage(String.Format("BMCP configuration error: No Module Type Id {0} not defined in DPVO database.", lBMCPModuleTypeId), _
                                                          ITracer.RTSeverity.tscMinorError, False)
                        End If
                    End If
                Else
                    ' The walk continues after this report, so later slots are still processed.
                    Me.RTContext.Tracer.ReportMessage(String.Format("BMCP configuration error: No defaults for module {0} in DPVO database found.", lModuleSlot.ToString), _
                                                          ITracer.RTSeverity.tscMinorError, False)
                End If
            End While
        End If
    End Sub

    ''' <summary>
    ''' Tries to update the BMCP value with a specific frame and beside validates the current configuration.
    ''' </summary>
    ''' <param name="aRTBmcpPar">BMCP parameter</param>
    ''' <param name="aNewValue">Hex string that holds the new BMCP.</param>
    ''' <returns>True if the BMCP may be updated with the given frame</returns>
    ''' <remarks></remarks>
    Protected Overrides Function UpdateBMCPFromFrame(aRTBmcpPar As MIDETRA.DTM.FDT.Runtime.IRTParameter, _
                                                     aNewValue As String) As Boolean
        ' Stays True when the new value equals the current one; then nothing is written and the
        ' frame is accepted.
        Dim lResult As Boolean = True

        ' Update only if the new and old values are different
        If aNewValue <> aRTBmcpPar.Value.ToString() Then

            ' Checks run in order: an invalid string first, then the FDT state, then the module
            ' layout; the first failure decides the message.
            If Not LANTAVIA.DTM.Comm_PB.BMCP.CSlaveBMCP.IsValidBMCP(aNewValue) Then
                Me.RTContext.Tracer.ReportMessage("Empty or invalid BMCP rejected.", ITracer.RTSeverity.tscError, False)
                lResult = False
            ElseIf Me.RTContext.DtmInterface.FdtState <> CRTDtmInterface.RTDtmFdtState.dfsConfigured Then
                Me.RTContext.Tracer.ReportMessage("BMCP may be changed in configured-state only.", _
                                                  ITracer.RTSeverity.tscMinorError, False)
                lResult = False
            Else

                ' Both the old and the new string are parsed against the same channel database so
                ' their slots can be compared one by one.
                Dim lBMCPSlaveOld As LANTAVIA.DTM.Comm_PB.BMCP.CSlaveBMCP = Me.GetBMCPObjectFromModule(aRTBmcpPar.Value.ToString())
                Dim lBMCPSlaveNew As LANTAVIA.DTM.Comm_PB.BMCP.CSlaveBMCP = Me.GetBMCPObjectFromModule(aNewValue)

                'Change of the module types is forbidden. The type of every module must be the same one.
                If lBMCPSlaveOld.GetModulesCount = lBMCPSlaveNew.GetModulesCount Then
                    ' Accepted only if the slot counts are equal and every slot has the same type
                    ' ID ignoring case; other BMCP content may differ. Example: old slots A, B and
                    ' new A, B with other fields changed is accepted, while new A, C or A, B, C is
                    ' rejected.
                    For lModuleSlotNr As Integer = 1 To lBMCPSlaveOld.GetModulesCount
                        If String.Compare(lBMCPSlaveOld.GetModuleTypeID(lModuleSlotNr), lBMCPSlaveNew.GetModuleTypeID(lModuleSlotNr), True) <> 0 Then
                            lResult = False
                            Exit For
                        End If
                    Next
                Else
                    lResult = False
                End If

                If lResult Then
                    ' The buffer refresh keeps this write from triggering UpdateParametersfromBMCP
                    ' through OnResolveDepend.
                    aRTBmcpPar.Value = aNewValue
                    Me.RefreshDynamicDependencyBuffer(aRTBmcpPar)
                    Me.RTContext.Tracer.ReportMessage(String.Format("BMCP updated from frame. New value='{0}'", aNewValue), ITracer.RTSeverity.tscNone, False)
                Else
                    Me.RTContext.Tracer.ReportMessage("Changing BMCP modules via SetParameters is not legal.", ITracer.RTSeverity.tscError, False)
                End If
            End If
        End If

        Return lResult
    End Function

    ''' <summary>
    ''' Important! Method must be called after initialization if a parameter comparison is used to determine the parameters equality.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ConfigureChannelsFromBMCP()
        ' Deactivate all channels
        For Each lPBChannel As CDtmChannel In Me.Channels.Values
            ' Every channel starts inactive, so channels of slots no longer in the BMCP, or of
            ' types no longer selected, end up inactive even when the BMCP cannot be read below.
            lPBChannel.Active = False
        Next

        Dim lServer As CDtmServer = Me.GetDataServer(CProcessTransServer.MainServerId)
        Dim lChannelModule As CChannelModule = CType(lServer, CTransServer).ChannelModule

        ' Initialize process image size
        If lChannelModule IsNot Nothing AndAlso m_BMCPParamAddress <> "" Then
            Dim lBMCPParam As IRTParameter = lServer.GetParameter(m_BMCPParamAddress)
            Dim lBMCPSlave As LANTAVIA.DTM.Comm_PB.BMCP.CSlaveBMCP = Me.GetBMCPObjectFromModule(lBMCPParam.Value.ToString())

            ' Running bit offsets for the input and output images; each activated channel takes
            ' the current offset and advances it by its bit length.
            Dim lProcessImageOutputSize As Integer = 0
            Dim lProcessImageInputSize As Integer = 0

            Dim lModuleSlot As Integer = 0

            ' Same slot walk as UpdateParametersfromBMCP: stop at the first empty slot, and slot n
            ' uses module default n-1.
            While True
                lModuleSlot += 1
                Dim lModuleTypeId As String = lBMCPSlave.GetModuleTypeID(lModuleSlot)

                If lModuleTypeId = "" Then Exit While

                'Get the defaults
                Dim lPBDefaults As CProfibusModuleDefault = lChannelModule.CfgDataDefaults.Item(lModuleSlot - 1)
                If lPBDefaults IsNot Nothing Then
                    For Each lModelChannel As CProfibusIOChannel In CType(lPBDefaults.Children, SortedList).Values
                        'If the actual type is contained in the channel than activate it
                        If lModelChannel.IsActiveFor(lModuleTypeId) Then

                            Dim lDTMChannel As CDtmChannel = Me.Channels(lModelChannel.ChannelName)
                            If lDTMChannel IsNot Nothing Then
                                lDTMChannel.Active = True
                                Me.RTContext.Tracer.ReportMessage(String.Format("Activate channel {0}.", lModelChannel.ToString), ITracer.RTSeverity.tscNone, False)

                                'Set the process image positions
                                With CType(lDTMChannel.ChannelParameter, CProfibusChannelParameter).FDTChannelElement
                                    ' Positions follow slot order, then the sorted order of each
                                    ' default's channel definitions. Example: input channels of 8,
                                    ' 16 and 1 bits activated in that order get positions 0, 8 and
                                    ' 24, ending at 25 bits; outputs are counted separately from
                                    ' 0.
                                    If .SignalType = CRTChannelElement.eSignalType.eSTINPUT Then
                                        .DpAddress.BitPosition = lProcessImageInputSize
                                        lProcessImageInputSize += .DpAddress.BitLength

                                    Else
                                        .DpAddress.BitPosition = lProcessImageOutputSize
                                        lProcessImageOutputSize += .DpAddress.BitLength
                                    End If
                                End With

                            End If

                        End If
                    Next
                Else
                    Me.RTContext.Tracer.ReportMessage(String.Format("BMCP configuration error: No defaults for module {0} in DPVO database found.", lModuleSlot.ToString), _
                                                 ITracer.RTSeverity.tscMinorError, False)
                End If
            End While

        End If
    End Sub

    ''' <summary>
    ''' Checks whether the BMCP parameter or one of the module parameters is modified.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function IsCommunicationParameterModified() As Boolean
        Dim lServer As CDtmServer = Me.GetDataServer(CProcessTransServer.MainServerId)
        Dim lChannelModule As CChannelModule = CType(lServer, CTransServer).ChannelModule

        If lChannelModule IsNot Nothing AndAlso m_BMCPParamAddress <> "" Then

            ' The BMCP is checked first; then the first modified module parameter ends the search
            ' with True.
            Dim lBMCPParam As CParameter = lServer.GetParameter(m_BMCPParamAddress)
            If lBMCPParam.IsModified Then
                Return True
            Else
                For Each lPBDefaults As CProfibusModuleDefault In CType(lChannelModule.CfgDataDefaults, SortedList).Values
                    Dim lPBModuleParam As CDtmParameter = lServer.GetParameter(lPBDefaults.AssocParameter)

                    ' Module defaults without a parameter are skipped and cannot make the result
                    ' True.
                    If lPBModuleParam IsNot Nothing Then
                        If lPBModuleParam.IsModified Then
                            Return True
                        End If
                    End If
                Next
            End If
        End If

        ' Also False when there is no channel database or no BMCP address.
        Return False
    End Function

    ''' <summary>
    ''' Locks the module parameters and the BMCP parameter outside the configured state or if an active channel is protected.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateCommuncicationParameterLocks()
        Dim lServer As CDtmServer = Me.GetDataServer(CProcessTransServer.MainServerId)
        Dim lChannelModule As CChannelModule = CType(lServer, CTransServer).ChannelModule

        If lChannelModule IsNot Nothing AndAlso m_BMCPParamAddress <> "" Then
            ' Outside the configured state every module parameter and the BMCP parameter are
            ' locked.
            Dim lParamLock As Boolean = Me.RTContext.DtmInterface.FdtState <> CRTDtmInterface.RTDtmFdtState.dfsConfigured
            Dim lAssignmentLock As Boolean = False

            For Each lPBDefaults As CProfibusModuleDefault In CType(lChannelModule.CfgDataDefaults, SortedList).Values
                Dim lPBModuleParam As CDtmParameter = lServer.GetParameter(lPBDefaults.AssocParameter)

                If lPBModuleParam IsNot Nothing Then
                    Dim lLocked As Boolean = lParamLock

                    ' In the configured state a module parameter is locked only when one of the
                    ' active channels of its own slot is protected by a channel assignment.
                    If Not lLocked Then
                        ' Check that all active IO channels are not protected
                        For Each lModelChannel As CProfibusIOChannel In CType(lPBDefaults.Children, SortedList).Values
                            Dim lDtmChannel As CDtmChannel = Me.Channels(lModelChannel.ChannelName)
                            If lDtmChannel IsNot Nothing AndAlso lDtmChannel.Active AndAlso _
                            lDtmChannel.ChannelParameter.FDTChannelElement.ProtectedByChannelAssignment Then
                                lLocked = True
                                ' A single protected slot is enough to lock the BMCP parameter as
                                ' well, even though other module parameters stay unlocked.
                                lAssignmentLock = True
                                Exit For
                            End If
                        Next
                    End If

                    ' Lock the parameter 
                    lPBModuleParam.SetLocked(lLocked)
                End If
            Next

            ' Computed after the loop so the assignment lock from any slot is included.
            lServer.GetParameter(m_BMCPParamAddress).SetLocked(lParamLock Or lAssignmentLock)
        End If
    End Sub

    ''' <summary>
    ''' Initializes the data model for a new node.
    ''' </summary>
    ''' <param name="aDtmInit"></param>
    ''' <remarks></remarks>
    Public Overrides Sub InitNew(aDtmInit As MIDETRA.DTM.FDT.Runtime.CRTDtmInit)
        ' First call base class to initialze parameter and create channels
        MyBase.InitNew(aDtmInit)

        ' Initialize last bmcp default after parameters are created
        If m_BMCPParamAddress <> "" Then
            ' A valid default value of the BMCP parameter is kept as it is; otherwise a BMCP is
            ' built from the channel database defaults.
            Dim lServer As CDtmServer = Me.GetDataServer(CProcessTransServer.MainServerId)
            Dim lBMCPParam As IRTParameter = lServer.GetParameter(m_BMCPParamAddress)

            ' Generate default BMCP-string based on the default values in the board database
            Dim lBMCPString As String = lBMCPParam.Value.ToString()

            ' An empty default is expected and not logged; only a non-empty invalid default
            ' produces an error message.
            If Not LANTAVIA.DTM.Comm_PB.BMCP.CSlaveBMCP.IsValidBMCP(lBMCPString) Then
                ' No BMCP available, means the channel database is empty or not valid.
                ' It does not make sense to configure the parameters with a empty string. 
                ' But it is no error in database read process.
                If lBMCPString <> "" Then
                    Me.RTContext.Tracer.ReportMessage(String.Format("BMCP parameter default value '{0}' is not valid. Module defaults from channel database are used.", lBMCPString), _
                                                      ITracer.RTSeverity.tscError, False)
                End If

                'Initialize the defaults like in Step7
                Dim lBMCPSlave As LANTAVIA.DTM.Comm_PB.BMCP.CSlaveBMCP = Me.GetBMCPObjectFromModule("")

                ' Passing an empty string makes GetBMCPObjectFromModule fill the object from the
                ' BMCP and module defaults instead of parsing a string.
                lBMCPString = lBMCPSlave.GetBMCP
                lBMCPParam.Value = lBMCPString
            End If

            ' The trace shows either the kept default or the generated string.
            Me.RTContext.Tracer.ReportMessage(String.Format("Default BMCP '{0}' used.", lBMCPString), ITracer.RTSeverity.tscNone, False)
        End If

        'Initialize the paramters from the BMCP. Must be done after all parameters are created.
        Me.UpdateParametersfromBMCP()

        ' Calculate the process image positions. Must be done after the BMCP create.
        Me.ConfigureChannelsFromBMCP()

        ' Buffering last captures the values produced above, so these initial writes are not seen
        ' as changes on the next resolve.
        Me.InitDependencyBuffer()
    End Sub

    ''' <summary>
    ''' Read a datamodel from a propertybag
    ''' </summary>
    ''' <param name="aPropBag"></param>
    ''' <remarks></remarks>
    Public Overrides Sub ReadFromPropBag(aPropBag As CRTPropertyBag)
        ' Only the dependency buffer is set up in this override; no BMCP derivation or channel
        ' layout runs here.
        MyBase.ReadFromPropBag(aPropBag)

        ' Initialize the dependency buffer after parameters are read
        Me.InitDependencyBuffer()
    End Sub

    ''' <summary>
    ''' Write the datamodel to a propertybag
    ''' </summary>
    ''' <param name="aPropBag"></param>
    ''' <remarks></remarks>
    Public Overrides Sub WriteToPropBag(aPropBag As CRTPropertyBag)
        ' Calculate the process image positions before the parameter values are stored to the property bag.
        Me.ConfigureChannelsFromBMCP()

        MyBase.WriteToPropBag(aPropBag)
    End Sub

    ''' <summary>
    ''' Returns an array of internal channel module types. Each entry contains the data type of the module.
    ''' </summary>
    ''' <returns>Collection of module types</returns>
    ''' <remarks>Returns one entry for each configured slot of the BMCP.</remarks>
    Public Overrides Function GetInternalChannelModules(Optional ByVal deviceInformation As String = "") As CRTModuleElement()
        Dim lServer As CDtmServer = Me.GetDataServer(CProcessTransServer.MainServerId)
        Dim lCfgDatadefaults As CEntryList = DirectCast(lServer, CTransServer).ChannelModule.CfgDataDefaults
        Dim lModulesList As New ArrayList

        Dim gsdParser As GSDParser = Nothing

        ' Initialize the GSD parser for GSD2FDTV2
        If Not String.IsNullOrEmpty(deviceInformation) Then
            ' A parser is built only when device information is given; otherwise each module's
            ' TypeId stays empty.
            gsdParser = New GSDParser(deviceInformation)
        End If

        Dim lBMCPParam As IRTParameter = lServer.GetParameter(m_BMCPParamAddress)
        ' The stored BMCP string is parsed again so the slots reported match the current parameter
        ' value.
        Dim lBMCPSlave As LANTAVIA.DTM.Comm_PB.BMCP.CSlaveBMCP = Me.GetBMCPObjectFromModule(lBMCPParam.Value.ToString())

        'Transfer the configured slots to the FDT modules
        For lIndex As Integer = 0 To lBMCPSlave.GetModulesCount - 1 Step 1
            ' The loop index is zero-based for the module defaults while BMCP slots are 1-based;
            ' slot i+1 pairs with default i.
            Dim lBMCPSlot As Integer = lIndex + 1
            Dim lBMCPModuleTypeId As String = lBMCPSlave.GetModuleTypeID(lBMCPSlot)

            'if the slot is empty, we have found all the modules
            If lBMCPModuleTypeId = "" Then
                ' Empty slots are skipped rather than ending the loop, unlike the slot walks
                ' elsewhere that stop at the first empty slot.
                Continue For

            Else
                'Transfer the module-characteristic to FDTModule
                Dim lBMCPModuleTypeDescr As String = lBMCPSlave.GetModuleDescription(lBMCPSlot)
                Dim lBMCPModuleCfgData As String = lBMCPSlave.GetModuleHexCode(lBMCPSlot)

                'Get from the channel database the real slot-number and module-type id
                If Not (lCfgDatadefaults IsNot Nothing AndAlso CType(lCfgDatadefaults, SortedList).Count > 0) Then
                    ' Without module defaults no element can be built, so every slot is skipped
                    ' and an empty array results.
                    Continue For
                Else
                    ' TryCast yields Nothing for an entry of another type, and that slot is then
                    ' left out.
                    Dim lProfibusModuleDefault As CProfibusModuleDefault = TryCast(lCfgDatadefaults(lIndex), CProfibusModuleDefault)
                    If lProfibusModuleDefault IsNot Nothing Then
                        'create the FDT module element
                        Dim lModuleElement As New CRTModuleElement(Me) With {
                                .Id = lProfibusModuleDefault.ID,
                                .Slot = lProfibusModuleDefault.ModuleSlot.ToString(),
                                .Name = lBMCPModuleTypeId,
                                .Descriptor = lBMCPModuleTypeDescr,
                                .ConfigurationData = lBMCPModuleCfgData,
                                .TypeId = String.Empty
                            }
                        ' The parser maps the slot's configuration hex code to a type ID; without
                        ' a parser the TypeId stays empty.
                        If gsdParser IsNot Nothing Then
                            lModuleElement.TypeId = gsdParser.GetModuleTypeId(lBMCPModuleCfgData)
                        End If

                        ' Process assignemt of channels to module slots
                        If lProfibusModuleDefault.Children IsNot Nothing AndAlso lProfibusModuleDefault.Children.Count > 0 Then
                            Dim lRefElements As New ArrayList
                            For Each lModelChannel As CProfibusIOChannel In CType(lProfibusModuleDefault.Children, SortedList).Values
                                ' Only definitions active for this slot's type ID are referenced,
                                ' the same test ConfigureChannelsFromBMCP uses for activation.
                                If lModelChannel.IsActiveFor(lBMCPModuleTypeId) Then
                                    Dim lRefElement As New CRTChannelRefElement With {.IdRef = lModelChannel.ChannelName}
                                    lRefElements.Add(lRefElement)
                                End If
                            Next
                            ' When the default has no channel definitions, no reference array is
                            ' assigned to the element.
                            lModuleElement.CrtChannelRefElements = CType(lRefElements.ToArray(GetType(CRTChannelRefElement)), CRTChannelRefElement())
                        End If

                        lModulesList.Add(lModuleElement)
                    End If
                End If
            End If
        Next

        ' One element per filled slot that has a matching default, so the array may be shorter
        ' than the BMCP's module count.
        Return CType(lModulesList.ToArray(GetType(CRTModuleElement)), CRTModuleElement())
    End Function

#End Region
#Region "Constructors"

    ''' <summary>
    ''' Uses a new Profibus protocol factory when none is given.
    ''' </summary>
    Public Sub New(aRtContext As CRTContext)
        MyBase.New(aRtContext, New CProfibusProtocolFactory)
    End Sub

    Public Sub New(ByVal aRtContext As CRTContext, aProtocolFactory As CProfibusProtocolFactory)
        MyBase.New(aRtContext, aProtocolFactory)
    End Sub

    ''' <summary>
    ''' Builds from an existing data model through the base class; m_BMCPParamAddress starts empty
    ''' and m_ParamValues starts with a new empty table until CreateChannels and the buffer
    ''' initialization fill them.
    ''' </summary>
    Public Sub New(aDataModel As CDtmDataModel)
        MyBase.New(aDataModel)
    End Sub

#End Region

End Class
End Namespace
