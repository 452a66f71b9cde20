' Stand-in for the maker's RenleTro library (Win32 wait results): not the real library.
Namespace RenleTro.Win32

    ''' <summary>
    ''' The values WaitForMultipleObjects returns; WAIT_TIMEOUT equals WaitHandle.WaitTimeout.
    ''' </summary>
    Public NotInheritable Class WaitConstants
        Public Const WAIT_OBJECT_0 As Integer = 0
        Public Const WAIT_ABANDONED As Integer = &H80
        Public Const WAIT_TIMEOUT As Integer = &H102

        Private Sub New()
        End Sub
    End Class

End Namespace
