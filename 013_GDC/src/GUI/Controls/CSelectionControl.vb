' Holds a designer-built control; its constructor only runs InitializeComponent.
Namespace GUI.Controls
Public Class CSelectionControl
    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

End Class
End Namespace
