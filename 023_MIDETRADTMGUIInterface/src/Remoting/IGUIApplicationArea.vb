Option Strict On
Option Explicit On

Imports System.Collections

Namespace Remoting
Public Interface IGUIApplicationArea

    'only one ImageList for the parameter cell and the value cell
    ReadOnly Property ParameterImageList() As Hashtable
    ''' <summary>
    ''' Both lists are untyped Hashtables, so implementers and callers must agree on the key and
    ''' image types.
    ''' </summary>
    ReadOnly Property ValueImageList() As Hashtable

    ReadOnly Property ShowInvisibleParameter() As Boolean

End Interface
End Namespace
