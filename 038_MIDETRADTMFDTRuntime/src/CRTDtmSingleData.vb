Option Strict On
Option Explicit On

Imports System.Xml

''' <summary>
''' Single data access: parameters as items of the instance data and of the device.
''' Item lists: &lt;FDT&gt;&lt;ItemList&gt;&lt;Item id value error/&gt;...&lt;/ItemList&gt;&lt;/FDT&gt;;
''' selections: &lt;FDT&gt;&lt;ItemSelectionList&gt;&lt;ItemSelection id/&gt;...&lt;/ItemSelectionList&gt;&lt;/FDT&gt;.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTDtmSingleData

    ''' <summary>
    ''' Each value is written into an item's error attribute by its member name through ToString, so
    ''' an item without error carries error="sderNone".
    ''' </summary>
    Public Enum RTSingleDataError
        sderNone
        sderDTMSpecific
        sderNoLock
        sderUnknownItem
        sderCommunication
    End Enum

    ''' <summary>
    ''' Guarded, like m_bDeviceAccessLocked, by a SyncLock on m_WaitingRequests.
    ''' </summary>
    Private m_RTContext As CRTContext
    Private m_bDeviceAccessLocked As Boolean = False
    ''' <summary>
    ''' Device requests held back while access is locked, in arrival order, each as its invoke id
    ''' and the action that starts it.
    ''' </summary>
    Private m_WaitingRequests As New List(Of KeyValuePair(Of String, Action))

    Public Sub New(ByVal aRTContext As CRTContext)
        m_RTContext = aRTContext
    End Sub

#Region "Instance data"

    ''' <summary>
    ''' Describes every parameter of the data model as an item without value or error;
    ''' DeviceItemListRequest sends this same list as the device's item list.
    ''' </summary>
    Public Function CreateInstanceItemList() As String
        Dim parameters As IRTParameterList = m_RTContext.DataModel.GetParameterList()
        Return CRTXmlWriter.Write(Sub(w As XmlWriter)
                                      w.WriteStartElement("ItemList")
                                      For i As Integer = 0 To parameters.Count - 1
                                          w.WriteStartElement("Item")
                                          w.WriteAttributeString("id", parameters.Item(i).Name)
                                          w.WriteAttributeString("label", parameters.Item(i).Label)
                                          w.WriteAttributeString("dataType", parameters.Item(i).DataType)
                                          w.WriteAttributeString("unit", parameters.Item(i).Unit)
                                          w.WriteEndElement()
                                      Next
                                      w.WriteEndElement()
                                  End Sub)
    End Function

    ''' <summary>
    ''' The values of the selected items; with an error every item carries it instead.
    ''' </summary>
    Public Function ReadInstanceData(ByVal aItemSelectionList As String, ByVal aError As RTSingleDataError) As String
        ' Ids keep the selection's order and duplicates, so an id selected twice is answered
        ' twice.
        Dim ids As List(Of String) = ReadIds(aItemSelectionList, "ItemSelectionList/ItemSelection")
        Dim parameters As IRTParameterList = m_RTContext.DataModel.GetParameterList()
        Return CRTXmlWriter.Write(Sub(w As XmlWriter)
                                      w.WriteStartElement("ItemList")
                                      For Each id As String In ids
                                          Dim parameter As IRTParameter = parameters.Lookup(id)
                                          Dim itemError As RTSingleDataError = aError
                                          ' A given aError overrides the unknown-item check: with
                                          ' aError sderCommunication an unknown id is reported as
                                          ' sderCommunication, not sderUnknownItem.
                                          If parameter Is Nothing AndAlso itemError = RTSingleDataError.sderNone Then itemError = RTSingleDataError.sderUnknownItem
                                          ' The value is taken only when itemError is sderNone,
                                          ' which implies a found parameter, and If evaluates just
                                          ' the chosen branch, so ValueText is never read on
                                          ' Nothing.
                                          WriteItem(w, id, If(itemError = RTSingleDataError.sderNone, parameter.ValueText, Nothing), itemError)
                                      Next
                                      w.WriteEndElement()
                                  End Sub)
    End Function

    ''' <summary>
    ''' Sets the values of the items (unless aError is given) and returns the items with their
    ''' result.
    ''' </summary>
    Public Function WriteInstanceData(ByVal aItemList As String, ByVal aError As RTSingleDataError) As String
        ' The item list is parsed once; each Item below is read relative to the document element.
        Dim doc As XmlDocument = m_RTContext.XmlHelpers.CreateDocFromXML(aItemList, False)
        Dim parameters As IRTParameterList = m_RTContext.DataModel.GetParameterList()
        Return CRTXmlWriter.Write(Sub(w As XmlWriter)
                                      w.WriteStartElement("ItemList")
                                      For Each node As XmlNode In doc.DocumentElement.SelectNodes("ItemList/Item")
                                          Dim id As String = m_RTContext.XmlHelpers.ReadAttribute("id", node, Nothing, True)
                                          Dim itemError As RTSingleDataError = aError
                                          ' With an error given, no value is set and every item
                                          ' just echoes that error.
                                          If itemError = RTSingleDataError.sderNone Then
                                              Dim parameter As IRTParameter = parameters.Lookup(id)
                                              If parameter Is Nothing Then
                                                  itemError = RTSingleDataError.sderUnknownItem
                                              ElseIf Not m_RTContext.DataModel.SetParameterValue(parameter, m_RTContext.XmlHelpers.ReadAttribute("value", node, Nothing, True)) Then
                                                  itemError = RTSingleDataError.sderDTMSpecific
                                              End If
                                          End If
                                          ' The answer carries only id and error, never the value
                                          ' that was written.
                                          WriteItem(w, id, Nothing, itemError)
                                      Next
                                      w.WriteEndElement()
                                  End Sub)
    End Function

    Private Shared Sub WriteItem(ByVal w As XmlWriter, ByVal aId As String, ByVal aValue As String, ByVal aError As RTSingleDataError)
        w.WriteStartElement("Item")
        w.WriteAttributeString("id", aId)
        ' A missing value leaves the attribute out, whereas the error attribute is always written.
        If aValue IsNot Nothing Then w.WriteAttributeString("value", aValue)
        w.WriteAttributeString("error", aError.ToString())
        w.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Used for both selection lists and item lists; only the id attribute is read, in document
    ''' order.
    ''' </summary>
    Private Function ReadIds(ByVal aXml As String, ByVal aXPath As String) As List(Of String)
        Dim ids As New List(Of String)
        Dim doc As XmlDocument = m_RTContext.XmlHelpers.CreateDocFromXML(aXml, False)
        For Each node As XmlNode In doc.DocumentElement.SelectNodes(aXPath)
            ids.Add(m_RTContext.XmlHelpers.ReadAttribute("id", node, Nothing, True))
        Next
        Return ids
    End Function

#End Region

#Region "Device data"

    Public Sub DeviceItemListRequest(ByVal aInvokeId As String)
        ' Answered at once from the instance data, without device access or the request queue.
        m_RTContext.FDTContainer.OnItemListResponse(aInvokeId, CreateInstanceItemList())
    End Sub

    ''' <summary>
    ''' Reads the selected items from the device; the frame gets OnReadResponse.
    ''' </summary>
    Public Sub DeviceReadRequest(ByVal aInvokeId As String, ByVal aItemSelectionList As String, ByVal aError As RTSingleDataError)
        ' A preset error skips the device: every selected item is answered with that error, and
        ' the task is reported as failed.
        If aError <> RTSingleDataError.sderNone Then
            FinishRead(aInvokeId, aItemSelectionList, aError)
            Return
        End If
        StartDeviceAccess(aInvokeId, Sub()
                                         ' A successful transfer maps to sderNone and a failed one
                                         ' to sderCommunication; FinishRead then takes the values
                                         ' from the instance data.
                                         Dim done As New CRTCommunicator.DTransactionsDone(Sub(id As String, ok As Boolean) FinishRead(id, aItemSelectionList, If(ok, RTSingleDataError.sderNone, RTSingleDataError.sderCommunication)))
                                         ' A transfer that cannot start is finished at once
                                         ' through the same callback, so the frame still gets a
                                         ' response.
                                         If Not m_RTContext.DataModel.TransferParameters(aInvokeId, ReadIds(aItemSelectionList, "ItemSelectionList/ItemSelection"), False, done) Then
                                             done(aInvokeId, False)
                                         End If
                                     End Sub)
    End Sub

    ''' <summary>
    ''' Sets the items in the instance data and writes them to the device; the frame gets
    ''' OnWriteResponse.
    ''' </summary>
    Public Sub DeviceWriteRequest(ByVal aInvokeId As String, ByVal aItemList As String, ByVal aError As RTSingleDataError)
        If aError <> RTSingleDataError.sderNone Then
            ' The items are answered with the given error and nothing is set or sent to the
            ' device.
            FinishWrite(aInvokeId, WriteInstanceData(aItemList, aError), True)
            Return
        End If
        StartDeviceAccess(aInvokeId, Sub()
                                         ' The values are set in the instance data before the
                                         ' transfer, so the transfer writes the new values; the
                                         ' item results are kept for a successful answer.
                                         Dim result As String = WriteInstanceData(aItemList, RTSingleDataError.sderNone)
                                         ' On failure the answer is rebuilt with sderCommunication
                                         ' for every item; the values already set in the instance
                                         ' data stay set.
                                         Dim done As New CRTCommunicator.DTransactionsDone(Sub(id As String, ok As Boolean) FinishWrite(id, If(ok, result, WriteInstanceData(aItemList, RTSingleDataError.sderCommunication)), ok))
                                         If Not m_RTContext.DataModel.TransferParameters(aInvokeId, ReadIds(aItemList, "ItemList/Item"), True, done) Then
                                             done(aInvokeId, False)
                                         End If
                                     End Sub)
    End Sub

    ''' <summary>
    ''' Cancels a request that waits for the device access; a started one runs to its end.
    ''' </summary>
    Public Function DeviceCancelRequest(ByVal aInvokeId As String) As Boolean
        ' Only requests still queued are found, since a started request is never in the list; just
        ' the first entry with that invoke id is removed, and its start action never runs.
        SyncLock m_WaitingRequests
            Dim index As Integer = m_WaitingRequests.FindIndex(Function(r As KeyValuePair(Of String, Action)) r.Key = aInvokeId)
            If index < 0 Then Return False
            m_WaitingRequests.RemoveAt(index)
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Holds new device accesses back (while going offline).
    ''' </summary>
    Public Sub LockDeviceAccessQueue()
        ' Set under the queue's lock, so StartDeviceAccess either sees the lock and queues, or
        ' starts before it.
        SyncLock m_WaitingRequests
            m_bDeviceAccessLocked = True
        End SyncLock
    End Sub

    Public Sub UnlockDeviceAccessQueue()
        Dim waiting As List(Of KeyValuePair(Of String, Action))
        ' The queue is copied and cleared under the lock, then the requests start outside it in
        ' arrival order, so a cancel from another thread is not blocked while transfers start.
        SyncLock m_WaitingRequests
            m_bDeviceAccessLocked = False
            waiting = New List(Of KeyValuePair(Of String, Action))(m_WaitingRequests)
            m_WaitingRequests.Clear()
        End SyncLock
        For Each request As KeyValuePair(Of String, Action) In waiting
            request.Value.Invoke()
        Next
    End Sub

    ''' <summary>
    ''' Runs aStart at once on the calling thread unless access is locked, in which case
    ''' UnlockDeviceAccessQueue runs it later.
    ''' </summary>
    Private Sub StartDeviceAccess(ByVal aInvokeId As String, ByVal aStart As Action)
        SyncLock m_WaitingRequests
            If m_bDeviceAccessLocked Then
                m_WaitingRequests.Add(New KeyValuePair(Of String, Action)(aInvokeId, aStart))
                Return
            End If
        End SyncLock
        aStart()
    End Sub

    Private Sub FinishRead(ByVal aInvokeId As String, ByVal aItemSelectionList As String, ByVal aError As RTSingleDataError)
        ' The frame gets the read response first; releasing the communication task follows and
        ' reports success only for sderNone.
        m_RTContext.FDTContainer.OnReadResponse(aInvokeId, ReadInstanceData(aItemSelectionList, aError))
        m_RTContext.FDTContainer.ReleaseCommTasks.TaskHasFinished(aInvokeId, aError = RTSingleDataError.sderNone)
    End Sub

    Private Sub FinishWrite(ByVal aInvokeId As String, ByVal aResult As String, ByVal abSuccess As Boolean)
        ' Same order as FinishRead: response first, then the task release with the given success
        ' flag.
        m_RTContext.FDTContainer.OnWriteResponse(aInvokeId, aResult)
        m_RTContext.FDTContainer.ReleaseCommTasks.TaskHasFinished(aInvokeId, abSuccess)
    End Sub

#End Region

End Class
