' Drives a label printer over a ByteStreamIO link, TCP or serial, by sending host commands such as
' ~HS as text and collecting the printer's framed replies. Bytes arriving on the connector's
' DataRx event are parsed by DoDataRX into reply strings on a bounded queue, and GetReply polls
' that queue with a timeout. Each request clears the queue, sends its command, then reads the
' frames that follow. Connect must run before any request, because it attaches the receive
' handlers, opens the link and confirms it with a ~HS query. Every received byte is also kept in a
' rolling history that can be dumped to a hex log file.
#Region " Imports "

Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Imports CabineTRACK.LabelPrinter
Imports RenleTro
Imports RenleTro.Communications


#End Region ' Imports

Public Class ZebraComm

#Region " Types "

    Public Delegate Sub ConnectionStatusChangedDelegate(sender As ZebraComm, ByVal IsConnected As Boolean)

    ''' <summary>
    ''' Keeps recent received bytes in memory and, on request, appends them to a daily log file as a
    ''' timestamped hex dump; the capture and the file write run on different threads.
    ''' </summary>
    Public Class RxHistoryLogger

        Const WRITE_FILE_BUFFER_SIZE As Integer = 5000


        Private RxHistory As New System.Collections.Generic.Queue(Of Byte)

#Region " Operations "

        Public Sub Store(b As Byte)

            ' Trimming happens before adding, so the queue holds up to the limit plus one: with
            ' 5001 queued, one byte is dropped and the new one brings it back to 5001.
            While RxHistory.Count > WRITE_FILE_BUFFER_SIZE
                RxHistory.Dequeue()
            End While
            RxHistory.Enqueue(b)
        End Sub

        Public Sub WriteToFile()
            ' The copy gives the pool thread a snapshot while new bytes keep arriving; an empty
            ' history gives a zero-length array, which still writes a header and one blank row.
            Dim localBuffer() As Byte = New Byte(RxHistory.Count - 1) {}

            RxHistory.CopyTo(localBuffer, 0)

            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf WriteThread, localBuffer)
        End Sub


        Private Sub WriteThread(ByVal state As Object)
            Dim localBuffer As Byte() = TryCast(state, Byte())
            If (localBuffer Is Nothing) Then Return

            Try

                Dim strFnameBase As String = "C:\Logs\Zebra\"
                Dim strPrefix As String = "Zebra_RxHistory"
                Dim dtNow As Date = Date.Now
                ' One file per calendar day, and later dumps on the same day append to it.
                Dim strfName As String = strPrefix & " " & dtNow.ToString("yyyyMMdd") & ".txt"
                Dim hexDump As String = ""
                Dim hexLine As String = ""
                Dim asciiDump As String = ""

                hexDump = hexDump & "=== " & dtNow.ToString("yyyy-MM-dd HH:mm:ss") & " ===" & vbCrLf
                Dim nIndex As Integer
                For nIndex = 0 To localBuffer.Length - 1
                    ' Each row holds eight bytes and is written when the next row's first byte is
                    ' reached, so the final row is written after the loop.
                    If nIndex Mod 8 = 0 And nIndex > 0 Then
                        hexDump = hexDump & hexLine & " " & asciiDump & vbCrLf
                        hexLine = ""
                        asciiDump = ""
                    End If

                    Dim b As Byte = localBuffer(nIndex)
                    hexLine = hexLine & b.ToString("X2") & " "
                    ' Printable ASCII shows as itself and anything else as a dot; 0x41 gives "41 "
                    ' in the hex column and "A" in the text column, while 0x0D gives "0D " and
                    ' ".".
                    If b >= 32 And b <= 126 Then
                        asciiDump = asciiDump & ChrW(b)
                    Else
                        asciiDump = asciiDump & "."
                    End If

                Next

                ' Eight bytes take 24 hex characters, three each, so padding a short last row
                ' lines its text column up with full rows.
                hexLine = hexLine.PadRight(24, " "c)
                hexDump = hexDump & hexLine & " " & asciiDump & vbCrLf

                If Not strFnameBase.EndsWith("\Zebra\") Then strFnameBase = String.Concat(strFnameBase, "\Zebra\")

                If (Not System.IO.Directory.Exists(strFnameBase)) Then
                    System.IO.Directory.CreateDirectory(strFnameBase)
                End If

                ' A Static local in an instance method belongs to the logger instance, so this
                ' lock serializes the appends queued by one logger.
                Static syncro As Object = New Object()
                SyncLock syncro
                    System.IO.File.AppendAllText(strFnameBase & strfName, hexDump)
                End SyncLock
            Catch ex As Exception
                ' Failures are logged rather than thrown because this runs on a pool thread with
                ' no caller to receive them.
                Logger.Log(Logger.LogLevel.ErrorMessage, "EXCEPTION " & ex.Message)
            End Try
        End Sub


#End Region ' Operations

    End Class


#End Region ' Types

#Region " Constants "

    Const TCP_PORT As Integer = 9100


    Const BAUDRATE As Integer = 9600


#End Region ' Constants

#Region " Properties "

    ''' <summary>
    ''' Nothing until Connect runs; every request goes through it, and IsConnected reports False
    ''' while it is Nothing.
    ''' </summary>
    Private _Connector As RenleTro.Communications.ByteStreamIO

#End Region ' Properties

#Region " Events "

    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate


#End Region ' Events

    ''' <summary>
    ''' Text of the open STX frame; Nothing means no frame is open, so incoming digits go to
    ''' buildGetline instead.
    ''' </summary>
    Private buildRxline As StringBuilder = Nothing
    ''' <summary>
    ''' Digits received outside a frame, collected until a '}' or '~' ends the run.
    ''' </summary>
    Private buildGetline As StringBuilder = Nothing
    Private _SerialNumber As String = Nothing

    ''' <summary>
    ''' Filled by the receive handler and drained by GetReply; QueueReply caps it at 100 frames.
    ''' </summary>
    Private _replies As Queue(Of String)
    Private _isConnected As Boolean
    Private RxHistory As RxHistoryLogger

#Region " Construction and Destruction "

    Public Sub New()
        _isConnected = False
        RxHistory = New RxHistoryLogger()
        _replies = New Queue(Of String)(100)
    End Sub

#End Region ' Construction and Destruction

#Region " Operations "

    ''' <summary>
    ''' True only when a connector exists, is open, and the last ~HS probe got an answer.
    ''' </summary>
    Public ReadOnly Property IsConnected As Boolean
        Get
            If (_Connector IsNot Nothing) Then
                If _Connector.IsOpen Then
                    Return Me._isConnected
                End If
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Expects _Connector to be set; when the status query gets no answer the link is closed, so an
    ''' unanswering device is not left open.
    ''' </summary>
    Private Function UpdateHostStatus() As Boolean
        Dim HostStatus As String = Nothing
        If _Connector.IsOpen Then
            Me._isConnected = Me.GetHostStatus(HostStatus)

            If (Not Me._isConnected) Then
                _Connector.Close()
            End If
        Else
            _isConnected = False
        End If
        Return Me._isConnected
    End Function

#Region " Connection "
    ''' <summary>
    ''' Handlers are attached before the link is opened and probed because the ~HS reply reaches
    ''' _replies only through Connector_DataRx; without them the probe would always time out.
    ''' </summary>
    Public Sub Connect(ByVal Connector As ByteStreamIO)
        _Connector = Connector

        AddHandler _Connector.ConnectionStatusChanged, AddressOf Connector_ConnectionStatusChanged
        AddHandler _Connector.DataRx, AddressOf Connector_DataRx

        If Not Connector.IsOpen Then
            Connector.Open()
        End If

        UpdateHostStatus()
    End Sub
    Public Function ConnectEthernet(ByVal IPAddress As String, Optional ByVal Port As Integer = TCP_PORT) As Boolean
        ' Detaches and closes any previous connector so its events stop feeding this instance.
        Disconnect()
        Dim EthernetConnector As EthernetConnection = New EthernetConnection(IPAddress, Port)
        Connect(EthernetConnector)
        Return IsConnected
    End Function

    Public Function ConnectSerial(ByVal ComPort As String, ByVal BaudRate As Integer,
                                  Optional ByVal Parity As Parity = Parity.None,
                                  Optional ByVal DataBits As Int32 = 8,
                                  Optional ByVal StopBits As StopBits = StopBits.One) As Boolean
        Disconnect()
        Dim SerialConnector As SerialConnection = New SerialConnection(
            ComPort, BaudRate, Parity, DataBits, StopBits,
            Handshake.None)
        Connect(SerialConnector)
        Return IsConnected
    End Function

    ''' <summary>
    ''' _isConnected keeps its value, but IsConnected reads False once _Connector is Nothing.
    ''' </summary>
    Public Sub Disconnect()
        If _Connector IsNot Nothing Then
            RemoveHandler _Connector.ConnectionStatusChanged, AddressOf Connector_ConnectionStatusChanged
            RemoveHandler _Connector.DataRx, AddressOf Connector_DataRx

            _Connector.Close()
        End If

        _Connector = Nothing

    End Sub
#End Region

    Public Function GetHostId(ByRef HostId As String) As Boolean
        Dim success As Boolean = False
        HostId = Nothing
        ' Clearing first keeps a stale frame from an earlier command from being taken as this
        ' reply.
        _replies.Clear()
        If SendData("~HI") Then
            HostId = GetReply()
            success = String.IsNullOrEmpty(HostId) = False
        End If
        Return success
    End Function

    ' Returns whether a host status was received; the status text is passed back as a parameter
    Public Function GetHostStatus(ByRef HostStatus As String) As Boolean
        HostStatus = Nothing
        If _Connector Is Nothing OrElse Not _Connector.IsOpen Then Return False
        _replies.Clear()
        Dim HostStatus1 As String = Nothing
        Dim HostStatus2 As String = Nothing
        Dim HostStatus3 As String = Nothing
        ' The status comes as three frames, and each later read runs only if the one before
        ' arrived, so one timeout ends the sequence and the wait is at most three reply timeouts.
        If SendData("~HS") Then
            HostStatus1 = GetReply()
            If Not HostStatus1 Is Nothing Then HostStatus2 = GetReply()
            If Not HostStatus2 Is Nothing Then HostStatus3 = GetReply()
        End If
        ' String.Concat treats Nothing as empty, so if only the first frame arrives the result is
        ' that frame plus two line breaks, which still counts as success.
        If Not HostStatus1 Is Nothing Then HostStatus = String.Concat(HostStatus1, vbCrLf, HostStatus2, vbCrLf, HostStatus3)
        Return String.IsNullOrEmpty(HostStatus) = False
    End Function

    Public Function GetConfig() As String
        Dim strConfig As String = Nothing
        If Not IsConnected Then Throw New InvalidOperationException("ZebraTCP not connected")
        ' Any exception from the send or read is swallowed, so a failure returns Nothing just as a
        ' timeout does.
        Try
            _replies.Clear()
            SendData("~JG") 'get configuration data
            strConfig = GetReply()

        Catch ex As Exception
        End Try

        Return strConfig
    End Function


    ''' <summary>
    ''' Sends a host command and passes back its first reply frame; False when none came.
    ''' </summary>
    Public Function SendCommand(ByVal Command As String, ByRef Reply As String) As Boolean
        _replies.Clear()
        Reply = Nothing
        If SendData(Command) Then Reply = GetReply()
        Return Reply IsNot Nothing
    End Function

    Private _labelFormat As String

    ''' <summary>
    ''' Keeps the label format that SendLabel sends; False while not connected.
    ''' </summary>
    Public Function InitializeLabel(ByVal LabelFormat As String) As Boolean
        _labelFormat = LabelFormat
        Return IsConnected
    End Function

    ''' <summary>
    ''' Sends the kept label format Count times and returns the printer's reply to the last one
    ''' (the RFID data log that ^HL asks for), or Nothing when none came.
    ''' </summary>
    Public Function SendLabel(ByVal Count As Integer) As String
        Dim reply As String = Nothing
        ' A Count of zero or less skips the loop and returns Nothing; each pass waits up to 10
        ' seconds and overwrites reply, so a timeout on the last copy returns Nothing even when
        ' earlier copies were answered.
        For i As Integer = 1 To Count
            _replies.Clear()
            If Not SendData(_labelFormat) Then Return Nothing
            reply = GetReply(10000)
        Next
        Return reply
    End Function

    Public Function SendData(ByVal data As String) As Boolean
        Return NetworkPort.SendData(_Connector, data)
    End Function

    Public Function GetReply(Optional ByVal millisecondsTimeout As Integer = 2000) As String
        ' A one-shot timer sets the event after the timeout while the loop polls the queue in 1 ms
        ' waits on that event; whichever comes first decides between the oldest frame and Nothing.
        Dim timedOut As New AutoResetEvent(False)
        Dim Timer As New System.Threading.Timer(New TimerCallback(AddressOf SignalTimeout), timedOut, millisecondsTimeout, Timeout.Infinite)
        While _replies.Count = 0
            If timedOut.WaitOne(1, False) Then
                Timer.Dispose()
                Return Nothing
            End If
        End While
        Timer.Dispose()
        Return _replies.Dequeue()
    End Function

    Private Sub SignalTimeout(ByVal obj As Object)
        If TypeOf obj Is AutoResetEvent Then
            CType(obj, AutoResetEvent).Set()
        End If
    End Sub

#Region " Event Handlers "

    Private Sub Connector_ConnectionStatusChanged(ByVal sender As RenleTro.Communications.ByteStreamIO, ByVal IsConnected As Boolean)
        ' Only a lost link is logged and forwarded, so ConnectionStatusChanged is raised only with
        ' False; a working link is confirmed through the ~HS probe instead.
        If Not IsConnected Then
            If TypeOf sender Is SerialConnection Then
                Logger.Log(RenleTro.Logger.LogLevel.InfoMessage, "Zebra {0} IsOpen = {1}",
                           CType(sender, SerialConnection).ToString(), If(IsConnected, "Connected", "Disconnected"))
            ElseIf TypeOf sender Is EthernetConnection Then
                Logger.Log(RenleTro.Logger.LogLevel.InfoMessage, "Zebra {0} IsOpen = {1}",
                           CType(sender, EthernetConnection).ToString(), If(IsConnected, "Connected", "Disconnected"))
            Else
                Logger.Log(RenleTro.Logger.LogLevel.InfoMessage, "Zebra IsOpen = {0}",
                           If(IsConnected, "Connected", "Disconnected"))
            End If
            RaiseEvent ConnectionStatusChanged(Me, IsConnected)
        End If
    End Sub
    Private Sub Connector_DataRx(ByVal sender As RenleTro.Communications.ByteStreamIO,
                                 ByVal Data() As Byte, ByVal Size As Integer)
        ' Parse errors are logged here rather than propagating into the connector's receive code.
        Try
            DoDataRX(Data, Size)
        Catch ex As Exception
            Logger.Log(Logger.LogLevel.ErrorMessage, "Exception:  {0}", ex.Message)
        End Try
    End Sub

#End Region

    Private Sub DoDataRX(ByVal Data() As Byte, ByVal Size As Integer)
        ' Only the first Size bytes are scanned, not the whole array.
        Dim nIndex As Integer = Size - 1
        Dim nByte As Integer = 0
        While nByte <= nIndex
            Dim b As Byte = Data(nByte)
            RxHistory.Store(b)
            ' STX (2) opens a frame and ETX (3) queues and closes it; an STX that arrives while a
            ' frame is open queues the unfinished frame first.
            Select Case b
                Case 2
                    If buildRxline IsNot Nothing Then
                        QueueReply(buildRxline.ToString())
                    End If
                    buildRxline = New StringBuilder()
                Case 3
                    If buildRxline IsNot Nothing Then
                        QueueReply(buildRxline.ToString())
                    End If
                    buildRxline = Nothing
                ' Inside a frame these bytes are kept as text; outside one they end a pending
                ' digit run, which is stored in _SerialNumber and checked by AppendGetline.
                Case Asc("}"), Asc("~")
                    If buildRxline IsNot Nothing Then
                        buildRxline.Append(ChrW(b))
                    ElseIf buildGetline IsNot Nothing Then
                        Me._SerialNumber = buildGetline.ToString()
                        buildGetline = Nothing
                        AppendGetline(Me._SerialNumber)
                    End If
                ' Digits join the open frame or start or extend a run outside frames; bytes
                ' matching no case are skipped, so 02 '1' 'A' '2' 03 queues "12".
                Case 48 To 57
                    If buildRxline IsNot Nothing Then
                        buildRxline.Append(ChrW(b))
                    Else
                        If buildGetline Is Nothing Then buildGetline = New StringBuilder()
                        buildGetline.Append(ChrW(b))
                    End If
            End Select
            nByte += 1
        End While
    End Sub

    Private Sub QueueReply(ByVal line As String)
        ' Drops the oldest frame once 100 are waiting, so an unread backlog stays bounded.
        If _replies.Count >= 100 Then
            _replies.Dequeue()
        End If
        _replies.Enqueue(line)
    End Sub

    Private Sub AppendGetline(ByVal line As String)
        ' A run always holds at least one digit, so this catches a single-digit run such as "7"
        ' followed by '~', logs it, and dumps the byte history to the log file.
        If line.Length < 2 Then
            Logger.Log(Logger.LogLevel.DebugMessage, "CellHostId Getline ""{0}"" length < 2", line.Trim())
            RxHistory.WriteToFile()
            Return
        End If
        If String.Compare(line.Substring(0, 1), "}", False) = 0 Then
            If line.Length < 3 Then
                Logger.Log(Logger.LogLevel.DebugMessage, "CellHostId Getline ""{0}"" is too short", line.Trim())
                Return
            End If
        End If
    End Sub


#End Region

End Class
