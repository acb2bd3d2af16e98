Namespace GUI.Controls
    ''' <summary>
    ''' A button whose text is the translator's entry for TranslatorKey.
    ''' </summary>
    Public Class CJaldetoButton
        Inherits System.Windows.Forms.Button
        Implements IJaldetoCtrl

        Private m_TranslatorKey As String = String.Empty
        Private m_ParentBackColorWhite As Boolean = False

        Public Property TranslatorKey() As String Implements IJaldetoCtrl.TranslatorKey
            Get
                Return m_TranslatorKey
            End Get
            Set(ByVal Value As String)
                m_TranslatorKey = Value
            End Set
        End Property

        ''' <summary>
        ''' On a white parent the button takes the style guide's button colour, so that it stays
        ''' visible; otherwise the system's button colour.
        ''' </summary>
        Public Property ParentBackColorWhite() As Boolean
            Get
                Return m_ParentBackColorWhite
            End Get
            Set(ByVal Value As Boolean)
                m_ParentBackColorWhite = Value
                If Value Then
                    BackColor = CFdtGroupStyleGuideColors.COLOR_FDT_BTN_UNPRESSED
                Else
                    BackColor = SystemColors.Control
                End If
            End Set
        End Property

        Public Sub SetLanguage(ByVal a_translator As CJaldetoPrivateGUITranslator) Implements IJaldetoCtrl.SetLanguage
            If m_TranslatorKey <> String.Empty Then
                Text = a_translator.GetEntry(m_TranslatorKey)
            End If
        End Sub
    End Class
End Namespace
