' These readers stand for the program's hidden table of strings, numbers and calls, which is not
' in the source. Nothing is decoded here: each member gives its type's empty value or does
' nothing, so the lines that go through them take their default branch.
Namespace Global.Singletons

    Public NotInheritable Class ResourceStringReader
        Public Shared Function ReadString(Index As Integer) As String
            Return String.Empty
        End Function
    End Class

    Public NotInheritable Class ResourceNumberReader
        Public Shared Function ReadInt32(Index As Integer) As Integer
            Return 0
        End Function
    End Class

    Public NotInheritable Class InstanceHolder0712
        Public Shared Sub Invoke(ParamArray Args() As Object)
        End Sub
    End Class

    Public NotInheritable Class SingletonHolder0083
        Public Shared Sub Invoke(ParamArray Args() As Object)
        End Sub
    End Class

End Namespace
