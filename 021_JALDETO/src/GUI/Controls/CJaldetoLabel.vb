Namespace GUI.Controls
    ''' <summary>
    ''' A label whose caption is the translator's entry for TranslatorKey.
    ''' </summary>
    Public Class CJaldetoLabel
        Inherits System.Windows.Forms.UserControl
        Implements IJaldetoCtrl

        Private m_Label As New Label
        Private m_TranslatorKey As String = String.Empty

        ''' <summary>
        ''' The inner label fills the whole control, so the control shows nothing but the caption
        ''' and takes the label's look.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            m_Label.Dock = DockStyle.Fill
            Controls.Add(m_Label)
        End Sub

        Public Property Caption() As String
            Get
                Return m_Label.Text
            End Get
            Set(ByVal Value As String)
                m_Label.Text = Value
            End Set
        End Property

        ''' <summary>
        ''' The text of the control is its caption.
        ''' </summary>
        Public Overrides Property Text() As String
            Get
                ' Text and Caption read and write the same inner label, so a text set in the
                ' designer or by code is the caption.
                Return m_Label.Text
            End Get
            Set(ByVal Value As String)
                m_Label.Text = Value
            End Set
        End Property

        Public Property TranslatorKey() As String Implements IJaldetoCtrl.TranslatorKey
            Get
                Return m_TranslatorKey
            End Get
            Set(ByVal Value As String)
                m_TranslatorKey = Value
            End Set
        End Property

        Public Sub SetLanguage(ByVal a_translator As CJaldetoPrivateGUITranslator) Implements IJaldetoCtrl.SetLanguage
            ' An empty key leaves the caption as it is; a key that no dictionary holds makes the
            ' caption the key itself, because GetEntry returns an unknown key unchanged.
            If m_TranslatorKey <> String.Empty Then
                Caption = a_translator.GetEntry(m_TranslatorKey)
            End If
        End Sub
    End Class
End Namespace
