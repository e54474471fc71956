' Stand-in for the AsTask extension that .NET on Windows gives WinRT's async actions; the stand-in's
' async members already return Tasks.
Imports System.Runtime.CompilerServices

Namespace System
    Public Module WindowsRuntimeSystemExtensions
        <Extension>
        Public Function AsTask(operation As Task) As Task
            Return operation
        End Function
    End Module
End Namespace
