' Extends the base communication interface so that each transaction request is first passed to the
' base implementation and then announced through the TransactionRequestSent event. The event
' carries the sender and the raw fieldbus frame text, but not the invoke id.
Imports MIDETRA.DTM.Global
Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.DeviceDTM.Business

Public Class CJaldetoDtmFdtCommunicationInterface
    Inherits CDtmFdtCommunicationInterface
    Public Sub New(ByVal aRTContext As CRTContext)
        MyBase.New(aRTContext)
    End Sub

    Public Event TransactionRequestSent(ByVal s As Object, ByVal req As String)

    Public Overrides Function TransactionRequest(ByVal invokeId As String, ByVal fieldbusFrame As String) As Boolean
        Tracer.EnterMethod(System.Reflection.MethodBase.GetCurrentMethod(), invokeId, fieldbusFrame)
        Try
            ' If the base call throws, the result stays False, the exception is only reported to
            ' the tracer, and no event is raised.
            TransactionRequest = False

            TransactionRequest = MyBase.TransactionRequest(invokeId, fieldbusFrame)
            ' The event fires whenever the base call returns, whether its result was True or
            ' False.
            RaiseEvent TransactionRequestSent(Me, fieldbusFrame)

        Catch ex As Exception
            Tracer.ReportException(ex)
        Finally
            Tracer.LeaveMethod()
        End Try
    End Function
End Class
