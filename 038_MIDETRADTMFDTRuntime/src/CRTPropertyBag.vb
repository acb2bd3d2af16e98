Option Strict On
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Xml

''' <summary>
''' Named text values of the instance data, stored in the frame's stream as a length-prefixed
''' UTF-8 document &lt;PropertyBag&gt;&lt;Property name="..."&gt;value&lt;/Property&gt;...&lt;/PropertyBag&gt;.
''' </summary>
<ComVisible(False)> _
Public Class CRTPropertyBag

    Private m_Properties As New SortedDictionary(Of String, String)

    Public ReadOnly Property Names() As ICollection(Of String)
        Get
            Return m_Properties.Keys
        End Get
    End Property

    Public Function Read(ByVal aName As String, ByVal aDefault As String) As String
        Dim value As String = Nothing
        If m_Properties.TryGetValue(aName, value) Then
            Return value
        End If
        Return aDefault
    End Function

    Public Sub Write(ByVal aName As String, ByVal aValue As String)
        m_Properties(aName) = aValue
    End Sub

    Public Sub Clear()
        m_Properties.Clear()
    End Sub

    ''' <summary>
    ''' The size of the stored form in bytes.
    ''' </summary>
    Public Function GetSize() As Long
        Return ToBytes().Length + 4
    End Function

#Disable Warning BC40000
    ''' <summary>
    ''' Reads the bag from the stream; without abMerge the current values are dropped first.
    ''' </summary>
    Public Sub LoadFromCOMStream(ByVal aStream As UCOMIStream, ByVal abMerge As Boolean)
        Dim lengthBytes(3) As Byte
        aStream.Read(lengthBytes, 4, IntPtr.Zero)
        Dim data(BitConverter.ToInt32(lengthBytes, 0) - 1) As Byte
        aStream.Read(data, data.Length, IntPtr.Zero)
        If Not abMerge Then m_Properties.Clear()
        Dim doc As New XmlDocument()
        doc.LoadXml(Encoding.UTF8.GetString(data))
        For Each node As XmlElement In doc.DocumentElement.SelectNodes("Property")
            m_Properties(node.GetAttribute("name")) = node.InnerText
        Next
    End Sub

    ''' <summary>
    ''' Writes the bag to the stream; the dirty state is kept by the caller.
    ''' </summary>
    Public Sub SaveToCOMStream(ByVal aStream As UCOMIStream, ByVal abClearDirty As Boolean)
        Dim data As Byte() = ToBytes()
        aStream.Write(BitConverter.GetBytes(data.Length), 4, IntPtr.Zero)
        aStream.Write(data, data.Length, IntPtr.Zero)
    End Sub
#Enable Warning BC40000

    Private Function ToBytes() As Byte()
        Dim sb As New StringBuilder()
        Using w As XmlWriter = XmlWriter.Create(sb, New XmlWriterSettings With {.OmitXmlDeclaration = True})
            w.WriteStartElement("PropertyBag")
            For Each entry As KeyValuePair(Of String, String) In m_Properties
                w.WriteStartElement("Property")
                w.WriteAttributeString("name", entry.Key)
                w.WriteString(entry.Value)
                w.WriteEndElement()
            Next
            w.WriteEndElement()
        End Using
        Return Encoding.UTF8.GetBytes(sb.ToString())
    End Function

End Class

''' <summary>
''' An object whose data is stored in the instance data.
''' </summary>
Public Interface IRTPersist

    Enum RTDataPersistState
        dpsPersistent
        dpsTransient
    End Enum

    Sub ReadFromPropBag(ByVal aPropBag As CRTPropertyBag)
    Sub WriteToPropBag(ByVal aPropBag As CRTPropertyBag)

End Interface

''' <summary>
''' The state of the instance data set: saved or not, valid or not, locked by the frame.
''' </summary>
<ComVisible(False)> _
Public Class CRTDtmDataState
    Implements IRTPersist

    Public Enum RTDtmDataSetState
        dssAllDataLoaded
        dssValidModified
        dssInvalidModified
        dssZombie
    End Enum

    Private m_RTContext As CRTContext
    Private m_DataPersistState As IRTPersist.RTDataPersistState = IRTPersist.RTDataPersistState.dpsPersistent
    Private m_DataSetState As RTDtmDataSetState = RTDtmDataSetState.dssAllDataLoaded
    Private m_nLocks As Integer = 0

    Public Sub New(ByVal aRTContext As CRTContext)
        m_RTContext = aRTContext
    End Sub

    Public Property DataPersistState() As IRTPersist.RTDataPersistState
        Get
            Return m_DataPersistState
        End Get
        Set(ByVal value As IRTPersist.RTDataPersistState)
            m_DataPersistState = value
        End Set
    End Property

    Public Property DataSetState() As RTDtmDataSetState
        Get
            Return m_DataSetState
        End Get
        Set(ByVal value As RTDtmDataSetState)
            m_DataSetState = value
        End Set
    End Property

    ''' <summary>
    ''' Called by the data model when a value changes: the data set becomes modified and unsaved.
    ''' </summary>
    Public Sub DataModified(ByVal abValid As Boolean)
        If m_DataSetState = RTDtmDataSetState.dssZombie Then Return
        m_DataSetState = If(abValid, RTDtmDataSetState.dssValidModified, RTDtmDataSetState.dssInvalidModified)
        m_DataPersistState = IRTPersist.RTDataPersistState.dpsTransient
    End Sub

    ''' <summary>
    ''' Locks the data set at the frame; nested locks only count. False when the frame refuses.
    ''' </summary>
    Public Function LockData() As Boolean
        SyncLock Me
            If m_nLocks = 0 AndAlso Not m_RTContext.FDTContainer.LockDataSet(m_RTContext.SystemTag) Then
                Return False
            End If
            m_nLocks += 1
            Return True
        End SyncLock
    End Function

    Public Sub UnlockData()
        SyncLock Me
            If m_nLocks = 0 Then Return
            m_nLocks -= 1
            If m_nLocks = 0 Then m_RTContext.FDTContainer.UnlockDataSet(m_RTContext.SystemTag)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Starts a new data set for the device type.
    ''' </summary>
    Public Sub InitNew(ByVal aDtmInit As CRTDtmInit)
        m_RTContext.DtmDeviceInfo = aDtmInit
        m_RTContext.DataModel.InitNew(aDtmInit)
        m_DataSetState = RTDtmDataSetState.dssAllDataLoaded
    End Sub

    Public Sub ReadFromPropBag(ByVal aPropBag As CRTPropertyBag) Implements IRTPersist.ReadFromPropBag
        Dim dtmInit As New CRTDtmInit()
        dtmInit.ReadFromPropBag(aPropBag)
        Dim deviceType As CRTDtmInit = dtmInit.GetMatchingDeviceInformation(m_RTContext)
        m_RTContext.DtmDeviceInfo = If(deviceType, dtmInit)
        m_RTContext.DataModel.ReadFromPropBag(aPropBag)
        m_DataSetState = RTDtmDataSetState.dssAllDataLoaded
    End Sub

    Public Sub WriteToPropBag(ByVal aPropBag As CRTPropertyBag) Implements IRTPersist.WriteToPropBag
        m_RTContext.DtmDeviceInfo.WriteToPropBag(aPropBag)
        m_RTContext.DataModel.WriteToPropBag(aPropBag)
    End Sub

#Region "Frame events"

    Public Sub OnChildParameterChanged(ByVal aSystemTag As String)
        ' A device DTM has no child DTMs whose data it keeps.
    End Sub

    Public Sub OnLockDataSet(ByVal aSystemTag As String, ByVal aUserName As String)
        m_RTContext.DtmInterface.DtmEvent(CRTDtmInterface.RTDtmEventType.FdtLock, aUserName)
    End Sub

    Public Function OnUnlockDataSet(ByVal aSystemTag As String, ByVal aUserName As String) As Boolean
        m_RTContext.DtmInterface.DtmEvent(CRTDtmInterface.RTDtmEventType.FdtUnlock, aUserName)
        Return True
    End Function

    ''' <summary>
    ''' Another user of the same data set changed it: the user interface shows the new values.
    ''' </summary>
    Public Sub OnParameterChanged(ByVal aSystemTag As String, ByVal aParameter As String)
        If aSystemTag = m_RTContext.SystemTag Then
            m_RTContext.DtmInterface.DtmEvent(CRTDtmInterface.RTDtmEventType.GuiUpdateAll)
        End If
    End Sub

#End Region

End Class

''' <summary>
''' The document that tells the frame about saved instance data.
''' </summary>
<ComVisible(False)> _
Public Class CRTDtmParamPersist

    ''' <summary>
    ''' &lt;FDT&gt;&lt;PrivatePersistence name="..."&gt;&lt;Property name="..."&gt;value&lt;/Property&gt;...&lt;/PrivatePersistence&gt;&lt;/FDT&gt;
    ''' </summary>
    Public Shared Function CreatePrivatePersistenceXML(ByVal aRTContext As CRTContext, ByVal aName As String, ByVal aPropBag As CRTPropertyBag) As String
        Return CRTXmlWriter.Write(Sub(w As XmlWriter)
                                      w.WriteStartElement("PrivatePersistence")
                                      w.WriteAttributeString("name", aName)
                                      For Each propertyName As String In aPropBag.Names
                                          w.WriteStartElement("Property")
                                          w.WriteAttributeString("name", propertyName)
                                          w.WriteString(aPropBag.Read(propertyName, ""))
                                          w.WriteEndElement()
                                      Next
                                      w.WriteEndElement()
                                  End Sub)
    End Function

End Class

''' <summary>
''' Sequences of reversible changes, written to the trace as the audit trail.
''' </summary>
<ComVisible(False)> _
Public Class CRTAuditTrail

    Public Enum RTAuditTrailEventType
        attpVariableEvent
        attpFunctionEvent
    End Enum

    Public Enum RTAuditTrailEventTarget
        attgInstanceDataSet
        attgDevice
    End Enum

    Private m_RTContext As CRTContext

    Public Sub New(ByVal aRTContext As CRTContext)
        m_RTContext = aRTContext
    End Sub

    Public Function StartSequence(ByVal aName As String, ByVal aEventType As RTAuditTrailEventType, ByVal aTarget As RTAuditTrailEventTarget) As String
        Dim sequenceId As String = CRTContext.CreateInvokeId()
        m_RTContext.Tracer.ReportMessage(String.Format("Audit trail {0} started: {1} ({2}, {3})", sequenceId, aName, aEventType, aTarget))
        Return sequenceId
    End Function

    Public Sub EndSequence(ByVal aSequenceId As String)
        m_RTContext.Tracer.ReportMessage(String.Format("Audit trail {0} ended", aSequenceId))
    End Sub

End Class
