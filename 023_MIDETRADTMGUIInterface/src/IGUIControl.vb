Option Strict On
Option Explicit On

Imports MIDETRA.DTM.Model.DataBinding

''' <summary>
''' Dieses Interface ist die Schnittstelle für die DataActiveX-Controls.
''' Wird vom Formular realisiert.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Interface IGUIControl
	''' <summary>
	''' Getter für ActiveX Control -> true: online ; false: offline
	''' </summary>
	ReadOnly Property IsOnline() As Boolean

	''' <summary>
	''' Getter für ActiveX Control -> Typ des ActiveX-Controls                                                  
	''' </summary>
	ReadOnly Property FunctionCall() As String


	''' <summary>
	''' This is a String, while IGUIFunctionCall.FunctionId is an Integer, so comparing the
	''' two needs a conversion. IGUIObserver exposes the same FunctionId and InvokeId pair.
	''' </summary>
	ReadOnly Property FunctionId() As String
	''' <summary>Getter für den eindeutigen Key</summary>
	ReadOnly Property InvokeId() As String


	''' <summary>
	''' Getter für den ausgelesenen Zustand
	''' </summary>
	ReadOnly Property GetGUIDataSetState() As ParameterState

	''' <summary>
	''' Der ActiveX Control wird vom Dialog über die Action Area geschlossen
	''' </summary>
	Property CloseRequestedByActionArea() As Boolean

	''' <summary>
	''' Aktion beim Start des Read From Device
	''' </summary>
	Function SetStartLoadFromDevice() As Boolean

	''' <summary>
	''' Aktion beim Beenden des Read From Device
	''' </summary>
	''' <param name="succes">Erfolg oder Misserfolg der Ausführung</param>
	Function SetEndLoadFromDevice(ByVal succes As Boolean) As Boolean


End Interface
