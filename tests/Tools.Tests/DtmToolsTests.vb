Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit

' Both registry tools against the two HART DTMs, installed in a folder of their own beside the
' ActiveX wrapper, their GUI controls registered with the CLR as server as regasm registers them.
<Collection("WinForms")>
Public Class DtmToolsTests

    ''' <summary>
    ''' Every helper loops over these two types, so each one is installed, checked and removed in
    ''' turn.
    ''' </summary>
    Private Shared ReadOnly GuiControls As Type() = {GetType(ha45d601_1_00.CDtmGUIControl), GetType(VALMERIA.HART.FDT12.DtmGuiControl)}

    Private Shared Function ServerKey(ByVal aType As Type) As String
        ' The "B" format gives the GUID in braces, the form used for CLSID key names.
        Return "CLSID\" & aType.GUID.ToString("B") & "\InprocServer32"
    End Function

    Private Shared Function Server(ByVal aType As Type) As String
        Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(ServerKey(aType))
            ' Reads the key's default value. For a type that is not registered the key is Nothing
            ' and GetValue throws.
            Return CStr(key.GetValue(""))
        End Using
    End Function

    Private Shared Function InstallDtms() As String
        ' A new GUID per call gives each install its own folder, so repeated runs never collide
        ' and File.Copy below never finds an existing target.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "dtm-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        ' The file is written empty. The asserts only check that the registered server path ends
        ' with this name.
        File.WriteAllBytes(Path.Combine(dir, "CPPWrapper.ocx"), New Byte() {})
        For Each control As Type In GuiControls
            Dim dll As String = Path.Combine(dir, Path.GetFileName(control.Assembly.Location))
            File.Copy(control.Assembly.Location, dll)
            Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey(ServerKey(control))
                ' The default value, Class and CodeBase entries follow the layout regasm writes
                ' for a CLR-hosted control.
                key.SetValue("", "mscoree.dll")
                key.SetValue("Class", control.FullName)
                ' The tools drop "file:///" from the CodeBase (file:///C:/... on Windows).
                key.SetValue("CodeBase", "file:///" & dll)
                ' Flushing the key writes it out before ConfigDtm, a separate process, reads it.
                key.Flush()
            End Using
        Next
        Return dir
    End Function

    Private Shared Sub UninstallDtms()
        For Each control As Type In GuiControls
            ' Passing False makes cleanup succeed even when a key is already gone, and the whole
            ' CLSID subtree is removed.
            Registry.ClassesRoot.DeleteSubKeyTree("CLSID\" & control.GUID.ToString("B"), False)
        Next
    End Sub

    ''' <summary>
    ''' Runs the action and answers the message box that it shows with the button of that text.
    ''' </summary>
    Private Shared Function AnswerMessageBox(ByVal aButton As String, ByVal aAction As Action) As String
        Dim caption As String = Nothing
        ' A WinForms timer ticks on the UI thread. The message box's modal loop keeps pumping
        ' messages, so the tick runs while the box is open.
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each form As Form In Application.OpenForms
                                           If form.Modal Then
                                               caption = form.Text
                                               ' "&" marks mnemonics in button text, so it is
                                               ' stripped before comparing. First throws if no
                                               ' button has that text.
                                               form.Controls.OfType(Of Button)().First(Function(b As Button) b.Text.Replace("&", "") = aButton).PerformClick()
                                               ' Return leaves only the handler, and the timer
                                               ' keeps ticking until the Using block disposes it.
                                               ' If no modal form ever appears, caption stays
                                               ' Nothing.
                                               Return
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            ' The action blocks until the box is answered, so the caption has been captured by the
            ' time it returns.
            aAction()
        End Using
        Return caption
    End Function

    <Fact>
    Public Sub WrapperSelection_SwitchesTheHa45d601ControlToTheCppWrapper()
        Dim oldDir As String = Environment.CurrentDirectory
        ' The form inspects its working folder when it is shown, so the directory is switched
        ' before the form is built and restored in Finally.
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(InstallDtms(), "run")).FullName
        Try
            Using form As New WrapperSelection.Form1()
                form.Show()
                Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
                Dim wrappers As ComboBox = CType(form.GetType().GetProperty("cbWrappers", flags).GetValue(form), ComboBox)
                ' With both DTMs registered to mscoree.dll, the form is expected to start at index
                ' 2.
                Assert.Equal(2, wrappers.SelectedIndex)
                wrappers.SelectedIndex = 0
                Dim apply As Button = CType(form.GetType().GetProperty("btnApply2", flags).GetValue(form), Button)
                Assert.Equal("Warning", AnswerMessageBox("Yes", AddressOf apply.PerformClick))
                Assert.EndsWith("CPPWrapper.ocx", Server(GetType(ha45d601_1_00.CDtmGUIControl)))
            End Using
        Finally
            Environment.CurrentDirectory = oldDir
            UninstallDtms()
        End Try
    End Sub

    Private Shared Sub RunConfigDtm(ByVal aArguments As String)
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ConfigDtm.exe")
        ' The tool runs under mono with its path quoted. UseShellExecute must be False to start
        ' the process directly.
        Using tool As Process = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & aArguments) With {.UseShellExecute = False})
            Dim exited As Boolean = tool.WaitForExit(60000)
            ' A hung tool is killed so the test cannot block, and the assert then fails the test.
            If Not exited Then tool.Kill()
            Assert.True(exited)
        End Using
    End Sub

    <Fact>
    Public Sub ConfigDtm_EnablesAndDisablesTheWrapperOfBothDtmControls()
        Dim dir As String = InstallDtms()
        Try
            RunConfigDtm("/d " & dir & " /enableall")
            For Each control As Type In GuiControls
                Assert.EndsWith("CPPWrapper.ocx", Server(control))
            Next
            ' /disableall is expected to restore every control's server to mscoree.dll.
            RunConfigDtm("/d " & dir & " /disableall")
            For Each control As Type In GuiControls
                Assert.Equal("mscoree.dll", Server(control))
            Next
        Finally
            UninstallDtms()
        End Try
    End Sub

End Class
