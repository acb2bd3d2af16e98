Option Explicit On
Option Strict On

#Region "Imports"
Imports MIDETRA.DTM.PrivateFunctions
Imports System.Windows.Forms

#End Region

Imports JALDETO.GUI

Namespace DeviceValidation
    ''' <summary>
    ''' Checks if the loaded device and its manufacturer match the expected values.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class DeviceValidation
        ''' <summary>
        ''' Chack if the right device is loaded
        ''' </summary>
        ''' <param name="a_args">it should contain two integers, the 
        ''' Device response ID of the dtm and whats readed from the device, followed by the device name</param>
        ''' <param name="a_env">the environmemt</param>
        ''' <returns>true if the device id match</returns>
        ''' <remarks></remarks>
        Public Shared Function DeviceCheck(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            Try
                ' Read the strings to translate basis on the default language
                Dim trans As CJaldetoPrivateGUITranslator
                ' A fresh translator is built and loaded with the environment language on every
                ' call, before any message text is read.
                trans = New CJaldetoPrivateGUITranslator(a_env)
                trans.RunTranslation(a_env.Language)

                Dim device As String = String.Empty
                ' False covers both a mismatch and fewer than three arguments; in the latter case
                ' device stays empty and the message carries no name.
                If Not JALDETO.DeviceValidation.DeviceValidation.CommonCheck(a_args, device) Then
                    Dim msg As String
                    msg = trans.GetEntry("DeviceValidation_DeviceCheck").Replace("[DEVICE_NAME]", device)
                    a_env.ShowMessage(msg, trans.GetEntry("DeviceValidation_DeviceCheck_Header"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                    Return False
                End If

                Return True
            Catch ex As Exception
                ' Any failure, including a Nothing argument array or a translator error, ends
                ' here: the user sees an error box and the check counts as failed.
                Dim msg As String
                msg = "An Exception occured in Function JALDETO.DeviceValidation.DeviceValidation.DeviceCheck" & ControlChars.NewLine & _
                    "Source:  " & ex.Source & ControlChars.NewLine & _
                    "Message: " & ex.Message

                a_env.ShowMessage(msg, "Exception occured in Function JALDETO.DeviceValidation.DeviceValidation.DeviceCheck", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Check if the manufacturer of the loaded device is the expected one
        ''' </summary>
        ''' <param name="a_args">it should have two integers, the 
        ''' expected and the value it had read from the device, followed by the manufacturer name</param>
        ''' <param name="a_env">the environmemt</param>
        ''' <returns>true if theid match</returns>
        ''' <remarks></remarks>
        Public Shared Function ManufacturerCheck(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean

            Try
                ' Read the strings to translate basis on the default language
                Dim trans As CJaldetoPrivateGUITranslator
                trans = New CJaldetoPrivateGUITranslator(a_env)
                trans.RunTranslation(a_env.Language)

                Dim manufacturer As String = String.Empty
                If Not JALDETO.DeviceValidation.DeviceValidation.CommonCheck(a_args, manufacturer) Then
                    Dim msg As String
                    msg = trans.GetEntry("DeviceValidation_ManufacturerCheck").Replace("[MANUFACTURER]", manufacturer)
                    ' The manufacturer name itself is used as the box caption.
                    a_env.ShowMessage(msg, manufacturer, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                    Return False
                End If

                Return True
            Catch ex As Exception
                Dim msg As String
                msg = "An Exception occured in Function JALDETO.DeviceValidation.DeviceValidation.ManufacturerCheck" & ControlChars.NewLine & _
                    "Source:  " & ex.Source & ControlChars.NewLine & _
                    "Message: " & ex.Message

                a_env.ShowMessage(msg, "Exception occured in Function JALDETO.DeviceValidation.DeviceValidation.ManufacturerCheck", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Return False
            End Try
        End Function

        Private Shared Function CommonCheck(ByVal a_args() As IFunctionArgument, ByRef name As String) As Boolean
            ' Fewer than three arguments fail without touching name.
            If a_args.Length >= 3 Then
                Dim device As Integer = a_args(0).IntValue
                Dim device_from_device As Integer = a_args(1).IntValue
                ' Name is filled before the comparison so the caller can show it on a mismatch.
                name = a_args(2).Value

                ' Only the first two IntValues are compared; for example 17 and 17 pass, while 17
                ' and 18 fail with name set from the third argument.
                If device = device_from_device Then
                    Return True
                End If
            End If
            Return False
        End Function
    End Class
End Namespace
