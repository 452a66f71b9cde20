' Stand-in for the maker's RenleTro library (the AWC96 tag id this program prints): not the real library.
'
' AWC96 layout: 96 bits, most significant bit first, written as 24 hex digits.
'   bits 95-88  Header        8 bits, always &HAC (no GS1 EPC header uses it); TryDecode rejects any other.
'   bits 87-85  FilterValue   3 bits (0-7).
'   bits 84-78  ProcessCode   7 bits (0-127).
'   bits 77-20  ItemNumber   58 bits: up to 11 characters of 0-9, A-Z, '-' and the space as a bijective
'                            base-38 number (the characters count 1 to 38 in that order, the first
'                            character is the most significant), so every text of 0 to 11 characters
'                            has its own value; the largest, 11 spaces, is below 2^58. The space is
'                            there because the program pads its item numbers on the left with spaces
'                            to 11 characters: a padded number is encoded and read back unchanged.
'   bits 19-4   SerialNumber 16 bits.
'   bits  3-2   Shift         2 bits (0-3).
'   bits  1-0   Station       only the low 2 bits of the station id (Station And 3).
' Manufacturer, Plant and ShiftStart have no bits left. A tag made by CreateTag keeps every value it
' was given; a tag read back by TryDecode gives Station And 3, Manufacturer 0, Plant 0 and ShiftStart
' Date.MinValue. CreateTag throws ArgumentException for an item number that is too long or holds
' another character, and ArgumentOutOfRangeException for a filter, process code or shift too large
' for its bits.
Namespace RenleTro.CabineTRACK.AWC

    Public Class AWC96
        Inherits Global.RenleTro.RFID.ThingMagic.TDS.EPCEncoding

        Public Enum FilterValues
            NONE = 0
            Item = 1
            Carton = 2
            Pallet = 3
            Component = 4
        End Enum

        Public Enum ProcessCodes
            NONE = 0
            RFIDLabel = 74
        End Enum

        Private Const Header As Byte = &HAC
        Private Const ItemAlphabet As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ- "
        Private Const ItemMaxLength As Integer = 11

        Public ReadOnly Property FilterValue As FilterValues
        Public ReadOnly Property ProcessCode As ProcessCodes
        Public ReadOnly Property ItemNumber As String
        Public ReadOnly Property Manufacturer As Byte
        Public ReadOnly Property Plant As Byte
        Public ReadOnly Property Station As Byte
        Public ReadOnly Property ShiftStart As Date
        Public ReadOnly Property Shift As Byte
        Public ReadOnly Property SerialNumber As UShort

        Private Sub New(Hex As String, Filter As FilterValues, ProcessCode As ProcessCodes, ItemNumber As String, Manufacturer As Byte, Plant As Byte, Station As Byte, ShiftStart As Date, Shift As Byte, SerialNumber As UShort)
            MyBase.New(Hex)
            Me.FilterValue = Filter
            Me.ProcessCode = ProcessCode
            Me.ItemNumber = ItemNumber
            Me.Manufacturer = Manufacturer
            Me.Plant = Plant
            Me.Station = Station
            Me.ShiftStart = ShiftStart
            Me.Shift = Shift
            Me.SerialNumber = SerialNumber
        End Sub

        ''' <summary>
        ''' ShiftStart is an OLE Automation date (Date.ToOADate).
        ''' </summary>
        Public Shared Function CreateTag(Filter As FilterValues, ProcessCode As ProcessCodes, ItemNumber As String, Manufacturer As Byte, Plant As Byte, Station As Byte, ShiftStart As Double, Shift As Byte, SerialNumber As UShort) As AWC96
            If Filter < 0 OrElse Filter > 7 Then Throw New ArgumentOutOfRangeException(NameOf(Filter), Filter, "The filter value must fit 3 bits (0-7).")
            If ProcessCode < 0 OrElse ProcessCode > 127 Then Throw New ArgumentOutOfRangeException(NameOf(ProcessCode), ProcessCode, "The process code must fit 7 bits (0-127).")
            If Shift > 3 Then Throw New ArgumentOutOfRangeException(NameOf(Shift), Shift, "The shift must fit 2 bits (0-3).")

            Dim bits(11) As Byte
            Dim position As Integer = 0
            PutBits(bits, position, Header, 8)
            PutBits(bits, position, CULng(Filter), 3)
            PutBits(bits, position, CULng(ProcessCode), 7)
            PutBits(bits, position, EncodeItemNumber(ItemNumber), 58)
            PutBits(bits, position, SerialNumber, 16)
            PutBits(bits, position, Shift, 2)
            PutBits(bits, position, Station And 3UL, 2)

            Dim hex As String = String.Concat(bits.Select(Function(b) b.ToString("X2")))
            Return New AWC96(hex, Filter, ProcessCode, ItemNumber, Manufacturer, Plant, Station, Date.FromOADate(ShiftStart), Shift, SerialNumber)
        End Function

        ''' <summary>
        ''' Nothing when Hex is not an AWC96 EPC: not 24 hex digits, another header, or an item
        ''' number field that holds no item number.
        ''' </summary>
        Public Shared Function TryDecode(Hex As String) As AWC96
            If Hex Is Nothing Then Return Nothing
            Dim text As String = Hex.Trim()
            If text.Length <> 24 OrElse Not text.All(Function(c) Uri.IsHexDigit(c)) Then Return Nothing

            Dim bits(11) As Byte
            For i As Integer = 0 To 11
                bits(i) = Convert.ToByte(text.Substring(i * 2, 2), 16)
            Next
            If bits(0) <> Header Then Return Nothing

            Dim position As Integer = 8
            Dim filter As FilterValues = CType(GetBits(bits, position, 3), FilterValues)
            Dim processCode As ProcessCodes = CType(GetBits(bits, position, 7), ProcessCodes)
            Dim itemNumber As String = DecodeItemNumber(GetBits(bits, position, 58))
            If itemNumber Is Nothing Then Return Nothing
            Dim serialNumber As UShort = CUShort(GetBits(bits, position, 16))
            Dim shift As Byte = CByte(GetBits(bits, position, 2))
            Dim station As Byte = CByte(GetBits(bits, position, 2))

            Return New AWC96(text, filter, processCode, itemNumber, 0, 0, station, Date.MinValue, shift, serialNumber)
        End Function

        Private Shared Function EncodeItemNumber(ItemNumber As String) As ULong
            If ItemNumber Is Nothing OrElse ItemNumber.Length > ItemMaxLength Then
                Throw New ArgumentException("The item number must have at most 11 characters.", NameOf(ItemNumber))
            End If

            Dim value As ULong = 0
            For Each c As Char In ItemNumber
                Dim digit As Integer = ItemAlphabet.IndexOf(c)
                If digit < 0 Then Throw New ArgumentException("The item number may hold only 0-9, A-Z, '-' and the space: """ & ItemNumber & """.", NameOf(ItemNumber))
                value = value * 38UL + CULng(digit + 1)
            Next
            Return value
        End Function

        ''' <summary>
        ''' Nothing when the value stands for more than 11 characters.
        ''' </summary>
        Private Shared Function DecodeItemNumber(Value As ULong) As String
            Dim text As New System.Text.StringBuilder()
            Do While Value > 0
                If text.Length = ItemMaxLength Then Return Nothing
                text.Insert(0, ItemAlphabet(CInt((Value - 1UL) Mod 38UL)))
                Value = (Value - 1UL) \ 38UL
            Loop
            Return text.ToString()
        End Function

        Private Shared Sub PutBits(Bits As Byte(), ByRef Position As Integer, Value As ULong, Count As Integer)
            For i As Integer = Count - 1 To 0 Step -1
                If ((Value >> i) And 1UL) <> 0 Then Bits(Position \ 8) = Bits(Position \ 8) Or CByte(&H80 >> (Position Mod 8))
                Position += 1
            Next
        End Sub

        Private Shared Function GetBits(Bits As Byte(), ByRef Position As Integer, Count As Integer) As ULong
            Dim value As ULong = 0
            For i As Integer = 1 To Count
                value = (value << 1) Or CULng((Bits(Position \ 8) >> (7 - Position Mod 8)) And 1)
                Position += 1
            Next
            Return value
        End Function

    End Class

End Namespace
