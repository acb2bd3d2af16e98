Imports System.Drawing
Imports System.Windows.Forms
Imports MIDETRA.DTM.PrivateFunctions

Public Module TestHelpers

    ''' <summary>
    ''' Runs the action and closes the message box that it shows (a WinForms timer ticks inside
    ''' the box's modal loop); returns the box's caption, or Nothing when none was shown.
    ''' </summary>
    Public Function CloseMessageBox(ByVal aAction As Action) As String
        Dim caption As String = Nothing
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each form As Form In Application.OpenForms
                                           If form.Modal Then
                                               caption = form.Text
                                               form.Close()
                                               Return
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            aAction()
        End Using
        Return caption
    End Function

    ''' <summary>
    ''' Waits up to 20 s for the condition.
    ''' </summary>
    Public Function WaitFor(ByVal aCondition As Func(Of Boolean)) As Boolean
        Dim timeout As DateTime = DateTime.Now.AddSeconds(20)
        While Not aCondition()
            If DateTime.Now > timeout Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Return True
    End Function

End Module

''' <summary>
''' A private function with a user interface, as a private-function DLL links it: a text box
''' that shows its argument and hands the edited text back.
''' </summary>
Public Class CTagEditor
    Inherits TextBox
    Implements IExternGUIControl

    Public Shared Function Open(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        Return New CTagEditor()
    End Function

    Public ReadOnly Property ExternControl() As Control Implements IExternGUIControl.ExternControl
        Get
            Return Me
        End Get
    End Property
    Public Property Locked() As Boolean Implements IExternGUIControl.Locked
    Public ReadOnly Property PerformResize() As Boolean Implements IExternGUIControl.PerformResize
    Public Function Close1() As Boolean Implements IExternGUIControl.Close
        Return True
    End Function
    Public Sub SetLanguage(ByVal a_strLanguage As String) Implements IExternGUIControl.SetLanguage
    End Sub
    Public Sub UpdateDataFromExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment) Implements IExternGUIControl.UpdateDataFromExternalControl
        a_parameters(0).Value = Text
    End Sub
    Public Sub UpdateDataToExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment) Implements IExternGUIControl.UpdateDataToExternalControl
        Text = a_parameters(0).Value
    End Sub
    Public Sub OperationCompleted(ByVal a_Result As AsyncOperationResult) Implements IExternGUIControl.OperationCompleted
    End Sub
    Public Function GetSnapshotBitmap() As Bitmap Implements IExternGUIControl.GetSnapshotBitmap
        Return Nothing
    End Function
    Public Event updateDataEvent As UpdateDataEventHandler Implements IExternGUIControl.updateDataEvent
    Public Event OpenDTMFunctionNodeRequestedEvent As OpenDTMFunctionNodeRequestedEventHandler Implements IExternGUIControl.OpenDTMFunctionNodeRequestedEvent
    Public Event ReadWriteRequestedEvent As ReadWriteRequestedEventHandler Implements IExternGUIControl.ReadWriteRequestedEvent
End Class

''' <summary>
''' The ha45d601 DTM main object with an evaluation date in the past.
''' </summary>
Public Class CExpiredDtm
    Inherits JALDETO.DtmMainPrototypes.CDtmMainPrototypeHART

    Public Sub New()
        MyBase.New(AppDomain.CurrentDomain.BaseDirectory, Date.Today.AddDays(-1))
    End Sub
End Class

''' <summary>
''' The ha45d601 DTM main object installed with the DTM's data in a folder whose DTMConfig.xml
''' switches tracing on (destination Trace, level Debug).
''' </summary>
Public Class CTracedDtm
    Inherits JALDETO.DtmMainPrototypes.CDtmMainPrototypeHART

    Public Sub New()
        MyBase.New(TracedFolder())
    End Sub

    Private Shared Function TracedFolder() As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "TracedDtm" & Guid.NewGuid().ToString("N"))
        My.Computer.FileSystem.CopyDirectory(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "XMLData"), IO.Path.Combine(folder, "XMLData"))
        IO.File.WriteAllText(IO.Path.Combine(folder, "DTMConfig.xml"), _
            "<config><section name=""Trace""><entry name=""Destination"" value=""Trace""/><entry name=""Level"" value=""Debug""/></section></config>")
        Return folder
    End Function
End Class
