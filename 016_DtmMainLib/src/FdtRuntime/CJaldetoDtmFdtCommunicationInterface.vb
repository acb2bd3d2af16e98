' Forwards each transaction request to the base FDT communication interface, then raises an event
' carrying the sent fieldbus frame, tracing entry, exceptions and exit around the call.
Imports System.Reflection
Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.DeviceDTM.Business
Imports System.Runtime.InteropServices

Namespace FdtRuntime

	<System.CLSCompliant(False)> _
	Public Class CJaldetoDtmFdtCommunicationInterface
		Inherits CDtmFdtCommunicationInterface

		Public Sub New(ByVal aRTContext As CRTContext)
			MyBase.New(aRTContext)
		End Sub

		Public Overrides Function TransactionRequest(ByVal invokeId As String, ByVal fieldbusFrame As String) As Boolean
			Tracer.EnterMethod(MethodBase.GetCurrentMethod(), invokeId, fieldbusFrame)
			Try
				TransactionRequest = False
				TransactionRequest = MyBase.TransactionRequest(invokeId, fieldbusFrame)

				' Raised after the base call returns, whatever Boolean it gave; if the base call
				' throws, the event is skipped and False is returned.
				RaiseEvent TransactionRequestSent(Me, fieldbusFrame)
			Catch ex As Exception
				Tracer.ReportException(ex, False)
				Return False
			Finally
				Tracer.LeaveMethod()
			End Try
		End Function

		Public Event TransactionRequestSent(ByVal s As Object, ByVal req As String)

	End Class
End Namespace
