' Stand-in for the maker's RenleTro library (EPC Tag Data Standard types): not the real library.
Namespace RenleTro.RFID.ThingMagic.TDS

    ''' <summary>
    ''' The EPC memory of a tag as words, as the reader returns it.
    ''' </summary>
    Public Class EPCMemory
        Public ReadOnly Words As UShort()

        Public Sub New(Words As UShort())
            Me.Words = Words
        End Sub

        Public Function ToHex() As String
            Return String.Concat(Words.Select(Function(w) w.ToString("X4")))
        End Function
    End Class

    ''' <summary>
    ''' An EPC in hex. Decode gives the AWC96 encoding where the EPC is one, else this plain form.
    ''' </summary>
    Public Class EPCEncoding
        Public ReadOnly Property Hex As String

        Public Sub New(Hex As String)
            Me.Hex = Hex.Trim().ToUpperInvariant()
        End Sub

        Public Shared Function Decode(Hex As String) As EPCEncoding
            Dim awc As EPCEncoding = Global.RenleTro.CabineTRACK.AWC.AWC96.TryDecode(Hex)
            Return If(awc, New EPCEncoding(Hex))
        End Function

        Public Shared Function Decode(Tag As EPCMemory) As EPCEncoding
            Return Decode(Tag.ToHex())
        End Function

        Public Overrides Function ToString() As String
            Return Hex
        End Function

        ' Widening: with a narrowing one, String.Compare(Tag.EpcData, Text, True) finds no single overload.
        Public Shared Widening Operator CType(Value As EPCEncoding) As String
            Return If(Value Is Nothing, Nothing, Value.Hex)
        End Operator
    End Class

End Namespace
