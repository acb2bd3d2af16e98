Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports MIDETRA.DTM.Model.DataBinding

''' <summary>
''' Implementierung des GUI-Bausteins für durchgehende Konsistenz
''' </summary>
''' <remarks>
''' - Status: Geräte-Connnected/Disconnected
''' - Navigationsbaum füllen
''' - Daten verwalten
''' </remarks>
Public Interface IGUIDataControl

    ReadOnly Property IsExternal() As Boolean

    ' Windows.Forms.Control liegt nur COM- oder Flash-Control vor
    ReadOnly Property FormControl() As Windows.Forms.Control

    ''' <summary>
    ''' The language is given as a string, whereas IGUIMirror works with integer language ids.
    ''' </summary>
    Sub SetLanguage(ByVal astrLanguage As String)
    '''' <summary>
    '''' Wird vom ControlData gerufen wenn es geschlossen wurde.
    '''' </summary>
    '''' <param name="aToken">Function Call</param>
    '''' <param name="abSuccess">Parameter reserviert für zukünftige Verwendung</param>    
    ''' <remarks>Diese Funktion wird derzeit nur IDataServer_Communicator. im Finite State Automaten aufgerufen.
    ''' Das ist der einzige Platz von wo IDataServer_CloseActiveXControlRequest aufgerufen wird.
    ''' Wird der GUI durch ein Dataset-Download geschlossen Dataset löschen und durch OperationCompleted(.., False)  
    ''' Alle ActiveX über GUI löschen und die Wurzel auf ein neues Dataset umhängen. 
    ''' Sie löscht praktisch die Broadcast-Schleife durch alle Nodes und alle ActiveX
    ''' Diese ist dann sinnlos 
    ''' und auch die Baumverwaltung wird gekillt
    '''</remarks>
    Sub OperationCompleted(ByVal aToken As String, ByVal abSuccess As Boolean)

    ''' <summary>
    ''' Returns a Boolean result, so callers should check it before dropping the control.
    ''' </summary>
    Function Close() As Boolean

    Function UpdateData(ByVal aUpdateAction As UpdateDataAction) As Boolean


End Interface
