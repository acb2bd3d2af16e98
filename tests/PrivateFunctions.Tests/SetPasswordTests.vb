Imports Xunit
Imports JALDETO.GUI.Controls

Public Class SetPasswordTests

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so every test starts with a fresh
    ''' device whose Store and Failing settings belong to that test alone.
    ''' </summary>
    Private m_Device As New TestCommunication
    ''' <summary>
    ''' The environment hands the wizard this same device object, so the values the test sets and
    ''' reads on m_Device are the ones the wizard writes and reads.
    ''' </summary>
    Private m_Env As New TestEnvironment With {.Communication = m_Device}

    ''' <summary>
    ''' The wizard as the runtime creates the class that a function link names.
    ''' </summary>
    Private Function Open(ByVal a_Type As String, ByVal ParamArray a_Items() As String) As Control
        ' Each item name becomes one TestArgument, kept in the given order, and the wizard gets
        ' them all as one array.
        Dim args As IFunctionArgument() = a_Items.Select(Function(item) New TestArgument("0", item)).ToArray()
        ' Passing True makes an assembly-qualified name that cannot be resolved throw here rather
        ' than return Nothing.
        Dim wizard As Type = Type.GetType(a_Type, True)
        ' The constructor is chosen by the argument array and the environment, so a wizard type
        ' without such a constructor fails at this call.
        Return CType(Activator.CreateInstance(wizard, New Object() {args, m_Env}), Control)
    End Function

    Private Shared Function Find(Of T As Control)(ByVal a_Screen As Control, ByVal a_Name As String) As T
        ' The search goes through nested controls too. A name that is not found gives an empty
        ' array and (0) throws, and with duplicate names the first match wins.
        Return CType(a_Screen.Controls.Find(a_Name, True)(0), T)
    End Function

    ''' <summary>
    ''' Goes to step 1, chooses the action, enters the password and goes on to step 2.
    ''' </summary>
    Private Shared Sub Run(ByVal a_Wizard As Control, ByVal a_Action As String, ByVal a_Password As String)
        Dim bar As CJaldetoProgressBar = Find(Of CJaldetoProgressBar)(a_Wizard, "CJaldetoProgressBar1")
        ' Resetting the state before Next lets Run be called more than once on the same wizard, as
        ' the test below does.
        bar.State = 0
        bar.NextButton.PerformClick()
        Find(Of RadioButton)(a_Wizard, a_Action).Checked = True
        Find(Of TextBox)(a_Wizard, "tbx_Password").Text = a_Password
        bar.NextButton.PerformClick()
    End Sub

    <Fact>
    Public Sub Ha45B900WizardShowsTheDevicesRefusals()
        m_Device.Store("WP_STATUS") = "1"
        Dim wizard As Control = Open("VALMERIA.HART.FDT12.DTMFunctions.ESK4_PrivateFunctions.CSetPassword, VALMERIA.HART.FDT12.DTMFunctions",
                                     "WP_ACTION", "WP_PASSWORD", "WP_STATUS", "WP_NEW", "WP_CONFIRM", "WP_CURRENT")
        ' Run fills only the current password, so the new password has to be entered here first.
        m_Device.Failing("WP_CONFIRM") = 74
        Find(Of TextBox)(wizard, "tbx_NewPassword").Text = "new"
        Run(wizard, "rbt_ChangePassword", "secret")
        Assert.Equal({"secret", "new"}, {m_Device.Store("WP_CURRENT"), m_Device.Store("WP_NEW")})
        Assert.Equal({"Information: The new password and its confirmation differ.", "Information: The password is not changed."}, m_Env.Messages.Skip(m_Env.Messages.Count - 2))
        ' After the refusal the wizard's Close is expected to return False.
        Assert.False(CType(wizard, IExternGUIControl).Close())
        m_Device.Failing("WP_CONFIRM") = 32
        Run(wizard, "rbt_ChangePassword", "secret")
        Assert.Equal("Information: The password is not changed.", m_Env.Messages.Last())

        ' Next without an action goes back to the choice of one.
        Dim bar As CJaldetoProgressBar = Find(Of CJaldetoProgressBar)(wizard, "CJaldetoProgressBar1")
        bar.State = 0
        bar.NextButton.PerformClick()
        Find(Of RadioButton)(wizard, "rbt_ChangePassword").Checked = False
        ' Next with no action checked is expected to leave the wizard at state 1 with Next still
        ' enabled.
        bar.NextButton.PerformClick()
        Assert.Equal({"1", "True"}, {bar.State.ToString(), bar.NextButtonEnabled.ToString()})

        m_Device.Failing("WP_PASSWORD") = 9
        Run(wizard, "rbt_DisableWP", "wrong")
        Assert.Equal({"Information: The password is wrong.", "Information: The write protection is not disabled."}, m_Env.Messages.Skip(m_Env.Messages.Count - 2))
    End Sub
End Class
