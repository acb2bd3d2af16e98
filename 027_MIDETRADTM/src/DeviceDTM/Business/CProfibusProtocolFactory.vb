' Supplies the PROFIBUS-specific objects the DTM runtime asks a protocol factory for: data models,
' the DPV1 communication protocol, command objects and the database creator delegates. The active
' bus category is set to one GUID string at construction. The setter accepts only a string
' matching that same GUID, so every creator bundle produced here carries that category.
Option Strict On
Option Explicit On

Imports MIDETRA.DTM.Model.CommunicationModel
Imports MIDETRA.DTM.Model.CommunicationModel.Profibus
Imports MIDETRA.DTM.Model.ChannelModel.Profibus
Imports MIDETRA.DTM.Model.DataServer
Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.FDT.Runtime.Comm
Imports MIDETRA.DTM.FDT.Comm_PB
Namespace DeviceDTM.Business
    ' TABLE = Factory for communication specific classes
    ' TYPE = C
    ' NAME = CProfibusProtocolFactory
    ' LANG = VB.NET 2.x

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CProfibusProtocolFactory
        Inherits CDtmProtocolFactory

        ''' <summary>
        ''' Starts with the only category the setter accepts, so GetDatabaseCreators works even if
        ''' the property is never assigned.
        ''' </summary>
        Public Sub New()
            m_ActiveBusCategory = "036D1499-387B-11D4-86E1-00E0987270B9"        'Profibus-DP
        End Sub

#Region "    Public   Properties"

        Public Overrides Property ActiveBusCategory() As String
            Get
                Return m_ActiveBusCategory
            End Get
            Set(ByVal Value As String)
                ' Matching is left to CRTContext.GuidStringsMatch rather than plain string
                ' equality; on a match the caller's string is stored as given, not the literal.
                If CRTContext.GuidStringsMatch(Value, "036D1499-387B-11D4-86E1-00E0987270B9") Then
                    m_ActiveBusCategory = Value
                Else
                    ' Any other category throws instead of being ignored, so the factory cannot be
                    ' switched to another bus.
                    Throw New InvalidOperationException(String.Format( _
                        "Unsupported bus category '{0}' rejected.", Value))
                End If
            End Set
        End Property
#End Region

#Region "    Public   Methods"

        ''' <summary>
        ''' Returns a new instance of to correct internal TROVIS-VIEW database of our communication media.
        ''' </summary>
        Public Overrides Function GetDatabaseCreators() As MIDETRA.DTM.Model.DataServer.CTrovisModelBase.TCreators

            ' Bundles the current category with four Create methods as delegates, so the database
            ' and module objects are built later by whoever holds the bundle.
            Return New CTrovisModelBase.TCreators(m_ActiveBusCategory, _
                New CTrovisModelBase.DatabaseCreatorDelegate(AddressOf CProfibusCommunicationBase.Create), _
                New CTrovisModelBase.ModuleCreatorDelegate(AddressOf CTrovisCommunicationModule.Create), _
                New CTrovisModelBase.ChannelDatabaseCreatorDelegate(AddressOf CProfibusChannelBase.Create), _
                New CTrovisModelBase.ChannelModuleCreatorDelegate(AddressOf CProfibusChannelModule.Create))
        End Function

        Public Overrides Function CreateDataModelObject(ByVal aRTContext As MIDETRA.DTM.FDT.Runtime.CRTContext) As CDtmDataModel
            Dim dataModelObject As CDtmDataModel

            ' Without an existing model a new one is built from the context and this factory;
            ' otherwise the existing model is handed to the constructor and the factory is
            ' attached afterwards, since that constructor receives none.
            If aRTContext.DataModel Is Nothing Then
                dataModelObject = New CProfibusDtmDataModel(aRTContext, Me)
            Else
                dataModelObject = New CProfibusDtmDataModel(CType(aRTContext.DataModel, CDtmDataModel))
                dataModelObject.ProtocolFactory = Me
            End If
            Return dataModelObject
        End Function

        Public Overrides Function CreateCommProtocolObject(ByVal aProtocolRevision As String) As MIDETRA.DTM.FDT.Runtime.Comm.CRTCommProtocol
            Dim commProtObject As CCommDpv1Protocol

            ' aProtocolRevision is not used; each call returns a new DPV1 protocol object with
            ' BusyRetryCount set to 0.
            commProtObject = New CCommDpv1Protocol()
            commProtObject.BusyRetryCount = 0
            Return commProtObject
        End Function

        Public Overrides Function CreateCommandObject(ByVal aCommand As CCommand, ByVal bDownload As Boolean, ByVal aRTContext As CRTContext, ByVal aSuspendedCommandList As CCommandList) As CDtmCommand
            Dim dtmCommandObject As CProfibusDtmCommand

            ' All four arguments pass through unchanged to the PROFIBUS command object.
            dtmCommandObject = New CProfibusDtmCommand(aCommand, bDownload, aRTContext, aSuspendedCommandList)
            Return dtmCommandObject
        End Function

#End Region

#Region "    Others   Methods"

#End Region
    End Class

End Namespace
