Imports MIDETRA.DTM.PrivateFunctions

Namespace Methods
    ''' <summary>
    ''' The measured values of a measured-value screen. The screen's first argument is followed
    ''' by one block of VALUE_BLOCK_SIZE arguments per measured value, in the order of the views:
    ''' display option (the kind of view), value, lower and upper range value, unit, status and two
    ''' more that the views do not show.
    ''' </summary>
    Public Class CMeasuredValuesBusiness

        Public Const VALUE_BLOCK_SIZE As Integer = 8
        Public Const DISPLAY_OPTION As Integer = 0

        Private m_Args() As IFunctionArgument
        Private m_MeasuredValues As New List(Of IFunctionArgument())

        Public Sub New(ByVal a_args() As IFunctionArgument)
            SetArguments(a_args)
        End Sub

        ''' <summary>
        ''' Takes the arguments anew, e.g. those that the DTM handed over.
        ''' </summary>
        Public Sub SetArguments(ByVal a_args() As IFunctionArgument)
            m_Args = a_args
            m_MeasuredValues.Clear()
            For first As Integer = 1 To a_args.Length - VALUE_BLOCK_SIZE Step VALUE_BLOCK_SIZE
                Dim block(VALUE_BLOCK_SIZE - 1) As IFunctionArgument
                Array.Copy(a_args, first, block, 0, VALUE_BLOCK_SIZE)
                m_MeasuredValues.Add(block)
            Next
        End Sub

        ''' <summary>
        ''' The arguments of each measured value.
        ''' </summary>
        Public ReadOnly Property MeasuredValues() As List(Of IFunctionArgument())
            Get
                Return m_MeasuredValues
            End Get
        End Property

        ''' <summary>
        ''' All arguments, to be read from the device.
        ''' </summary>
        Public ReadOnly Property Arguments() As IFunctionArgument()
            Get
                Return m_Args
            End Get
        End Property
    End Class
End Namespace
