' Stand-in for the maker's RenleTro library (exception text for the log): not the real library.
Imports System.Runtime.CompilerServices

Namespace RenleTro

    Public Module ExceptionDump

        ''' <summary>
        ''' Type, message and stack trace of the exception, then of each inner exception in turn.
        ''' </summary>
        <Extension()>
        Public Function ToDump(ex As Exception) As String
            Dim sb As New System.Text.StringBuilder()
            Dim current As Exception = ex
            Do While current IsNot Nothing
                If current IsNot ex Then sb.AppendLine("--- Inner exception ---")
                sb.AppendLine(current.GetType().FullName & ": " & current.Message)
                If current.StackTrace IsNot Nothing Then sb.AppendLine(current.StackTrace)
                current = current.InnerException
            Loop
            Return sb.ToString()
        End Function

    End Module

End Namespace
