' Shared helpers for private functions: lookups over argument lists and string tables, a bit test,
' and decoding of byte buffers into 16- and 32-bit numbers with optional byte-order reversal. Each
' decoder copies a fixed-size slice with GetSubArray, reverses it when asked, and reads it with
' BitConverter, so without reversal the result follows the machine's byte order.
' CUnitConversionWithTrackingVelocity splits one argument list at marker values into a length list
' and a velocity list, and may set the velocity unit from the length unit. It then passes both
' lists to two JALDETO conversion routines, length first.
Option Strict On

Imports MIDETRA.DTM.PrivateFunctions

Namespace PrFunc_ha45B900

#Region "SimpleHelpFunctions"
    Public Class SimpleHelpFunctions

        ''' <summary>
        ''' Returns the first index whose Value equals ParamValue, or -2 when none does. For
        ''' example, the values {"A","B","B"} with "B" give 1.
        ''' </summary>
        Public Shared Function ArgIndex(ByVal a_args() As IFunctionArgument, ByVal ParamValue As String) As Integer
            Dim i As Integer
            For i = 0 To a_args.Length - 1
                If a_args(i).Value = ParamValue Then
                    Return i
                End If
            Next
            Return -2
        End Function

        ''' <summary>
        ''' Copies the first argument's Value into the second, and any count other than exactly two
        ''' throws.
        ''' </summary>
        Public Shared Sub CopyParameterValue(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            If a_args.Length = 2 Then
                a_args(1).Value = a_args(0).Value
            Else
                Throw New System.Exception("Private Functions: CopyParameterValue, The argument lengts must be 2, but the length is: " + a_args.Length.ToString())
            End If
        End Sub


        ''' <summary>
        ''' Positions count from 1 for the lowest bit, so bitpos 3 tests mask 4: arg 5 (binary 101)
        ''' gives True and arg 3 gives False. Positions outside 1..32 return False instead of
        ''' throwing.
        ''' </summary>
        Public Shared Function Is_Bit_Set(ByVal arg As Integer, ByVal bitpos As Integer) As Boolean
            If bitpos > 32 Or bitpos < 1 Then
                Return False
            Else
                ' At bitpos 32 the mask is the sign bit, Integer.MinValue, and the And test still
                ' works for negative args.
                Dim mask As Integer = 1 << (bitpos - 1)
                If (arg And mask) = mask Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Every row is scanned without stopping early, so the last row whose cell in a_ColumnIndex
        ''' matches is returned, and -1 means no match.
        ''' </summary>
        Public Shared Function findRowIndex(ByVal a_UnitTable(,) As String, _
                                                              ByVal a_ColumnIndex As Integer, _
                                                              ByVal a_Value As String) As Integer
            Dim row As Integer = -1

            For i As Integer = 0 To a_UnitTable.GetUpperBound(0)
                If a_UnitTable(i, a_ColumnIndex) = a_Value Then
                    row = i
                End If
            Next
            Return row
        End Function

        ''' <summary>
        ''' Row 0 holds the column names. As in findRowIndex, the last matching column is returned,
        ''' or -1 if none matches.
        ''' </summary>
        Public Shared Function indexOfColumn(ByVal a_UnitTable(,) As String, _
                                                    ByVal a_ColumnName As String) As Integer
            Dim column As Integer = -1

            For i As Integer = 0 To a_UnitTable.GetUpperBound(1)
                If a_UnitTable(0, i) = a_ColumnName Then
                    column = i
                End If
            Next
            Return column
        End Function

        ''' <summary>
        ''' The column is found by its header name and then a_Row is read directly, so row 0 returns
        ''' the header itself.
        ''' </summary>
        Public Shared Function getItem(ByVal a_UnitTable(,) As String, _
                       ByVal a_ColumnName As String, _
                       ByVal a_Row As Integer) As String
            Dim col As Integer
            col = indexOfColumn(a_UnitTable, a_ColumnName)
            Return a_UnitTable(a_Row, col)
        End Function

        ''' <summary>
        ''' Copies a_Length bytes starting at a_Position, and the whole range must lie inside
        ''' a_Array or the array access throws.
        ''' </summary>
        Public Shared Function GetSubArray(ByRef a_Array() As Byte, ByVal a_Position As Integer, ByVal a_Length As Integer) As Byte()
            Dim i As Integer
            Dim result() As Byte
            ReDim result(a_Length - 1)
            For i = 0 To a_Length - 1
                result(i) = a_Array(a_Position + i)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Reads 4 bytes as an IEEE single. a_ReverseByteOrder flips the slice first, for example
        ''' to read big-endian data on a little-endian machine.
        ''' </summary>
        Public Shared Function PartialByteArrayToSingle(ByRef a_ByteArray() As Byte, ByVal a_StartPosition As Integer, ByVal a_ReverseByteOrder As Boolean) As Single
            Dim PartialArray() As Byte
            Dim result As Single
            PartialArray = GetSubArray(a_ByteArray, a_StartPosition, 4)
            If a_ReverseByteOrder Then
                Array.Reverse(PartialArray)
            End If
            result = BitConverter.ToSingle(PartialArray, 0)
            Return result
        End Function

        ''' <summary>
        ''' This is the same 2-byte read as PartialByteArrayToUnsigned16, widened to Integer. On a
        ''' little-endian machine the bytes {&amp;H01,&amp;H02} give 513, or 258 when reversed.
        ''' </summary>
        Public Shared Function PartialByteArrayToUnsigned16AsInteger(ByRef a_ByteArray() As Byte, ByVal a_StartPosition As Integer, ByVal a_ReverseByteOrder As Boolean) As Integer
            Dim PartialArray() As Byte
            Dim result As Integer
            PartialArray = GetSubArray(a_ByteArray, a_StartPosition, 2)
            If a_ReverseByteOrder Then
                Array.Reverse(PartialArray)
            End If
            result = BitConverter.ToUInt16(PartialArray, 0)
            Return result
        End Function

        Public Shared Function PartialByteArrayToUnsigned16(ByRef a_ByteArray() As Byte, ByVal a_StartPosition As Integer, ByVal a_ReverseByteOrder As Boolean) As UInt16
            Dim PartialArray() As Byte
            Dim result As UInt16
            PartialArray = GetSubArray(a_ByteArray, a_StartPosition, 2)
            If a_ReverseByteOrder Then
                Array.Reverse(PartialArray)
            End If
            result = BitConverter.ToUInt16(PartialArray, 0)
            Return result
        End Function

        ''' <summary>
        ''' The result is widened to Long so that values above Integer.MaxValue stay positive, for
        ''' example four &amp;HFF bytes give 4294967295.
        ''' </summary>
        Public Shared Function PartialByteArrayToUnsignedIntegerAsLong(ByRef a_ByteArray() As Byte, ByVal a_StartPosition As Integer, ByVal a_ReverseByteOrder As Boolean) As Long
            Dim PartialArray() As Byte
            Dim result As Long
            PartialArray = GetSubArray(a_ByteArray, a_StartPosition, 4)
            If a_ReverseByteOrder Then
                Array.Reverse(PartialArray)
            End If
            result = BitConverter.ToUInt32(PartialArray, 0)
            Return result
        End Function

        Public Shared Function FullByteArrayToUnsigned16(ByRef a_ByteArray() As Byte, ByVal a_StartPosition As Integer, ByVal a_ReverseByteOrder As Boolean) As UInt16()
            Dim a As Integer = 0
            ' One element is produced for every 2 bytes from a_StartPosition on. A 10-byte array
            ' read from position 2 gives an upper bound of CInt(8 / 2) - 1 = 3, so 4 values.
            Dim result(CInt((a_ByteArray.Length - a_StartPosition) / 2) - 1) As UInt16
            For i As Integer = a_StartPosition To a_ByteArray.Length - 1 Step 2
                result(a) = PartialByteArrayToUnsigned16(a_ByteArray, i, a_ReverseByteOrder)
                a += 1
            Next
            Return result
        End Function

        Public Shared Function FullByteArrayToUsignedIntegerAsLongArray(ByRef a_ByteArray() As Byte, ByVal a_StartIndex As Integer, ByVal a_ReverseByteOrder As Boolean) As Long()
            Dim a As Integer = 0
            ' Same layout with 4-byte steps, so 12 bytes read from index 4 give an upper bound of
            ' 1, so 2 values.
            Dim result(CInt((a_ByteArray.Length - a_StartIndex) / 4) - 1) As Long
            For i As Integer = a_StartIndex To a_ByteArray.Length - 1 Step 4
                Dim PartialArry() As Byte = SimpleHelpFunctions.GetSubArray(a_ByteArray, i, 4)
                If (a_ReverseByteOrder) Then
                    Array.Reverse(PartialArry)
                End If
                Dim PartialResult As Long = BitConverter.ToUInt32(PartialArry, 0)
                result(a) = PartialResult
                a += 1
            Next
            Return result
        End Function

    End Class
#End Region

#Region "CUnitConversionWithTrackingVelocity"
    Public Class CUnitConversionWithTrackingVelocity

        ''' <summary>
        ''' The length list is converted first with the factor/offset routine. If that returns
        ''' False, the velocity list is not converted and False is returned.
        ''' </summary>
        Public Shared Function DoSimpleUnitConversionWithVelocity(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean

            Dim args_Length() As IFunctionArgument = Nothing
            Dim args_Velocity() As IFunctionArgument = Nothing
            PrepareUnitLists(a_args, args_Length, args_Velocity)

            If (False = JALDETO.Conversion.CUnitConversionFactorOffset.DoUnitConversion(args_Length, a_env)) Then
                Return False
            End If

            Return JALDETO.Conversion.CUnitConversion.DoUnitConversion(args_Velocity, a_env)
        End Function

        ''' <summary>
        ''' Follows DoSimpleUnitConversionWithVelocity but calls the after-upload routines, in the
        ''' same length-then-velocity order.
        ''' </summary>
        Public Shared Function DoSimpleUnitConversionAfterUploadWithVelocity(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean

            Dim args_Length() As IFunctionArgument = Nothing
            Dim args_Velocity() As IFunctionArgument = Nothing
            PrepareUnitLists(a_args, args_Length, args_Velocity)

            If (False = JALDETO.Conversion.CUnitConversionFactorOffset.DoUnitConversionAfterUpload(args_Length, a_env)) Then
                Return False
            End If

            Return JALDETO.Conversion.CUnitConversion.DoUnitConversionAfterUpload(args_Velocity, a_env)
        End Function

        ''' <summary>
        ''' a_args must contain a LENGTH_END value followed later by VELOCITY_END. If either is
        ''' missing, the loop runs past the end of the array and throws. For {L0, L1, LENGTH_END,
        ''' V0, V1, VELOCITY_END} the length list is {L0, L1} and the velocity list is {V0, V1}, and
        ''' neither list contains the markers.
        ''' </summary>
        Private Shared Sub PrepareUnitLists(ByVal a_args() As IFunctionArgument, ByRef args_Length() As IFunctionArgument, ByRef args_Velocity() As IFunctionArgument)
            Dim index As Integer = 0
            Dim start_length As Integer = index
            While (a_args(index).Value <> "LENGTH_END")
                ' ReDim Preserve grows the ByRef arrays one slot per element, starting from
                ' Nothing.
                ReDim Preserve args_Length(index)
                args_Length(index) = a_args(index)
                index += 1
            End While
            ' Steps past the LENGTH_END marker itself.
            index += 1
            Dim start_velocity As Integer = index
            While (a_args(index).Value <> "VELOCITY_END")
                ReDim Preserve args_Velocity(index - start_velocity)
                args_Velocity(index - start_velocity) = a_args(index)
                index += 1
            End While

            ' start_length is always 0, so this reads the second length argument and may overwrite
            ' the second velocity argument, which means both lists need at least two entries.
            ' Codes that are not listed, including 17710, leave the velocity argument unchanged.
            Select Case (args_Length(start_length + 1).IntValue)
                Case 17709, 17712, 17713, 17913
                    args_Velocity(1).IntValue = 17400

                Case 17708, 17711
                    args_Velocity(1).IntValue = 17268

                Case 17710
                    Exit Select

                Case Else
                    Exit Select
            End Select
        End Sub

    End Class
#End Region

End Namespace
