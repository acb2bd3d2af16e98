Option Strict On
Option Explicit On 

Imports MIDETRA.DTM.PrivateFunctions
Namespace GUI
    ''' <summary>
    ''' Defines delegates for notification of callback
    ''' </summary>
    ''' <remarks>
    ''' Concerning async reading and writing of functions.
    ''' When a callback is invoked at the end of executing an async function, the function can
    ''' call a delegate to notify the calling environment that the async function has been completed or failed.
    ''' </remarks>
    <CLSCompliant(False)> Public Class CDelegates
        ''' <summary>
        ''' Delegate to notify that the asynchronous operation completed.
        ''' </summary>
        ''' <param name="a_Result">Result of asynchronous operation.</param>
        Public Delegate Sub OperationCompleted(ByVal a_Result As AsyncOperationResult)

        ''' <summary>
        ''' delegate to notify an MideTraFunctionGui to update its content
        ''' </summary>
        ''' <param name="a_args">parameter list (must at least contain two string parameters)
        ''' The first parameter is the name of the list to update
        ''' The second parameter is the value to add</param>
        Public Delegate Sub UpdateDataCall(ByVal a_args As IFunctionArgument(), ByVal a_env As IAppEnvironment)
        ''' <summary>
        ''' This delegate might be called later on, containing data to insert into the response model
        ''' </summary>
        Delegate Sub AsyncReadEventCall(ByVal a_args As IReadItemEventArgs)
        ''' <summary>
        ''' This delegate might be called later on, containing data to insert into the response model
        ''' </summary>
        Delegate Sub AsyncWriteErrorEventCall(ByVal a_args As ICommunicationItemEventArgs)

        ''' <summary>
        ''' Delegate to test if all communications to and from the device completed.
        ''' </summary>
        Public Delegate Function CheckReadWriteCompleted() As Boolean
    End Class
End Namespace
