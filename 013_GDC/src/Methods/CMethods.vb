' Factory functions that each forward the argument array and application environment unchanged to
' the constructor of one control class and return the new object as IExternGUIControl. A
' constructor that throws is caught, reported to the user through the environment's ShowMessage,
' and turned into a Nothing result. Callers must therefore test for Nothing instead of catching
' exceptions. The functions hold no state and need no particular call order. ShowException is the
' only shared helper and builds the error dialog text.
Namespace Methods
''' <summary>
''' Functions, wich can be used as external methods.
''' </summary>
''' <remarks></remarks>
Public Class CMethods

    ''' <summary>
    ''' A Nothing result means construction failed and the error dialog has already been shown.
    ''' Every factory below repeats this same try/catch shape, so a new factory should copy it to
    ''' keep that contract.
    ''' </summary>
    Public Shared Function GDCMeasuredValues(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment) As MIDETRA.DTM.PrivateFunctions.IExternGUIControl
        Try
            Return New CGDCMeasuredValues(a_args, a_env)
        Catch ex As Exception
            ShowException(ex, a_env)
            Return Nothing
        End Try
    End Function

    Public Shared Function GDCMeasuredValues2(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment) As MIDETRA.DTM.PrivateFunctions.IExternGUIControl
        Try
            Return New CGDCMeasuredValues2(a_args, a_env)
        Catch ex As Exception
            ShowException(ex, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The public name says TrendViewer but the object built is CGDCTrendValues, so match on the
    ''' class, not the function name, when tracing a viewer.
    ''' </summary>
    Public Shared Function GDCTrendViewer(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment) As MIDETRA.DTM.PrivateFunctions.IExternGUIControl
        Try
            Return New CGDCTrendValues(a_args, a_env)
        Catch ex As Exception
            ShowException(ex, a_env)
            Return Nothing
        End Try
    End Function

    Public Shared Function GDCTrendViewer2(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment) As MIDETRA.DTM.PrivateFunctions.IExternGUIControl
        Try
            Return New CGDCTrendValues2(a_args, a_env)
        Catch ex As Exception
            ShowException(ex, a_env)
            Return Nothing
        End Try
    End Function

    Public Shared Function GDCSimulation(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment) As MIDETRA.DTM.PrivateFunctions.IExternGUIControl
        Try
            Return New CGDCSimulation(a_args, a_env)
        Catch ex As Exception
            ShowException(ex, a_env)
            Return Nothing
        End Try
    End Function

    Public Shared Function GDCSimulation2(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment) As MIDETRA.DTM.PrivateFunctions.IExternGUIControl
        Try
            Return New CGDCSimulation2(a_args, a_env)
        Catch ex As Exception
            ShowException(ex, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Here too the function name and the class differ: GDCDeviceDetection builds CDeviceDetection.
    ''' </summary>
    Public Shared Function GDCDeviceDetection(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment) As MIDETRA.DTM.PrivateFunctions.IExternGUIControl
        Try
            Return New CDeviceDetection(a_args, a_env)
        Catch ex As Exception
            ShowException(ex, a_env)
            Return Nothing
        End Try
    End Function

    Public Shared Function HartUnits(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment) As MIDETRA.DTM.PrivateFunctions.IExternGUIControl
        Try
            Return New CHartUnits(a_args, a_env)
        Catch ex As Exception
            ShowException(ex, a_env)
            Return Nothing
        End Try
    End Function

    Public Shared Function GDCCalibration(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment) As MIDETRA.DTM.PrivateFunctions.IExternGUIControl
        Try
            Return New CGDCCalibration(a_args, a_env)
        Catch ex As Exception
            ShowException(ex, a_env)
            Return Nothing
        End Try
    End Function

    Public Shared Function GdcResetPBCounter(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment) As MIDETRA.DTM.PrivateFunctions.IExternGUIControl
        Try
            Return New CGdcResetPBCounter(a_args, a_env)
        Catch ex As Exception
            ShowException(ex, a_env)
            Return Nothing
        End Try
    End Function

    Public Shared Function GdcRTCSetting(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment) As MIDETRA.DTM.PrivateFunctions.IExternGUIControl
        Try
            Return New CGdcRTCSetting(a_args, a_env)
        Catch ex As Exception
            ShowException(ex, a_env)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Friend, so other classes in this assembly can report errors the same way.
    ''' </summary>
    Friend Shared Sub ShowException(ByVal a_ex As Exception, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        Const CAPTION As String = "Exception occured in "
        ' GetCurrentMethod is evaluated inside this Sub, so the caption and the Function line
        ' always read CMethods.ShowException, whichever factory caught the error. Only a_ex.Source
        ' and a_ex.Message identify where the exception came from.
        Dim myCaption As String = CAPTION & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name
        ' Builds five lines: the heading, the assembly's full name, the function, the exception
        ' source and the exception message, separated by vbCrLf.
        Dim myMsg As String = "Exception occured in " + vbCrLf + _
            "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly().ToString & vbCrLf & _
        "Function: " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString() & "." & System.Reflection.MethodBase.GetCurrentMethod().Name + vbCrLf + _
        "Exception Source: " & a_ex.Source + vbCrLf + _
        "Exception Message: " & a_ex.Message
        ' Shown with a single OK button and an error icon. If a_env is Nothing, this call throws
        ' from inside the caller's Catch block, and that exception leaves the factory instead of
        ' Nothing being returned.
        a_env.ShowMessage(myMsg, myCaption, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
    End Sub
End Class
End Namespace
