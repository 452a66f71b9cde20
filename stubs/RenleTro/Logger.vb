' Stand-in for the maker's RenleTro library (application log): not the real library.
Namespace RenleTro

    ''' <summary>
    ''' Appends one timestamped line per call to LogFile.
    ''' </summary>
    Public Class Logger

        Public Enum LogLevel
            [Error]
            ErrorMessage
            Exception
            Normal
            Information
            Informational
            InfoMessage
            Verbose
            Debug
            DebugMessage
        End Enum

        Private Shared ReadOnly mSync As New Object()
        Private Shared mLogFile As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RenleTro.log")

        Public Shared Property LogFile As String
            Get
                SyncLock mSync
                    Return mLogFile
                End SyncLock
            End Get
            Set(value As String)
                SyncLock mSync
                    mLogFile = value
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Format is filled with Args by String.Format; a format that String.Format rejects, or
        ''' one given without Args, is written as is.
        ''' </summary>
        Public Shared Sub Log(Level As LogLevel, Format As String, ParamArray Args() As Object)
            Dim text As String = If(Format, String.Empty)
            If Args IsNot Nothing AndAlso Args.Length > 0 Then
                Try
                    text = String.Format(text, Args)
                Catch ex As FormatException
                    text = If(Format, String.Empty)
                End Try
            End If

            Dim line As String = String.Format("{0:yyyy-MM-dd HH:mm:ss.fff} [{1}] {2}{3}", Date.Now, Level, text, Environment.NewLine)
            SyncLock mSync
                Try
                    System.IO.File.AppendAllText(mLogFile, line)
                Catch ex As Exception When TypeOf ex Is System.IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException
                    ' A log that can't be written is skipped, so logging never breaks the caller.
                End Try
            End SyncLock
        End Sub

    End Class

End Namespace
