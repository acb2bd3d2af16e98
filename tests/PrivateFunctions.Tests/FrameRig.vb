Imports System.IO
Imports FdtFrame

''' <summary>
''' A DTM of the folder run by the frame stand-in, online with the device stand-in (seeded with the
''' device's data); message boxes are answered with AnswerButton and kept as "caption: text".
''' </summary>
Public Class FrameRig
    Implements IDisposable

    Public ReadOnly Frame As New CFdtFrame()
    Public ReadOnly Messages As New List(Of String)
    Public AnswerButton As String = "OK"
    Private WithEvents m_DialogTimer As New Timer With {.Interval = 50}

    Public Sub New(ByVal aProgId As String, ByVal aDeviceType As String)
        Frame.Channel.Device.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, aDeviceType & ".txt"))
        m_DialogTimer.Start()
        If Not Frame.Start(aProgId, aDeviceType) OrElse Not Frame.Connect() OrElse Not Frame.Upload() OrElse Not Logged("Upload finished: True") Then
            Throw New InvalidOperationException(String.Join(", ", Frame.Events))
        End If
    End Sub

    Public ReadOnly Property Device() As HartDevice.CHartDevice
        Get
            Return Frame.Channel.Device
        End Get
    End Property

    Private Sub m_DialogTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_DialogTimer.Tick
        Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Modal)
        If dialog Is Nothing Then Return
        ' The text of the frame's message box (Mono's MessageBoxForm keeps it in a field).
        Dim text As Reflection.FieldInfo = dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Messages.Add(dialog.Text & ": " & If(text Is Nothing, "", CStr(text.GetValue(dialog))))
        Dim answer As Button = dialog.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = AnswerButton)
        If answer Is Nothing Then answer = dialog.Controls.OfType(Of Button)().First()
        answer.PerformClick()
    End Sub

    ''' <summary>
    ''' Waits (up to 20 s, the frame's and the dialogs' messages running) for the condition.
    ''' </summary>
    Public Shared Function WaitFor(ByVal aCondition As Func(Of Boolean)) As Boolean
        Dim timeout As DateTime = DateTime.Now.AddSeconds(20)
        While Not aCondition()
            If DateTime.Now > timeout Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return True
    End Function

    Public Function Logged(ByVal aEvent As String) As Boolean
        Return WaitFor(Function()
                           SyncLock Frame.Events
                               Return Frame.Events.Contains(aEvent)
                           End SyncLock
                       End Function)
    End Function

    ''' <summary>
    ''' The value of a parameter of the DTM, as the frame reads it.
    ''' </summary>
    Public Function ValueOf(ByVal aName As String) As String
        Return Text.RegularExpressions.Regex.Match(CType(Frame.Dtm, Jigfdt.Fdt100.IDtmParameter).GetParameters(""), "name=""" & aName & """[^>]* value=""([^""]*)""").Groups(1).Value
    End Function

    ''' <summary>
    ''' Opens the function in the DTM's GUI control; the control of the function's screen.
    ''' </summary>
    Public Function Open(ByVal aFunctionId As String) As Control
        Dim window As Form = Frame.OpenFunction(aFunctionId)
        If window Is Nothing Then Throw New InvalidOperationException(String.Join(", ", Frame.Events))
        Return window.Controls(0).Controls(0)
    End Function

    ''' <summary>
    ''' Runs the function (one without user interface); its result.
    ''' </summary>
    Public Function Invoke(ByVal aFunctionId As String) As Boolean
        Dim count As Integer = Frame.Events.Count
        Frame.InvokeFunction(aFunctionId)
        WaitFor(Function() Frame.Events.Skip(count).Any(Function(e) e.StartsWith("Function finished")))
        Return Frame.Events.Contains("Function finished: True")
    End Function

    Public Shared Function Find(Of T As Control)(ByVal aScreen As Control, ByVal aName As String) As T
        Return CType(aScreen.Controls.Find(aName, True)(0), T)
    End Function

    Public Shared Function Float(ByVal aValue As Single) As Byte()
        Dim bytes As Byte() = BitConverter.GetBytes(aValue)
        Array.Reverse(bytes)
        Return bytes
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_DialogTimer.Dispose()
        For Each window As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            window.Dispose()
        Next
    End Sub
End Class
