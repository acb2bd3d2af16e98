Namespace My.Resources
    ''' <summary>
    ''' The library's images (My Project\Resources.resx).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("JALDETO.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' The symbol of a value that is read cyclically.
        ''' </summary>
        Friend ReadOnly Property dynamic_value() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("dynamic_value"), Global.System.Drawing.Icon)
            End Get
        End Property

        ''' <summary>
        ''' The symbol of a failed reading.
        ''' </summary>
        Friend ReadOnly Property Connection_Disturbed() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Connection_Disturbed"), Global.System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
