' Stand-in for the maker's RenleTro library (ThingMagic Mercury reader): not the real library.
' The reader's port name is the path of a text file standing for the reader's field: one tag EPC
' in hex per line, blank lines ignored.
Namespace RenleTro.RFID.ThingMagic

    Public Enum Antennas
        Antenna1 = 1
    End Enum

    Public Enum RegionCodes
        NorthAmerica = 1
    End Enum

    Public Enum ReaderConfigCode
        Antenna
        MaxRssi
    End Enum

    Public Enum ProtocolValue
        Gen2 = 5
    End Enum

    <Flags>
    Public Enum MetaDataFlags
        All = &HFF
    End Enum

    Public Enum AntennaSelection
        SetAntenna
    End Enum

    Public Enum SelectContents
        MatchEpcSelect
        MatchEpcDeSelect
    End Enum

    ''' <summary>
    ''' Selects tags whose EPC memory, from bit BitPointer (the EPC itself starts at bit &amp;H20),
    ''' matches the first BitLength bits of Mask; MatchEpcDeSelect selects the tags that don't.
    ''' </summary>
    Public Class SelectFilter
        Public ReadOnly Contents As SelectContents
        Public ReadOnly Invert As Boolean
        Public ReadOnly Truncate As Boolean
        Public ReadOnly BitPointer As UInteger
        Public ReadOnly BitLength As UShort
        Public ReadOnly Mask As Byte()

        Public Sub New(Contents As SelectContents, Invert As Boolean, Truncate As Boolean, BitPointer As UInteger, BitLength As UShort, Mask As Byte())
            Me.Contents = Contents
            Me.Invert = Invert
            Me.Truncate = Truncate
            Me.BitPointer = BitPointer
            Me.BitLength = BitLength
            Me.Mask = Mask
        End Sub

        Friend Function Matches(Epc As Byte()) As Boolean
            ' Only pointers from &H20 are compared, so a mask that starts in the CRC or PC bits
            ' never matches here, while a Gen2 Select compares those bits too; Truncate, which in
            ' Gen2 makes tags reply with only the EPC bits after the mask, is kept but not used.
            Dim Start As Integer = CInt(BitPointer) - &H20
            Dim Match As Boolean = Start >= 0 AndAlso Start + BitLength <= Epc.Length * 8 AndAlso BitLength <= Mask.Length * 8

            For i As Integer = 0 To BitLength - 1
                If Not Match Then Exit For
                Match = GetBit(Epc, Start + i) = GetBit(Mask, i)
            Next

            Return Match Xor Invert Xor Contents = SelectContents.MatchEpcDeSelect
        End Function

        Private Shared Function GetBit(Data As Byte(), Index As Integer) As Boolean
            Return (Data(Index \ 8) And (&H80 >> (Index Mod 8))) <> 0
        End Function
    End Class

    ''' <summary>
    ''' What the reader reported about itself on connecting.
    ''' </summary>
    Public Class ReaderInformation
    End Class

    Public Module ReaderErrors
        Friend Const ERR_NO_TAGS_FOUND As UShort = &H400
        Friend Const ERR_KILL_REFUSED As UShort = &H406
        Friend Const ERR_NOT_CONNECTED As UShort = &HFFFF

        Public Function Error2String(Code As UShort) As String
            Select Case Code
                Case 0
                    Return "No error"
                Case ERR_NO_TAGS_FOUND
                    Return "No tags found"
                Case ERR_NOT_CONNECTED
                    Return "Reader not connected"
                Case Else
                    Return String.Format("Reader error 0x{0:X4}", Code)
            End Select
        End Function
    End Module

    ''' <summary>
    ''' The reader. Connect succeeds while the field file exists; reads list the tags in it, a kill
    ''' removes the tag's line, and words written to a tag are kept for later reads.
    ''' </summary>
    Public Class MercuryComm
        Private Const MIN_TX_POWER_DBM As Double = 5.0
        Private Const MAX_TX_POWER_DBM As Double = 30.0
        Private Const AMBIENT_TEMPERATURE_C As Byte = 25
        ' Words of a memory bank not written yet (the Reserved bank: kill and access passwords).
        Private Const BANK_WORDS As Integer = 4

        ' Memory written to tags, by field file, EPC and bank. A tag keeps it whichever reader reads it.
        Private Shared ReadOnly TagMemory As New Dictionary(Of String, UShort())(StringComparer.OrdinalIgnoreCase)

        Private mPort As String
        Private mConnected As Boolean
        Private mBaudRate As Integer
        Private mLastRead As New List(Of C1G2.RFIDTag)
        Private mRegion As RegionCodes = RegionCodes.NorthAmerica
        Private mPowerLimit_cdBm As UShort = UShort.MaxValue
        Private mReadTxPower_cdBm As UShort
        Private mWriteTxPower_cdBm As UShort
        Private mTxAntenna As Antennas
        Private mRxAntenna As Antennas
        Private ReadOnly mReaderConfig As New Dictionary(Of ReaderConfigCode, Byte)
        Private ReadOnly mGen2Parameters As New Dictionary(Of String, Byte?)

        Public ReadOnly Property Info As ReaderInformation
        Public ReadOnly Property LastReaderErrorCode As UShort

        Public ReadOnly Property IsConnected As Boolean
            Get
                If mConnected AndAlso Not System.IO.File.Exists(mPort) Then mConnected = False
                Return mConnected
            End Get
        End Property

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return IsConnected
            End Get
        End Property

        Public ReadOnly Property Id As String
            Get
                Return If(IsConnected, mPort, Nothing)
            End Get
        End Property

        Public ReadOnly Property MinTxPower_dBm As Double
            Get
                Return If(IsConnected, MIN_TX_POWER_DBM, 0)
            End Get
        End Property

        Public ReadOnly Property MaxTxPower_dBm As Double
            Get
                Return If(IsConnected, Math.Min(MAX_TX_POWER_DBM, mPowerLimit_cdBm / 100), 0)
            End Get
        End Property

        Public Sub Connect(Port As String)
            Connect(Port, 9600)
        End Sub

        Public Sub Connect(Port As String, BaudRate As Integer)
            Disconnect()
            mPort = Port
            mBaudRate = BaudRate
            mConnected = Not String.IsNullOrEmpty(Port) AndAlso System.IO.File.Exists(Port)
            If mConnected Then _Info = New ReaderInformation()
        End Sub

        ''' <summary>
        ''' The device's serial number names the field file.
        ''' </summary>
        Public Sub Connect(Connection As Global.RenleTro.FTDI.FTDIUSBConnection)
            Connect(Connection.SerialNumber)
        End Sub

        Public Sub Disconnect()
            mConnected = False
            mLastRead = New List(Of C1G2.RFIDTag)
        End Sub

        Public Function CheckConnection() As Boolean
            Return Ready()
        End Function

        Public Function SetBaudRate(BaudRate As Integer) As Boolean
            If Not Ready() Then Return False
            mBaudRate = BaudRate
            Return True
        End Function

        Public Function GetSupportedRegion(ByRef Region As RegionCodes) As Boolean
            If Not Ready() Then Return False
            Region = mRegion
            Return True
        End Function

        Public Function SetRegion(Region As RegionCodes) As Boolean
            If Not Ready() Then Return False
            mRegion = Region
            Return True
        End Function

        Public Function SetPowerLimits(Limit_cdBm As UShort) As Boolean
            If Not Ready() Then Return False
            mPowerLimit_cdBm = Limit_cdBm
            Return True
        End Function

        Public Function SendReaderConfiguration(Code As ReaderConfigCode, Value As Byte) As Boolean
            If Not Ready() Then Return False
            mReaderConfig(Code) = Value
            Return True
        End Function

        Public Function SetReadTxPower(Power_cdBm As UShort) As Boolean
            If Not Ready() Then Return False
            mReadTxPower_cdBm = Power_cdBm
            Return True
        End Function

        Public Function SetWriteTxPower(Power_cdBm As UShort) As Boolean
            If Not Ready() Then Return False
            mWriteTxPower_cdBm = Power_cdBm
            Return True
        End Function

        Public Function SetAntenna(TxAntenna As Antennas, RxAntenna As Antennas) As Boolean
            If Not Ready() Then Return False
            mTxAntenna = TxAntenna
            mRxAntenna = RxAntenna
            Return True
        End Function

        Public Function SendSingleGen2Parameter(Protocol As ProtocolValue, Parameter As Byte, SubParameter As Byte?, Value As Byte?) As Boolean
            If Not Ready() Then Return False
            mGen2Parameters(String.Format("{0}:{1}:{2}", Protocol, Parameter, SubParameter)) = Value
            Return True
        End Function

        Public Function GetTemp(ByRef Temperature_C As Byte) As Boolean
            If Not Ready() Then Return False
            ' Always reports a fixed 25 °C here; a real reader reports the temperature it
            ' measures.
            Temperature_C = AMBIENT_TEMPERATURE_C
            Return True
        End Function

        ''' <summary>
        ''' Reads the field. The tags read are fetched with GetTagReadData.
        ''' </summary>
        Public Function ReaderService(Timeout_ms As UShort, ByRef TagCount As Byte) As Boolean
            TagCount = 0
            If Not ReadField(mLastRead) Then Return False
            TagCount = CByte(Math.Min(mLastRead.Count, Byte.MaxValue))
            Return True
        End Function

        ''' <summary>
        ''' Reads the field and, of each tag, the bank from WordAddress to its end into TagData.
        ''' Fails with ERR_NO_TAGS_FOUND when the field is empty.
        ''' </summary>
        Public Function SingleGen2Read(Selection As AntennaSelection, Bank As C1G2.MemoryBank, WordAddress As UInteger, RetryCount As Byte, Timeout_ms As UShort, ByRef TagCount As Byte) As Boolean
            TagCount = 0
            If Not ReadField(mLastRead) Then Return False

            If mLastRead.Count = 0 Then
                _LastReaderErrorCode = ERR_NO_TAGS_FOUND
                Return False
            End If

            For Each Tag As C1G2.RFIDTag In mLastRead
                Tag.TagData = GetMemory(Tag.EPCString, Bank).Skip(CInt(WordAddress)).ToArray()
            Next

            TagCount = CByte(Math.Min(mLastRead.Count, Byte.MaxValue))
            Return True
        End Function

        Public Function GetTagReadData(Flags As MetaDataFlags, ByRef Tags As List(Of C1G2.RFIDTag)) As Boolean
            Tags = mLastRead
            mLastRead = New List(Of C1G2.RFIDTag)
            Return Ready()
        End Function

        Public Function GetTagsRemaining(ByRef Remaining As Integer) As Boolean
            Remaining = mLastRead.Count
            Return True
        End Function

        Public Function WriteTagData(AccessPassword As UInteger, Bank As C1G2.MemoryBank, WordAddress As UInteger, Filter As SelectFilter, Data As UShort(), Timeout_ms As UShort) As Boolean
            Dim Selected As List(Of C1G2.RFIDTag) = Nothing
            If Not SelectTags(Filter, Selected) Then Return False

            SyncLock TagMemory
                For Each Tag As C1G2.RFIDTag In Selected
                    Dim Words As UShort() = GetMemory(Tag.EPCString, Bank)
                    If Words.Length < WordAddress + Data.Length Then Array.Resize(Words, CInt(WordAddress) + Data.Length)
                    Array.Copy(Data, 0, Words, CInt(WordAddress), Data.Length)
                    TagMemory(MemoryKey(Tag.EPCString, Bank)) = Words
                Next
            End SyncLock

            Return True
        End Function

        ''' <summary>
        ''' Kills the selected tags: their lines leave the field file. As Gen2 tags do, a tag takes
        ''' the kill only with a non-zero password equal to the one in its Reserved words 0 and 1.
        ''' </summary>
        Public Function KillTag(KillPassword As UInteger, Filter As SelectFilter) As Boolean
            Dim Selected As List(Of C1G2.RFIDTag) = Nothing
            If Not SelectTags(Filter, Selected) Then Return False

            ' Gen2 tags each take or refuse a kill on their own, so a tag with the right password
            ' dies even when another selected tag refuses; here one wrong password among the
            ' selected tags refuses the kill for all of them, and none leaves the field.
            If KillPassword = 0 OrElse Selected.Any(Function(Tag)
                                                         Dim Words As UShort() = GetMemory(Tag.EPCString, C1G2.MemoryBank.Reserved)
                                                         Return (CUInt(Words(0)) << 16 Or Words(1)) <> KillPassword
                                                     End Function) Then
                _LastReaderErrorCode = ERR_KILL_REFUSED
                Return False
            End If

            Dim Killed As New HashSet(Of String)(Selected.Select(Function(Tag) Tag.EPCString))
            System.IO.File.WriteAllLines(mPort, System.IO.File.ReadAllLines(mPort).Where(Function(Line) Not Killed.Contains(Line.Trim().ToUpperInvariant())).ToArray())

            SyncLock TagMemory
                For Each Key As String In TagMemory.Keys.Where(Function(k) Killed.Any(Function(Epc) k.StartsWith(TagKey(Epc), StringComparison.OrdinalIgnoreCase))).ToList()
                    TagMemory.Remove(Key)
                Next
            End SyncLock

            Return True
        End Function

        Private Function Ready() As Boolean
            _LastReaderErrorCode = If(IsConnected, 0US, ERR_NOT_CONNECTED)
            Return _LastReaderErrorCode = 0
        End Function

        Private Function ReadField(ByRef Tags As List(Of C1G2.RFIDTag)) As Boolean
            Tags = New List(Of C1G2.RFIDTag)
            If Not Ready() Then Return False

            For Each Epc As String In System.IO.File.ReadAllLines(mPort).Select(Function(Line) Line.Trim().ToUpperInvariant()).Where(Function(Line) Line.Length > 0).Distinct()
                Tags.Add(New C1G2.RFIDTag(Epc))
            Next

            Return True
        End Function

        Private Function SelectTags(Filter As SelectFilter, ByRef Selected As List(Of C1G2.RFIDTag)) As Boolean
            If Not ReadField(Selected) Then Return False

            Selected = Selected.Where(Function(Tag) Filter Is Nothing OrElse Filter.Matches(Tag.EpcArray)).ToList()
            If Selected.Count = 0 Then
                _LastReaderErrorCode = ERR_NO_TAGS_FOUND
                Return False
            End If

            Return True
        End Function

        Private Function TagKey(Epc As String) As String
            Return String.Concat(mPort, "|", Epc, "|")
        End Function

        Private Function MemoryKey(Epc As String, Bank As C1G2.MemoryBank) As String
            Return TagKey(Epc) & CInt(Bank).ToString()
        End Function

        Private Function GetMemory(Epc As String, Bank As C1G2.MemoryBank) As UShort()
            Dim Words As UShort() = Nothing
            SyncLock TagMemory
                If TagMemory.TryGetValue(MemoryKey(Epc, Bank), Words) Then Return CType(Words.Clone(), UShort())
            End SyncLock
            Return New UShort(BANK_WORDS - 1) {}
        End Function
    End Class

End Namespace

Namespace RenleTro.RFID.ThingMagic.C1G2

    Public Enum Session
        S0
        S1
        S2
        S3
    End Enum

    Public Enum Target
        A
        B
    End Enum

    Public Enum MemoryBank
        Reserved = 0
    End Enum

    Public Enum AccessStatus
        Success
    End Enum

    Public Enum ErrorCodes
        None
    End Enum

    Public Enum WriteResult
        Success
    End Enum

    ''' <summary>
    ''' A tag the reader saw: its EPC and, after a memory read, the words read.
    ''' </summary>
    Public Class RFIDTag
        Public ReadOnly Property EPCString As String
        Public ReadOnly Property EPCData As TDS.EPCEncoding
        Public ReadOnly Property EpcArray As Byte()
        Public ReadOnly Property EpcWords As UShort()
        Public Property TagData As UShort()

        Public Sub New(EPCString As String)
            Me.EPCString = EPCString.Trim().ToUpperInvariant()
            EPCData = TDS.EPCEncoding.Decode(Me.EPCString)
            EpcArray = Enumerable.Range(0, Me.EPCString.Length \ 2).Select(Function(i) Convert.ToByte(Me.EPCString.Substring(i * 2, 2), 16)).ToArray()
            EpcWords = Enumerable.Range(0, Me.EPCString.Length \ 4).Select(Function(i) Convert.ToUInt16(Me.EPCString.Substring(i * 4, 4), 16)).ToArray()
        End Sub
    End Class

End Namespace
