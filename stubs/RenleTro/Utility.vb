' Stand-in for the maker's RenleTro library (array helpers): not the real library.
Namespace RenleTro.Utility

    Public NotInheritable Class ArrayEx

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Each item formatted with Format (through IFormattable, invariant culture), joined by
        ''' Separator: {&amp;H1234US, &amp;HABUS} with "X4" and "" gives "123400AB". Nothing gives Nothing.
        ''' </summary>
        Public Shared Function AsString(Of T)(Values As T(), Format As String, Separator As String) As String
            If Values Is Nothing Then Return Nothing
            Return String.Join(Separator, Values.Select(Function(v) FormatItem(v, Format)))
        End Function

        Private Shared Function FormatItem(Value As Object, Format As String) As String
            Dim formattable As IFormattable = TryCast(Value, IFormattable)
            If formattable IsNot Nothing Then Return formattable.ToString(Format, Globalization.CultureInfo.InvariantCulture)
            Return If(Value Is Nothing, String.Empty, Value.ToString())
        End Function

        Public Shared Function IsNotNullOrEmpty(Values As Array) As Boolean
            Return Values IsNot Nothing AndAlso Values.Length > 0
        End Function

    End Class

End Namespace
