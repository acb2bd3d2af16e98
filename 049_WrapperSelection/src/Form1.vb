Imports System.Collections.Specialized
Imports System.IO


Public Class Form1

    Private Const CPP_WRAPPER As String = "CPPWrapper.ocx"
    Private Const SMALL_WRAPPER As String = "SmallWrapper_7.dll"
    Private Const MSCOREE_DLL As String = "mscoree.dll"
    Private m_PathToParentDir As String
    Private m_ClassId As String

    <STAThread()> Public Shared Sub Main()
        Application.Run(New Form1())
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Cursor = Cursors.WaitCursor
        m_ClassId = String.Empty
        ' An empty entry is added when nothing matched, so index 0 is always valid.
        cbDlls.Items.Add(GetDTMsMainDLL())
        cbDlls.SelectedIndex = 0
        DetectCurrentWrapperSetting()
        Me.Cursor = Cursors.Default
    End Sub


    Private Function GetDTMsMainDLL() As String
        ' This call also sets m_PathToParentDir, which the path below needs.
        Dim DLLs As StringCollection = GetAllDLLsInParentDir()
        Dim currentDLL As String
        Dim PathToDLL As String
        Dim e As StringEnumerator = DLLs.GetEnumerator()

        While e.MoveNext
            'check every dll to identify DTMs main dll
            currentDLL = e.Current
            PathToDLL = Path.Combine(m_PathToParentDir, currentDLL) 'the main DTM dll should be in the same directory as the parent dir
            If IsDTMsMainDLL(PathToDLL) Then
                Return currentDLL
            End If
        End While
        Return String.Empty
    End Function

    Private Function GetAllDLLsInParentDir() As StringCollection
        ' Searches the parent of the working directory, not of the executable.
        Dim currentDir As New DirectoryInfo(Environment.CurrentDirectory)
        Dim parentDir As New DirectoryInfo(currentDir.Parent.FullName)
        Dim DLLs As New StringCollection()
        Dim AllFiles As FileInfo() = parentDir.GetFiles("*.dll")
        Dim currentFile As FileInfo

        For Each currentFile In AllFiles
            DLLs.Add(currentFile.Name)
        Next

        If DLLs.Count = 0 Then
            txtBox.Text = "No DLLs found in directory:   " + currentDir.Parent.FullName
        End If

        m_PathToParentDir = currentDir.Parent.FullName

        Return DLLs
    End Function

    ''' <summary>
    ''' Returns False when no type matches, because the loop ends without a Return. The first
    ''' matching DLL wins.
    ''' </summary>
    Private Function IsDTMsMainDLL(ByVal FullPathToDLL As String) As Boolean
        Try
            ' A native DLL or one whose types fail to load throws, and is treated as not the
            ' main DLL.
            Dim assembly As Reflection.Assembly = Reflection.Assembly.LoadFile(FullPathToDLL)
            Dim allTypesInAssembly As Type() = assembly.GetTypes()
            Dim currentType As Type


            'Every DTM should have a public class, implementing the IDtmGUIControl interface, and one of its public properties is always the "ClassID" property
            'This class usually has the name "CDtmGUIControl".
            'Really we should call the property "InterfaceId" of the object "DTMAPIRCOMHELPERLib.DtmGuiControlAPIHelper" to get the class id of the class
            'which implements the IDtmGUIControl interface.
            'But for informational purposes, the class id of CDtmGUIControl is good enough.

            For Each currentType In allTypesInAssembly
                If currentType.Name = "CDtmGUIControl" Then
                    'This dll represents the DTM main dll.
                    'Therefore we create an instance of the public class "CDtmGUIControl" to get its class id
                    Dim DtmMainClass As Object = Activator.CreateInstance(currentType)
                    ' This is late bound, so it needs Option Strict Off.
                    m_ClassId = DtmMainClass.ClassId
                    DtmMainClass.Dispose()
                    Return True
                End If
            Next
        Catch
            Return False
        End Try
    End Function

    Private Sub DetectCurrentWrapperSetting()
        If m_ClassId <> String.Empty Then
            Dim clsKey As Microsoft.Win32.RegistryKey

            Try
                ' The "B" format gives the braced form that CLSID key names use.
                Dim myID As New Guid(m_ClassId)
                'Every class has as subkey "InprocServer32", which contains the full path to the module that implements the DLL. 
                'This key is accessed here.
                clsKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("CLSID\" & myID.ToString("B") & "\InprocServer32", False)
                'Detect which wrapper is currently used
                If Not clsKey Is Nothing Then
                    Dim filePath As String
                    ' A missing default value gives an empty string, which matches no wrapper.
                    filePath = clsKey.GetValue("", "")
                    ' The indices match the cbWrappers item order: CPP, Small, none.
                    If filePath.EndsWith(CPP_WRAPPER) Then
                        cbWrappers.SelectedIndex = 0
                    ElseIf filePath.EndsWith(SMALL_WRAPPER) Then
                        cbWrappers.SelectedIndex = 1
                    ElseIf filePath.EndsWith(MSCOREE_DLL) Then
                        cbWrappers.SelectedIndex = 2
                    Else
                        txtBox.Text = "Error: Unable to detect a wrapper setting in the registry!"
                        ' Leaving here keeps the wrapper group hidden, so an unrecognised
                        ' entry can't be changed.
                        clsKey.Close()
                        Exit Sub
                    End If
                    clsKey.Close()
                End If
                ' This is also reached when the InprocServer32 key is absent; no wrapper is
                ' then preselected.
                GroupBox2.Visible = True
                GroupBox1.Enabled = False
            Catch ex As Exception
                txtBox.Text = "Unable to detect a wrapper setting due to the following reason: " & vbNewLine & ex.Message
            End Try
        Else
            txtBox.Text = "Unable to detect DTMs Main Assembly"
        End If
    End Sub

    Private Sub btnApply2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply2.Click
        Dim myID As Guid
        Dim rW As Microsoft.Win32.RegistryKey = Nothing

        If DialogResult.Yes = MessageBox.Show("Changing the Wrapper settings can result in a none working DTM!" + vbNewLine + "Do you really want change the current settings?", "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) Then
            ' This runs outside the Try, but the wrapper group only becomes visible after this
            ' id was parsed once.
            myID = New Guid(m_ClassId)

            Try
                ' Opening for write needs administrator rights; a refusal ends in the catch.
                rW = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("CLSID\" & myID.ToString("B") & "\InprocServer32", True)
                If Not rW Is Nothing Then
                    Dim assemblyFolder As String
                    ' A missing CodeBase value throws here and is reported by the catch as a
                    ' failed switch.
                    assemblyFolder = rW.GetValue("CodeBase").ToString()
                    assemblyFolder = assemblyFolder.Replace("file:///", "") 'remove file:/// prefix
                    assemblyFolder = assemblyFolder.Replace("/", "\") 'replace / with ordinary \ 
                    assemblyFolder = assemblyFolder.Substring(0, assemblyFolder.LastIndexOf("\")) 'remove last portion of path
                    ' These cases follow the item order of cbWrappers, the same order
                    ' DetectCurrentWrapperSetting uses to preselect.
                    Select Case cbWrappers.SelectedIndex
                        Case 0
                            rW.SetValue("", assemblyFolder + "\" + CPP_WRAPPER)
                        Case 1
                            rW.SetValue("", assemblyFolder + "\" + SMALL_WRAPPER)
                        Case 2
                            ' Only the wrapper DLLs get the assembly folder; mscoree.dll is
                            ' written as a bare file name.
                            rW.SetValue("", MSCOREE_DLL)
                    End Select
                    rW.Close()
                    txtBox.Text = "The Wrapper settings have been changed successfully!" + vbNewLine + "Restart the DTM so that the changes can take effect."
                End If
            Catch ex As Exception
                If Not rW Is Nothing Then
                    rW.Close()
                End If
                txtBox.Text = "Error: Unable to switch registry entry"
            End Try
        Else
            txtBox.Text = "Wrapper settings change canceled by user."
        End If
    End Sub
End Class
