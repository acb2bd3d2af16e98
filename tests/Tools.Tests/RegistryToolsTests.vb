Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

' Both registry tools run against a folder that holds no DTM DLL: each reports it and changes nothing.
<Collection("WinForms")>
Public Class RegistryToolsTests

    ''' <summary>
    ''' Properties are looked up first and fields second, because a form member may be either. A
    ''' name that is neither throws at GetField(...).GetValue.
    ''' </summary>
    Private Shared Function Member(target As Object, name As String) As Object
        Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        Dim p = target.GetType().GetProperty(name, flags)
        If p IsNot Nothing Then Return p.GetValue(target)
        Return target.GetType().GetField(name, flags).GetValue(target)
    End Function

    Private Shared Function NewEmptyDir() As String
        ' CreateDirectory also makes the random parent folder. Neither folder is deleted
        ' afterwards.
        Dim dir = Path.Combine(Path.GetTempPath(), "dtmtools-" & Guid.NewGuid().ToString("N"), "work")
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    <Fact>
    Public Sub WrapperSelection_ReportsMissingDtmMainAssembly()
        Dim oldDir = Environment.CurrentDirectory
        ' Form1 reads the current directory while it loads, so the empty folder must be current
        ' before the form is constructed.
        Environment.CurrentDirectory = NewEmptyDir()
        Try
            Using form As New WrapperSelection.Form1()
                form.Show()
                Dim box = CType(Member(form, "txtBox"), TextBox)
                Assert.Equal("Unable to detect DTMs Main Assembly", box.Text)
                Assert.False(CType(Member(form, "GroupBox2"), GroupBox).Visible)
            End Using
        Finally
            Environment.CurrentDirectory = oldDir
        End Try
    End Sub

    <Fact>
    Public Sub ConfigDtm_ScanOfFolderWithoutDtm_ShowsNoItems()
        Using form As New ConfigDtm.frmDtmConfig()
            form.Show()
            ' The field is replaced after Show so that the direct call to ScanAssemblies below
            ' scans only the empty folder.
            form.GetType().GetField("m_ScanDirectories", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(form, New String() {NewEmptyDir()})
            form.GetType().GetMethod("ScanAssemblies", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, Nothing)
            Assert.Equal(0, CType(Member(form, "lstActiveX"), ListView).Items.Count)
            Assert.True(CType(Member(form, "lblNoItemsFound"), Label).Visible)
            Assert.Equal("0 assemblies found", CType(Member(form, "lblStatus"), Label).Text)
        End Using
    End Sub
End Class
