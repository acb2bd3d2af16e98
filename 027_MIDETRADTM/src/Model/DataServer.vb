Option Strict On
Option Explicit On

Imports System.Data
Imports MIDETRA.DTM.DeviceDTM.Business
Imports MIDETRA.DTM.Model.ChannelModel

Namespace Model.DataServer

    ''' <summary>
    ''' A database or module built from a table of the DTM's data model: its rows.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CTrovisModelBase

        Public Delegate Function DatabaseCreatorDelegate(ByVal aTable As DataTable) As CTrovisModelBase
        Public Delegate Function ModuleCreatorDelegate(ByVal aDatabase As CTrovisModelBase) As CTrovisModelBase
        Public Delegate Function ChannelDatabaseCreatorDelegate(ByVal aTable As DataTable) As CTrovisModelBase
        Public Delegate Function ChannelModuleCreatorDelegate(ByVal aDatabase As CTrovisModelBase) As CChannelModule

        ''' <summary>
        ''' The creators of the communication and channel models of one bus category.
        ''' The channel creators may be Nothing for a device without process channels.
        ''' </summary>
        Public Class TCreators
            Public BusCategory As String
            Public DatabaseCreator As DatabaseCreatorDelegate
            Public ModuleCreator As ModuleCreatorDelegate
            Public ChannelDatabaseCreator As ChannelDatabaseCreatorDelegate
            Public ChannelModuleCreator As ChannelModuleCreatorDelegate

            Public Sub New(ByVal aBusCategory As String, ByVal aDatabaseCreator As DatabaseCreatorDelegate, ByVal aModuleCreator As ModuleCreatorDelegate, _
                           ByVal aChannelDatabaseCreator As ChannelDatabaseCreatorDelegate, ByVal aChannelModuleCreator As ChannelModuleCreatorDelegate)
                BusCategory = aBusCategory
                DatabaseCreator = aDatabaseCreator
                ModuleCreator = aModuleCreator
                ChannelDatabaseCreator = aChannelDatabaseCreator
                ChannelModuleCreator = aChannelModuleCreator
            End Sub
        End Class

        Private m_Table As DataTable

        Public Sub New(ByVal aTable As DataTable)
            m_Table = aTable
        End Sub

        Public ReadOnly Property Table() As DataTable
            Get
                Return m_Table
            End Get
        End Property

        ''' <summary>
        ''' A database of the table's rows, for buses without a database class of their own.
        ''' </summary>
        Public Shared Function Create(ByVal aTable As DataTable) As CTrovisModelBase
            Return New CTrovisModelBase(aTable)
        End Function

        ''' <summary>
        ''' The text of a cell; "" for a missing column or an empty cell.
        ''' </summary>
        Public Shared Function GetItem(ByVal aRow As DataRow, ByVal aColumn As String) As String
            Return MIDETRA.DTM.FDT.Runtime.CRTDtmInit.GetItem(aRow, aColumn)
        End Function

    End Class

    ''' <summary>
    ''' A server of parameters, addressed by name.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CDtmServer

        ''' <summary>
        ''' When the frame is asked to save the data set on its own.
        ''' </summary>
        Public Enum AutoSaveRequestLevels
            None
            AfterDownload
            AfterEveryChange
        End Enum

        Private m_strId As String
        Private m_Parameters As New List(Of CDtmParameter)
        Private m_ParameterIndex As New Dictionary(Of String, CDtmParameter)

        Public Sub New(ByVal aId As String)
            m_strId = aId
        End Sub

        Public ReadOnly Property ID() As String
            Get
                Return m_strId
            End Get
        End Property

        ''' <summary>
        ''' The parameters in the order of the data model.
        ''' </summary>
        Public ReadOnly Property Parameters() As IList(Of CDtmParameter)
            Get
                Return m_Parameters
            End Get
        End Property

        Public Sub AddParameter(ByVal aParameter As CDtmParameter)
            m_Parameters.Add(aParameter)
            m_ParameterIndex(aParameter.Address) = aParameter
        End Sub

        ''' <summary>
        ''' The parameter at the address, or Nothing.
        ''' </summary>
        Public Function GetParameter(ByVal aAddress As String) As CDtmParameter
            Dim parameter As CDtmParameter = Nothing
            If aAddress IsNot Nothing Then m_ParameterIndex.TryGetValue(aAddress, parameter)
            Return parameter
        End Function

    End Class

    ''' <summary>
    ''' A parameter server with the device's communication and channel models.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CTransServer
        Inherits CDtmServer

        Public ChannelModule As CChannelModule
        Public CommunicationModule As CommunicationModel.CTrovisCommunicationModule

        Public Sub New(ByVal aId As String)
            MyBase.New(aId)
        End Sub

    End Class

    ''' <summary>
    ''' The ids of the data servers of a process.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CProcessTransServer
        Public Const MainServerId As String = "MAIN"
    End Class

End Namespace
