' Declares a one-argument delegate; SystemInformationSummary uses it for value formatters.
Option Strict On
Option Explicit On

Friend Delegate Function Func(Of T, TResult)(ByVal arg As T) As TResult
