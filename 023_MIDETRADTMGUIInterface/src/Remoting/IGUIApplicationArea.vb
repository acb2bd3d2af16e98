Option Strict On
Option Explicit On

Imports System.Collections

Namespace Remoting
Public Interface IGUIApplicationArea

    'Modifications begin 2013-09-17
    'Bug 810 Wrongly displayed value indicator triangle in the GUI
    'only one ImageList for the parameter cell and the value cell
    'Bug 857 hidden parameters are not shown in the GUI
    ReadOnly Property ParameterImageList() As Hashtable
    ''' <summary>
    ''' Both lists are untyped Hashtables, so implementers and callers must agree on the key and
    ''' image types.
    ''' </summary>
    ReadOnly Property ValueImageList() As Hashtable
    'Modifications end 2013-09-17

    ReadOnly Property ShowInvisibleParameter() As Boolean

End Interface
End Namespace
