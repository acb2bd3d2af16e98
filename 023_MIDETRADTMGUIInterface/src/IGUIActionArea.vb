Option Strict On
Option Explicit On

Imports System.Collections

Public Interface IGUIActionArea
    ''' <summary>
    ''' The Hashtable is untyped, so keys and values are Object and readers must cast them.
    ''' </summary>
    Property PropertyEntries() As System.Collections.Hashtable
End Interface
