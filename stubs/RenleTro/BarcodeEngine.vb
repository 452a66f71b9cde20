' Stand-in for the maker's RenleTro library (Zebra barcode scanner engine): not the real library.
' One scanner is attached while the file named by CABINETRACK_SCANNER_FILE exists. Each line
' appended to it is one scan, "<symbology> <data>"; lines already there when the file is first
' seen are not scans.
Namespace RenleTro.Zebra.BarcodeEngine

    Public Enum BarcodeDataType
        Code39
        Code128
        EAN8
        EAN13
        UPCA
        UPCE
        Interleaved2of5
        Codabar
        PDF417
        DataMatrix
        QRCode
    End Enum

    Public Class scanner
        Public ReadOnly Property ModelName As String
        Public ReadOnly Property SerialNumber As String
        Public ReadOnly Property Firmware As String

        Public Sub New(ModelName As String, SerialNumber As String, Firmware As String)
            Me.ModelName = ModelName
            Me.SerialNumber = SerialNumber
            Me.Firmware = Firmware
        End Sub
    End Class

    Public Class BarcodeScanData
        Public ReadOnly Property BarcodeDataType As BarcodeDataType
        Private ReadOnly mData As String

        Public Sub New(BarcodeDataType As BarcodeDataType, Data As String)
            Me.BarcodeDataType = BarcodeDataType
            mData = Data
        End Sub

        Public Overrides Function ToString() As String
            Return mData
        End Function
    End Class

    Public Class BarcodeEngine
        Public Const SCANNER_FILE_VARIABLE As String = "CABINETRACK_SCANNER_FILE"
        Private Const POLL_INTERVAL_MS As Integer = 200

        Public Delegate Sub BarcodeReadDelegate(sender As scanner, e As BarcodeScanData)
        Public Delegate Sub ScannerConnectionChangeDelegate(sender As scanner, Connected As Boolean)

        Public Event ScannerConnectionChange As ScannerConnectionChangeDelegate
        Public Event barcodePerformedRead As BarcodeReadDelegate

        Private ReadOnly mPath As String
        Private ReadOnly mStop As New System.Threading.ManualResetEvent(False)
        Private ReadOnly mThread As System.Threading.Thread
        Private mScanner As scanner
        ' Bytes of the file already taken as scans (or present when it was first seen).
        Private mPosition As Long

        Public Sub New()
            mPath = Environment.GetEnvironmentVariable(SCANNER_FILE_VARIABLE)
            Poll()
            mThread = New System.Threading.Thread(AddressOf PollLoop) With {.IsBackground = True, .Name = "BarcodeEngine"}
            mThread.Start()
        End Sub

        Public ReadOnly Property Scanners As scanner()
            Get
                Dim Attached As scanner = mScanner
                Return If(Attached Is Nothing, New scanner() {}, New scanner() {Attached})
            End Get
        End Property

        Public ReadOnly Property ScannerCount As Integer
            Get
                Return Scanners.Length
            End Get
        End Property

        Public ReadOnly Property DeviceCount As Integer
            Get
                Return Scanners.Length
            End Get
        End Property

        ''' <summary>
        ''' Stops watching the file.
        ''' </summary>
        Public Sub Cleanup()
            mStop.Set()
            mThread.Join()
        End Sub

        Private Sub PollLoop()
            Do Until mStop.WaitOne(POLL_INTERVAL_MS)
                Try
                    Poll()
                Catch ex As System.IO.IOException
                    ' The file went away while being read: the next poll sees it gone.
                End Try
            Loop
        End Sub

        Private Sub Poll()
            Dim Exists As Boolean = Not String.IsNullOrEmpty(mPath) AndAlso System.IO.File.Exists(mPath)

            If Exists AndAlso mScanner Is Nothing Then
                mPosition = New System.IO.FileInfo(mPath).Length
                mScanner = New scanner("File scanner", System.IO.Path.GetFullPath(mPath), GetType(scanner).Assembly.GetName().Version.ToString())
                RaiseEvent ScannerConnectionChange(mScanner, True)
            ElseIf Not Exists AndAlso mScanner IsNot Nothing Then
                Dim Detached As scanner = mScanner
                mScanner = Nothing
                RaiseEvent ScannerConnectionChange(Detached, False)
            ElseIf Exists Then
                For Each Line As String In ReadNewLines()
                    Dim Scan As BarcodeScanData = ParseScan(Line)
                    If Scan IsNot Nothing Then RaiseEvent barcodePerformedRead(mScanner, Scan)
                Next
            End If
        End Sub

        ''' <summary>
        ''' The whole lines appended since the last poll; an unfinished last line waits for its end.
        ''' </summary>
        Private Function ReadNewLines() As List(Of String)
            Dim Lines As New List(Of String)

            Using Stream As New System.IO.FileStream(mPath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite Or System.IO.FileShare.Delete)
                ' A file cut shorter than what was read starts over.
                If Stream.Length < mPosition Then mPosition = 0
                If Stream.Length = mPosition Then Return Lines

                Stream.Position = mPosition
                Dim Bytes(CInt(Stream.Length - mPosition) - 1) As Byte
                Stream.Read(Bytes, 0, Bytes.Length)
                Dim LineEnd As Integer = Array.LastIndexOf(Bytes, CByte(10))

                If LineEnd >= 0 Then
                    mPosition += LineEnd + 1
                    Lines.AddRange(System.Text.Encoding.UTF8.GetString(Bytes, 0, LineEnd).Split(ControlChars.Lf))
                End If
            End Using

            Return Lines
        End Function

        ''' <summary>
        ''' "&lt;symbology&gt; &lt;data&gt;": a BarcodeDataType name (any case), a space, then the data.
        ''' Blank lines give Nothing; so do unknown symbologies, which are logged.
        ''' </summary>
        Private Shared Function ParseScan(Line As String) As BarcodeScanData
            Line = Line.TrimEnd(ControlChars.Cr)
            If Line.Trim().Length = 0 Then Return Nothing

            Dim Parts As String() = Line.TrimStart().Split(New Char() {" "c}, 2)
            Dim TypeName As String = [Enum].GetNames(GetType(BarcodeDataType)).FirstOrDefault(Function(Name) String.Equals(Name, Parts(0), StringComparison.OrdinalIgnoreCase))

            If TypeName Is Nothing Then
                Global.RenleTro.Logger.Log(Global.RenleTro.Logger.LogLevel.Error, "Scanner line with unknown symbology ignored: {0}", Line)
                Return Nothing
            End If

            Return New BarcodeScanData(CType([Enum].Parse(GetType(BarcodeDataType), TypeName), BarcodeDataType), If(Parts.Length > 1, Parts(1), String.Empty))
        End Function
    End Class

End Namespace
