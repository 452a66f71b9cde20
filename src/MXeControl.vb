' Controls an RFID reader through MercuryComm from a single worker thread. Public methods only
' enqueue CtrlEvent items, and ThreadMain connects when needed, drains the queue through
' ProcessEvent, then waits on the stop, queue, kill and poll handles. While the reader is not
' connected, each pass calls Initialize, which tries each baud rate by FTDI serial number or COM
' port, switches the reader to 9600 baud and sends region, power, antenna and Gen2 settings.
' Reading and killing work by leaving a manual-reset event signalled so each pass repeats the
' reader operation until a stop event or the one-shot timeout resets it. Events are raised
' synchronously from the worker's processing, so handlers run on that thread and block it while
' they run.
Imports RenleTro
Imports RenleTro.FTDI
Imports RenleTro.RFID
Imports RenleTro.RFID.EPCglobal
Imports RenleTro.RFID.ThingMagic
Imports RenleTro.Threading
Imports RenleTro.Utility

Public Class MXeControl
    Inherits RenleTro.Threading.ThreadManager

    Protected Const MIN_WAKEUP_INTERVAL_MS As Integer = 10000
    Protected Const MAX_WAKEUP_INTERVAL_MS As Integer = 60000
    Protected Const DEFAULT_WAKEUP_INTERVAL_MS As Integer = 60000

    ''' <summary>
    ''' How long ThreadMain's WaitAny waits with nothing signalled before running the temperature
    ''' health check. The constructor sets it to the 60000 ms default.
    ''' </summary>
    Protected mWakeupInterval As Integer

    ''' <summary>
    ''' Passed as the retry count to SingleGen2Read on every poll and ReadTag, and as the first
    ''' argument of ReaderService in the kill path.
    ''' </summary>
    Private Const READ_RETRY_COUNT As Integer = 6

    ''' <summary>
    ''' Pause after a failed connection attempt, so ThreadMain retries about every half second plus
    ''' connect time instead of spinning.
    ''' </summary>
    Private Const THREAD_SLEEP_MS As Integer = 500

    ''' <summary>
    ''' Created by the first connect attempt and reused by later ones. Until it exists, Id returns
    ''' Nothing and the power limits return 0.
    ''' </summary>
    Protected mMercuryComm As MercuryComm

    Protected mComPort As String
    Protected mSerialNumber As String
    Protected mAntenna As Antennas
    Protected mTempDegreesC As Byte
    Protected mTxPower_dBm As Double

    '  Kill tag parameters
    Protected Const KILL_PASSWORD As UInteger = &H12345678UI
    ''' <summary>
    ''' Written to the tag before the kill command, while KILL_PASSWORD is sent with the kill. The
    ''' array holds that same 32-bit value as high and low 16-bit words, so both must change
    ''' together or the kill after a successful write fails.
    ''' </summary>
    Protected Shared ReadOnly KILL_PASSWORD_ARRAY() As UInt16 = {&H1234, &H5678}
    Protected mGen2StartingQ As Byte
    Protected mGen2Session As C1G2.Session
    Protected mGen2Target As C1G2.Target
    ''' <summary>
    ''' EPC string taken from the KillTagStart event and read by every kill attempt.
    ''' </summary>
    Protected mTagToKill As String

    ''' <summary>
    ''' The only channel from public methods and the timer callback to the worker. Its
    ''' DataAvailableHandle is one of ThreadMain's wait handles.
    ''' </summary>
    Protected mEventQueue As BlockingQueue(Of CtrlEvent)
    Protected mCurrentState As CtrlState

    ''' <summary>
    ''' False while a read or kill is running. Set True after a successful Initialize, a
    ''' ReadTagStop, a ProcessTimeout, or a KillTagStop that finds polling inactive.
    ''' </summary>
    Protected mIsIdle As Boolean

    ''' <summary>
    ''' One-shot timer. ReadTagStart and KillTagStart arm it, and the stop events disarm it. Its
    ''' callback only enqueues ProcessTimeout, so the resulting state change still happens on the
    ''' worker.
    ''' </summary>
    Protected mProcessTimeOutTimer As System.Threading.Timer
    Protected mProcessTimeOut_ms As Integer
    ''' <summary>
    ''' Manual-reset, so once Set it stays signalled and WaitAny returns it on every pass. This
    ''' repeats the kill attempt until KillTagStop resets it.
    ''' </summary>
    Protected mKillTagEvent As System.Threading.ManualResetEvent
    ''' <summary>
    ''' Manual-reset like the kill event. While set, each pass runs one GetReaderStatus, which gives
    ''' continuous reading.
    ''' </summary>
    Protected mPollReaderEvent As System.Threading.ManualResetEvent

    ''' <summary>
    ''' Auto-reset, so one wait consumes the signal. If StopReadTag is called on its own, the signal
    ''' stays pending and a later StopReadTagWithWait returns True before its own stop has been
    ''' processed.
    ''' </summary>
    Protected mReadTagStopped As System.Threading.AutoResetEvent
    Protected mKillTagStopped As System.Threading.AutoResetEvent

    Protected Const ThreadSleep As Integer = 250

    ''' <summary>
    ''' Both connect methods try these rates in this ascending order, and the first rate that
    ''' connects wins.
    ''' </summary>
    Protected BaudRateList As List(Of Integer)

    ''' <summary>
    ''' Creates the event queue, the events and the timeout timer that the thread uses.
    ''' </summary>
    Public Sub New()
        mEventQueue = New BlockingQueue(Of CtrlEvent)(100)
        mKillTagEvent = New System.Threading.ManualResetEvent(False)
        mPollReaderEvent = New System.Threading.ManualResetEvent(False)
        mReadTagStopped = New System.Threading.AutoResetEvent(False)
        mKillTagStopped = New System.Threading.AutoResetEvent(False)
        ' Infinite due time and period create the timer stopped. It fires only after ProcessEvent
        ' arms it.
        mProcessTimeOutTimer = New System.Threading.Timer(AddressOf TimeOutCallback, Nothing, System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
        BaudRateList = New List(Of Integer) From {9600, 19200, 38400, 57600, 115200, 230400}
        mWakeupInterval = DEFAULT_WAKEUP_INTERVAL_MS
    End Sub

    Public Property VelocityAlarmThreshold As Integer

    ''' <summary>
    ''' Data carries a boxed UShort timeout for ReadTag, an EPC string for KillTagStart, EPC words
    ''' for TagKilled and a message for TagKillFailed. ToString gives, for example, "ReadTag: 500".
    ''' </summary>
    Public Class CtrlEvent
        Public EventId As CtrlEventId
        Public Data As Object

        Public Sub New(EventId As CtrlEventId)
            Me.New(EventId, Nothing)
        End Sub

        Public Sub New(EventId As CtrlEventId, Data As Object)
            Me.EventId = EventId
            Me.Data = Data
        End Sub

        Public Overrides Function ToString() As String
            Dim s As String = EventId.ToString

            If Me.Data IsNot Nothing Then
                s = s & ": " & Me.Data.ToString
            End If

            Return s
        End Function
    End Class

    Public Class TagActivity
        Public EPCTag As TDS.EPCEncoding
        Public Antenna As Integer
        Public RSSI As SByte
        Public SerializedTID As List(Of UShort)
        Public ReadCount As Integer
        Public Frequency As UInteger
        Public TimeStamp As UInteger
        Public Phase As UShort
        Public ProtocolID As Byte
        Public TagDataLength As UShort
        Public TagData() As UShort
        Public GPIO As Byte
        Public Gen2TagAccessStatus As C1G2.AccessStatus
        Public Gen2AccessDataError As C1G2.ErrorCodes
        Public Gen2WriteResult As C1G2.WriteResult
        Public Gen2Handle As UShort

        ''' <summary>
        ''' The EPC memory is decoded with TDS.EPCEncoding.Decode when the object is built, not when
        ''' it is formatted.
        ''' </summary>
        Public Sub New(Tag As TDS.EPCMemory, Ant As Integer, RSSI As SByte)
            EPCTag = TDS.EPCEncoding.Decode(Tag)
            Antenna = Ant
            Me.RSSI = RSSI
        End Sub

        ''' <summary>
        ''' Copies the TID words, so later changes to the caller's list do not alter this record. A
        ''' Nothing list leaves SerializedTID as Nothing.
        ''' </summary>
        Public Sub New(Tag As TDS.EPCMemory, Ant As Integer, RSSI As SByte, SerializedTID As List(Of UShort))
            Me.New(Tag, Ant, RSSI)
            If SerializedTID IsNot Nothing Then
                Me.SerializedTID = New List(Of UShort)
                Me.SerializedTID.AddRange(SerializedTID)
            End If
        End Sub

        Public ReadOnly Property SerializedTIDString() As String
            Get
                ' Returns Nothing for both a missing list and an empty list, so callers cannot
                ' tell the two apart.
                If SerializedTID Is Nothing OrElse SerializedTID.Count = 0 Then
                    Return Nothing
                Else
                    Return ArrayEx.AsString(Of UShort)(SerializedTID.ToArray(), "X4", "")
                End If
            End Get
        End Property

        ''' <summary>
        ''' Any exception while formatting, for example from EPCTag.ToString, yields "&lt;no
        ''' tag&gt;" instead of propagating.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim s As String = ""
            Try
                If EPCTag IsNot Nothing Then
                    s = String.Format("EPC: {0}, Antenna: {1}, RSSI: {2}", EPCTag.ToString(), Antenna, RSSI)
                    If SerializedTID IsNot Nothing Then
                        s = s & " [TID: " & ArrayEx.AsString(Of UShort)(SerializedTID.ToArray(), "X4", "") & "]"
                    End If
                Else
                    s = "<no tag>"
                End If
            Catch ex As Exception
                s = "<no tag>"
            End Try

            Return s
        End Function
    End Class

    Public Delegate Sub ConnectionStatusChangedDelegate(IsConnected As Boolean)
    Public Delegate Sub KillTagResponseDelegate(sender As MXeControl, TagKilled() As UShort, Status As Boolean, FailedMsg As String)
    Public Delegate Sub RFIDProcessTimeoutDelegate(sender As MXeControl)
    Public Delegate Sub RFIDTagsReadDelegate(sender As MXeControl, TagList As List(Of C1G2.RFIDTag))
    Public Delegate Sub ReaderInformationChangeDelegate(sender As MXeControl, ReaderInfo As ReaderInformation)
    Public Delegate Sub StatusChangeDelegate(sender As MXeControl, Status As CtrlState)

    ''' <summary>
    ''' MXe control state machine events
    ''' </summary>
    Public Enum CtrlEventId
        ''' <summary>
        ''' ReadTag asks for a single read, whereas ReadTagStart begins continuous polling that runs
        ''' until ReadTagStop or ProcessTimeout.
        ''' </summary>
        ReadTagStart = 0
        ReadTagStop
        ReadTag
        TagRead
        KillTagStart
        KillTagStop
        TagKilled
        TagKillFailed
        ProcessTimeout
        GetReaderStatus
    End Enum

    ''' <summary>
    ''' MXe control state
    ''' </summary>
    Public Enum CtrlState
        Idle = 0
        Initializing
        ReadingTag
        Gen2Inventory
        Gen2AutoInventory
        GetReaderStatus
        KillingTag
        Stopped
        Faulted
    End Enum

    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate

    Public Event RFIDTagsRead As RFIDTagsReadDelegate
    Public Event StatusChange As StatusChangeDelegate
    Public Event KillTagResponse As KillTagResponseDelegate
    Public Event RFIDProcessTimeout As RFIDProcessTimeoutDelegate
    Public Event ReaderInformationChange As ReaderInformationChangeDelegate

    ''' <summary>
    ''' ComPort and SerialNumber exclude each other, because setting one clears the other.
    ''' Initialize only runs while the reader is disconnected, so a change takes effect at the next
    ''' reconnect.
    ''' </summary>
    Public Property ComPort() As String
        Get
            Return mComPort
        End Get
        Set(value As String)
            mComPort = value
            mSerialNumber = Nothing
        End Set
    End Property

    Public Property SerialNumber() As String
        Get
            Return mSerialNumber
        End Get
        Set(value As String)
            mSerialNumber = value
            mComPort = Nothing
        End Set
    End Property

    Public ReadOnly Property IsConnected() As Boolean
        Get
            If mMercuryComm IsNot Nothing Then
                Return mMercuryComm.IsConnected
            End If

            Return False
        End Get
    End Property

    Public ReadOnly Property IsIdle() As Boolean
        Get
            Return mIsIdle
        End Get
    End Property

    ''' <summary>
    ''' Clamped to the reader's limits. Before mMercuryComm exists both limits read 0, so setting 27
    ''' gives 0. After connecting with limits 5 to 30, setting 35 stores 30.
    ''' </summary>
    Public Property TxPower() As Double
        Get
            Return mTxPower_dBm
        End Get
        Set(value As Double)
            If value < MinTxPower_dBm Then
                value = MinTxPower_dBm
            ElseIf value > MaxTxPower_dBm Then
                value = MaxTxPower_dBm
            End If

            mTxPower_dBm = value
        End Set
    End Property

    Public Property Antenna() As Antennas
        Get
            Return mAntenna
        End Get
        Set(value As Antennas)
            mAntenna = value
        End Set
    End Property

    Public Property Gen2Session() As C1G2.Session
        Get
            Return mGen2Session
        End Get
        Set(value As C1G2.Session)
            mGen2Session = value
        End Set
    End Property

    Public Property Gen2Target() As C1G2.Target
        Get
            Return mGen2Target
        End Get
        Set(value As C1G2.Target)
            mGen2Target = value
        End Set
    End Property

    ''' <summary>
    ''' Values above 15 are ignored and the previous value is kept, so setting 20 after 4 leaves 4.
    ''' </summary>
    Public Property Gen2StartingQ() As Byte
        Get
            Return mGen2StartingQ
        End Get
        Set(value As Byte)
            If value >= 0 AndAlso value <= 15 Then
                mGen2StartingQ = value
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "MXe RFID"
        End Get
    End Property

    ''' <summary>
    ''' Reader Identifier
    ''' </summary>
    Public ReadOnly Property Id() As String
        Get
            If mMercuryComm Is Nothing Then Return Nothing

            Return mMercuryComm.Id
        End Get
    End Property

    ''' <summary>
    ''' Before a reader object exists, Id is Nothing, so this returns "MXe RFID:".
    ''' </summary>
    Public ReadOnly Property ActivationKey() As String
        Get
            Return Me.Name & ":" & Me.Id
        End Get
    End Property

    Public ReadOnly Property MaxTxPower_dBm() As Double
        Get
            If mMercuryComm Is Nothing Then Return 0

            Return mMercuryComm.MaxTxPower_dBm
        End Get
    End Property

    Public ReadOnly Property MinTxPower_dBm() As Double
        Get
            If mMercuryComm Is Nothing Then Return 0

            Return mMercuryComm.MinTxPower_dBm
        End Get
    End Property

    ''' <summary>
    ''' A single read handled by the worker through GetReaderStatus. The tags arrive through
    ''' RFIDTagsRead.
    ''' </summary>
    Public Sub ReadTag()
        ReadTag(500)
    End Sub

    Public Sub ReadTag(Timeout_ms As UInt16)
        ' ProcessEvent unboxes Data with DirectCast to UShort, so the payload must stay a UShort.
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.ReadTag, Timeout_ms))
    End Sub


    ''' <summary>
    ''' The timeout is written on the caller's thread and read when the worker processes
    ''' ReadTagStart. A second call before that happens overwrites it.
    ''' </summary>
    Public Sub StartReadTag(TimeOut_ms As Integer)
        mProcessTimeOut_ms = TimeOut_ms
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.ReadTagStart))
    End Sub

    ''' <summary>
    ''' Stop reading tag and wait until RFID engine change state
    ''' </summary>
    ''' <returns>True if RFID Engine change state to Idle before Timeout_ms
    '''          False if RFID Engine did not change state to Idle before Timeout_ms or reader is already idle.</returns>
    Public Function StopReadTagWithWait(Optional Timeout_ms As Integer = 1500) As Boolean
        Dim retval As Boolean = False
        StopReadTag()
        ' Returns when the worker has processed ReadTagStop. Time the worker spends in a poll or
        ' another handler counts against Timeout_ms.
        If mReadTagStopped.WaitOne(Timeout_ms, False) Then
            retval = True
        Else
            Logger.Log(Logger.LogLevel.Error, "MXeControl StopReadTagWithWait Timeout - condition ignored as this", New Object() {})
        End If

        Return retval
    End Function

    Public Sub StopReadTag()
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.ReadTagStop))
    End Sub

    ''' <summary>
    ''' The EPC is later compared with the single tag in the field, ignoring case.
    ''' </summary>
    Public Sub StartKillTag(TimeOut_ms As Integer, TagToKill As String)
        mProcessTimeOut_ms = TimeOut_ms
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.KillTagStart, TagToKill))
    End Sub

    ''' <summary>
    ''' Stop killing tag and wait until RFID engine change state
    ''' </summary>
    ''' <returns>True if RFID Engine change state to Idle before Timeout_ms
    '''          False if RFID Engine did not change state to Idle before Timeout_ms or reader is already idle.</returns>
    Public Function StopKillTagWithWait(Optional Timeout_ms As Integer = 1500) As Boolean
        Dim retval As Boolean = False
        StopKillTag()
        ' mKillTagStopped is set only after KillTagStop processing, which may wait up to 2000 ms
        ' on the poll event. Choose Timeout_ms with that delay in mind.
        If mKillTagStopped.WaitOne(Timeout_ms, False) Then
            retval = True
        Else
            Logger.Log(Logger.LogLevel.Error, "StopKillTagWithWait Timeout", New Object() {})
        End If

        Return retval
    End Function

    Public Sub StopKillTag()
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.KillTagStop))
    End Sub

    Protected Overrides Sub ThreadMain()
        ' The handle order matters, because WaitAny reports the lowest signalled index. Stop and
        ' queue data therefore win over kill and poll.
        Dim WaitHandles() As System.Threading.WaitHandle = {MyBase.StopEvent, mEventQueue.DataAvailableHandle, mKillTagEvent, mPollReaderEvent}
        Dim Timeout As Boolean = False
        Dim WaitResult As Integer = 0

        Me.SetState(CtrlState.Initializing)

        Do
            Try
                ' The 1 ms check exits the loop at its bottom. Clearing the poll event keeps a
                ' later restart from resuming polling on its own.
                If MyBase.StopEvent.WaitOne(1, False) Then
                    Timeout = True
                    mPollReaderEvent.Reset()
                Else
                    ' While disconnected no events are processed, and each failed Initialize
                    ' sleeps before the next pass.
                    If Not Me.IsConnected Then
                        Me.Initialize()
                    Else
                        ' Drains the whole queue, so events that handlers enqueue themselves, such
                        ' as KillTagStop from TagKilled, are processed in the same pass.
                        Do While Not mEventQueue.IsEmpty
                            Me.ProcessEvent(mEventQueue.Dequeue())
                        Loop

                        ' With the poll event set, this returns 3 at once unless stop or queue
                        ' data is signalled. This turns the loop into a continuous read.
                        WaitResult = System.Threading.WaitHandle.WaitAny(WaitHandles, mWakeupInterval, False)
                        Select Case WaitResult
                            ' Nothing to do here: the next pass checks StopEvent or drains the
                            ' queue.
                            Case 0  ' StopEvent signalled
                            Case 1  ' EventQueue.DataAvailable
                            Case 2  ' kill tag event
                                ' The result is queued, not raised. The next drain handles
                                ' TagKilled or TagKillFailed, whose StopKillTag queues
                                ' KillTagStop, which resets the kill event in that same drain
                                ' before another attempt.
                                Dim ErrorMsg As String = Nothing
                                Dim KilledTag() As UShort = Nothing
                                If Me.KillTagWithEpcSelect(mTagToKill, KilledTag, ErrorMsg) Then
                                    mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.TagKilled, KilledTag))
                                Else
                                    mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.TagKillFailed, ErrorMsg))
                                End If

                            Case 3  ' poll reader
                                Me.GetReaderStatus(READ_RETRY_COUNT, 500)

                            ' Nothing was signalled for mWakeupInterval, so reading the
                            ' temperature serves as a link check. A failure disconnects, and the
                            ' next pass reconnects through Initialize.
                            Case System.Threading.WaitHandle.WaitTimeout
                                If Not mMercuryComm.GetTemp(mTempDegreesC) Then
                                    Me.SetState(CtrlState.Faulted)
                                    Me.Cleanup()
                                End If

                        End Select
                    End If
                End If

            Catch eEx As System.Exception
                ' The loop keeps running after an exception. The connection is left as it is, and
                ' the next pass retries.
                Me.SetState(CtrlState.Faulted)
                Logger.Log(Logger.LogLevel.Error, "Uncaught exception {0}", New Object() {eEx.Message})
            End Try

        Loop Until Timeout

        ' After a stop, disconnects, reports ConnectionStatusChanged(False) and returns to Idle.
        Me.Cleanup()

        Me.SetState(CtrlState.Idle)

    End Sub

    Private Sub ProcessEvent(ByVal Ev As CtrlEvent)
        Select Case Ev.EventId
            Case CtrlEventId.ReadTagStart
                ' Re-sends the current TxPower, Antenna and Gen2 settings, so changes made since
                ' connecting apply. The return value is not checked.
                Me.ConfigureMercuryComm()
                mPollReaderEvent.Set()
                mIsIdle = False
                Me.SetState(CtrlState.ReadingTag)
                ' Armed once. For example, StartReadTag(5000) leads to a ProcessTimeout about 5000
                ' ms later unless ReadTagStop disarms the timer first.
                mProcessTimeOutTimer.Change(mProcessTimeOut_ms, System.Threading.Timeout.Infinite)

            Case CtrlEventId.ReadTag
                Me.GetReaderStatus(READ_RETRY_COUNT, DirectCast(Ev.Data, UShort))

            Case CtrlEventId.ReadTagStop
                ' mReadTagStopped is set last, so a waiting caller sees the state already Idle.
                mProcessTimeOutTimer.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
                mPollReaderEvent.Reset()
                Me.SetState(CtrlState.Idle)
                mIsIdle = True
                mReadTagStopped.Set()

            Case CtrlEventId.KillTagStart
                mTagToKill = DirectCast(Ev.Data, String)
                mIsIdle = False
                Me.SetState(CtrlState.KillingTag)
                ' Applies the current power, antenna and Gen2 settings before the kill event lets
                ' the worker attempt the kill.
                Me.ConfigureMercuryComm()
                mKillTagEvent.Set()
                mProcessTimeOutTimer.Change(mProcessTimeOut_ms, System.Threading.Timeout.Infinite)

            Case CtrlEventId.TagKilled
                ' KillTagStop runs after this handler returns, later in the same drain, before
                ' KillTagResponse handlers would see another attempt.
                Me.StopKillTag()
                RaiseEvent KillTagResponse(Me, TryCast(Ev.Data, UShort()), True, Nothing)

            Case CtrlEventId.TagKillFailed
                Me.StopKillTag()
                ' Every failure path in KillTagWithEpcSelect sets ErrorMsg, so Data is a string
                ' here.
                RaiseEvent KillTagResponse(Me, Nothing, False, Ev.Data.ToString)

            Case CtrlEventId.KillTagStop
                mProcessTimeOutTimer.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
                mKillTagEvent.Reset()
                ' WaitOne does not reset a manual-reset event, so this only tests whether polling
                ' is active. When polling is inactive it blocks the worker for the full 2000 ms
                ' and then goes Idle. When polling is active the state becomes Stopped and mIsIdle
                ' is left unchanged.
                If Not mPollReaderEvent.WaitOne(2000, False) Then
                    mIsIdle = True
                    Me.SetState(CtrlState.Idle)
                Else
                    Me.SetState(CtrlState.Stopped)
                End If
                mKillTagStopped.Set()

            Case CtrlEventId.ProcessTimeout
                ' Clears only the poll event. Callers learn of the timeout through
                ' RFIDProcessTimeout.
                mIsIdle = True
                mPollReaderEvent.Reset()
                Me.SetState(CtrlState.Idle)
                RaiseEvent RFIDProcessTimeout(Me)
        End Select
    End Sub

    ''' <summary>
    ''' Raises StatusChange only when the state differs, so repeated Faulted calls notify once.
    ''' Handlers run before mCurrentState is updated.
    ''' </summary>
    Protected Sub SetState(ByVal NewState As CtrlState)
        If mCurrentState <> NewState Then
            RaiseEvent StatusChange(Me, NewState)
        End If

        mCurrentState = NewState
    End Sub

    ''' <summary>
    ''' After a successful connect the state stays as it was, Initializing or an earlier Faulted,
    ''' until an event changes it.
    ''' </summary>
    Private Sub Initialize()
        Dim LastConnectionError As String = Nothing
        ' 76800 is not in BaudRateList. A successful connect always overwrites it, and it is only
        ' read after a success.
        Dim LastBaudRate As Integer = 76800

        If Not String.IsNullOrEmpty(mSerialNumber) Then
            LastConnectionError = ConnectToDevice(mSerialNumber, LastBaudRate)
        ElseIf Not String.IsNullOrEmpty(mComPort) Then
            LastConnectionError = ConnectByCOMPort(mComPort, LastBaudRate)
        Else
            LastConnectionError = "No Com Port or Serial Number Provided"
        End If

        If Not String.IsNullOrEmpty(LastConnectionError) Then
            Me.SetState(CtrlState.Faulted)
            System.Threading.Thread.Sleep(THREAD_SLEEP_MS)
            Return
        End If

        ' A reader found at 115200 is switched to 9600. One found at 9600 is left alone.
        If LastBaudRate <> 9600 Then
            mMercuryComm.SetBaudRate(9600)
        End If

        ' Listeners may already have received True from the connect method. This raises it again,
        ' together with the reader information.
        If VerifyCommunication() Then
            RaiseEvent ConnectionStatusChanged(True)
            RaiseEvent ReaderInformationChange(Me, mMercuryComm.Info)
            mIsIdle = True
            Return
        End If

        ' Verification failed, so disconnect and report False. The next pass of ThreadMain retries
        ' from scratch.
        Cleanup()
    End Sub

    Private Function ConnectByCOMPort(ByVal ComPortName As String, ByRef BaudRate As Integer) As String
        If mMercuryComm Is Nothing Then
            mMercuryComm = New MercuryComm()
        Else
            ' Reuses the same MercuryComm object, dropping any earlier link before scanning the
            ' baud rates.
            mMercuryComm.Disconnect()
        End If

        If Not String.IsNullOrEmpty(ComPortName) Then
            For Each Baud As Integer In BaudRateList
                mMercuryComm.Connect(ComPortName, Baud)
                If mMercuryComm.IsConnected Then
                    BaudRate = Baud
                    Exit For
                End If
            Next
        End If

        ' Raised for success too, so listeners can see True before VerifyCommunication runs, then
        ' False from Cleanup if verification fails.
        RaiseEvent ConnectionStatusChanged(mMercuryComm.IsConnected)

        If Not mMercuryComm.IsConnected Then
            Return "Unable to connect to reader"
        Else
            Return Nothing
        End If
    End Function

    Private Function ConnectToDevice(ByVal DeviceSerialNumber As String, ByRef BaudRate As Integer) As String
        If mMercuryComm Is Nothing Then
            mMercuryComm = New MercuryComm()
        Else
            mMercuryComm.Disconnect()
        End If

        If Not String.IsNullOrEmpty(DeviceSerialNumber) Then
            ' If the device is not available, no baud rate is tried and the method reports "Unable
            ' to connect to reader".
            If RenleTro.CabineTRACK.AWC.MercuryCommExtensions.IsAvailable(DeviceSerialNumber) Then
                For Each Baud As Integer In BaudRateList
                    ' A new FTDI connection with 8 data bits, no parity and 1 stop bit is built
                    ' for each baud rate tried.
                    Dim Connection As FTDIUSBConnection = New FTDIUSBConnection(DeviceSerialNumber, Baud, FTDI.FTDI.Data_Bits.FT_BITS_8, FTDI.FTDI.Parity.FT_PARITY_NONE, FTDI.FTDI.Stop_Bits.FT_STOP_BITS_1)
                    mMercuryComm.Connect(Connection)
                    If mMercuryComm.IsConnected Then
                        BaudRate = Baud
                        Exit For
                    End If
                Next
            End If
        End If

        RaiseEvent ConnectionStatusChanged(mMercuryComm.IsConnected)

        If Not mMercuryComm.IsConnected Then
            Return "Unable to connect to reader"
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Clean up resources (close reader connection, release RFID hardware)
    ''' </summary>
    Private Function Cleanup() As Integer
        ' Reports False even when already disconnected, and always returns 0.
        If mMercuryComm IsNot Nothing AndAlso mMercuryComm.IsConnected Then
            mMercuryComm.Disconnect()
        End If

        RaiseEvent ConnectionStatusChanged(False)

        Return 0
    End Function

    Private Function VerifyCommunication() As Boolean
        ' The setup steps short-circuit, so the first failing step skips the rest and the method
        ' returns False.
        Dim retval As Boolean = True
        Dim CompatibleRegion As RegionCodes = RegionCodes.NorthAmerica

        ' The return value is not checked. CompatibleRegion starts as NorthAmerica, and whatever
        ' value it holds afterwards is passed to SetRegion.
        mMercuryComm.GetSupportedRegion(CompatibleRegion)

        retval = mMercuryComm.SetPowerLimits(65535)

        If retval Then retval = mMercuryComm.SetRegion(CompatibleRegion)

        If retval Then retval = mMercuryComm.SendReaderConfiguration(ReaderConfigCode.Antenna, 0)

        If retval Then retval = mMercuryComm.SendReaderConfiguration(ReaderConfigCode.MaxRssi, 1)

        ' Ends with ConfigureMercuryComm, so the property values in effect at connect time are
        ' sent to the reader.
        If retval Then retval = ConfigureMercuryComm()

        Return retval

    End Function

    ''' <summary>
    ''' Set the communication parameters - TxPower, Antenna, and Gen2 Parameters (Session, Q Value, Target, etc.)
    ''' </summary>
    ''' <returns>True if function succeeds, False if not.</returns>
    Private Function ConfigureMercuryComm() As Boolean
        Dim retval As Boolean = True

        ' Power is sent in hundredths of a dBm, so 27.5 becomes 2750. CUShort throws
        ' OverflowException for a negative result or one above 65535. The same value is used for
        ' writes.
        retval = mMercuryComm.SetReadTxPower(CUShort(mTxPower_dBm * 100))

        If retval Then retval = mMercuryComm.SetWriteTxPower(CUShort(mTxPower_dBm * 100))

        If retval Then retval = mMercuryComm.SetAntenna(mAntenna, mAntenna)

        ' The session and, below, the target are sent as the byte values of their enum members.
        ' Each parameter is sent only if all earlier ones succeeded.
        If retval Then retval = mMercuryComm.SendSingleGen2Parameter(ProtocolValue.Gen2, 0, Nothing, CByte(mGen2Session))

        If retval Then retval = mMercuryComm.SendSingleGen2Parameter(ProtocolValue.Gen2, &H12, CByte(1), Nothing)

        If retval Then retval = mMercuryComm.SendSingleGen2Parameter(ProtocolValue.Gen2, 1, CByte(1), CByte(mGen2Target))

        If retval Then retval = mMercuryComm.SendSingleGen2Parameter(ProtocolValue.Gen2, 2, Nothing, CByte(0))

        Return retval
    End Function

    ''' <summary>
    ''' Read the tags and raise the result
    ''' </summary>
    Private Sub GetCurrentInventory(Optional Timeout_ms As UShort = 500)
        ' Asks the reader to inventory for Timeout_ms, then fetches batches until GetTagsRemaining
        ' reports none. The event is raised even after an exception, with the tags collected so
        ' far.
        Dim TagList As New List(Of C1G2.RFIDTag)
        Dim ConcurrentTagList As New List(Of C1G2.RFIDTag)

        Dim TagCount As Byte
        Dim Success As Boolean = True
        Dim TagsRemaining As Integer = 0

        Try
            mMercuryComm.CheckConnection()
            Success = mMercuryComm.ReaderService(Timeout_ms, TagCount)

            If Success Then
                If TagCount > 0 Then
                    Do
                        Success = mMercuryComm.GetTagReadData(MetaDataFlags.All, TagList)

                        Success = mMercuryComm.GetTagsRemaining(TagsRemaining)

                        ConcurrentTagList.AddRange(TagList)
                    Loop While TagsRemaining > 0
                End If
            End If

            If Not Success Then
                ' A failure with LastReaderErrorCode 0 leaves the state unchanged.
                If mMercuryComm.LastReaderErrorCode <> 0 Then
                    Me.SetState(CtrlState.Faulted)
                End If
            End If

        Catch Ex As Exception
            'Log the exception to the log file
            Logger.Log(Logger.LogLevel.Error, "GetCurrentInventory: {0}", New Object() {Ex.Message})

            Me.SetState(CtrlState.Faulted)
        End Try

        'Raise the current tag list
        RaiseEvent RFIDTagsRead(Me, ConcurrentTagList)
    End Sub

    Private Sub GetReaderStatus(ByVal RetryCount As Byte, ByVal Timeout_ms As UShort)
        Dim ConcurrentTagList As New List(Of C1G2.RFIDTag)
        Dim TagList As New List(Of C1G2.RFIDTag)

        Dim TagCount As Byte = 0
        Dim Success As Boolean = True
        Dim TagsRemaining As Integer = 0

        Try
            mMercuryComm.CheckConnection()
            ' Runs one Gen2 read of the Reserved bank at word 0 on the configured antenna.
            ' TagCount receives the number of tags the reader holds.
            Success = mMercuryComm.SingleGen2Read(AntennaSelection.SetAntenna, C1G2.MemoryBank.Reserved, 0, RetryCount, Timeout_ms, TagCount)

            If Success Then
                If TagCount > 0 Then
                    Do
                        'Get any and all tags that may have been read
                        Success = mMercuryComm.GetTagReadData(MetaDataFlags.All, TagList)
                        For Each Tag As C1G2.RFIDTag In TagList
                            ' Keeps only tags that returned data from the read.
                            If ArrayEx.IsNotNullOrEmpty(Tag.TagData) Then
                                ConcurrentTagList.Add(Tag)
                            End If
                        Next

                        Success = mMercuryComm.GetTagsRemaining(TagsRemaining)
                    Loop While TagsRemaining > 0
                End If
            End If

            If Not Success Then
                If mMercuryComm.LastReaderErrorCode <> 0 Then
                    ' Error code &H400 leaves the state as it is. Any other nonzero code faults.
                    If mMercuryComm.LastReaderErrorCode <> &H400 Then
                        Me.SetState(CtrlState.Faulted)
                    End If
                End If
            End If

        Catch Ex As Exception
            'Log the exception to the log file
            Logger.Log(Logger.LogLevel.Error, "GetReaderStatus: {0}", New Object() {Ex.Message})

            Me.SetState(CtrlState.Faulted)
        End Try

        'Raise the current tag list
        RaiseEvent RFIDTagsRead(Me, ConcurrentTagList)
    End Sub

    ''' <summary>
    ''' Write the kill password to the single tag in the field with the specified EPC and kill it
    ''' </summary>
    Private Function KillTagWithEpcSelect(ByVal EpcValue As String, ByRef KilledTag() As UInt16, ByRef ErrorMsg As String) As Boolean
        Dim retval As Boolean
        Dim TagCount As Byte

        Try
            KilledTag = Nothing
            ErrorMsg = Nothing
            mMercuryComm.CheckConnection()

            If Not mMercuryComm.ReaderService(READ_RETRY_COUNT, TagCount) Then
                ErrorMsg = "Manager Failed To Get Reader Service"
                Return False
            End If

            If TagCount = 0 Then
                ErrorMsg = "No valid antenna connected to reader"
                Return False
            End If

            ' A count above 32 is reported as a retry failure, not as too many tags.
            If TagCount > 32 Then
                ErrorMsg = "No Reader Response - Retry Count Exceeded"
                Return False
            End If

            Dim Tags As List(Of C1G2.RFIDTag) = Nothing
            If Not mMercuryComm.GetTagReadData(MetaDataFlags.All, Tags) Then
                ErrorMsg = "No Response from Reader"
                Return False
            End If

            If Tags Is Nothing OrElse Tags.Count = 0 Then
                ErrorMsg = "No tags detected in reader field"
                Return False
            End If

            If Tags.Count > 1 Then
                ErrorMsg = "Multiple tags detected in reader field"
                Return False
            End If

            'Set up the selection to only send the kill command to the tag that matches what we came in with
            Dim SelectData As SelectFilter = Nothing
            Dim Tag As C1G2.RFIDTag = Tags(0)
            ' The comparison ignores case, so "3000abcd" matches "3000ABCD".
            If String.Compare(Tag.EpcData, EpcValue, True) <> 0 Then
                ErrorMsg = "Read of tag found EPC not matching selection criteria"
                Return False
            End If

            ' The filter is built from the EPC words the reader returned, so the write and the
            ' kill address only that tag.
            SelectData = New SelectFilter(SelectContents.MatchEpcSelect, False, False, &H20UI, CUShort(96), Tag.EpcArray)

            ' Writes at word 0 of the Reserved bank with a 500 ms timeout. The kill below uses the
            ' same filter and password.
            If Not mMercuryComm.WriteTagData(0UI, C1G2.MemoryBank.Reserved, 0UI, SelectData, KILL_PASSWORD_ARRAY, CUShort(500)) Then
                ErrorMsg = "Error attempting to write kill password: " & Error2String(mMercuryComm.LastReaderErrorCode)
                Return False
            End If

            If Not mMercuryComm.KillTag(KILL_PASSWORD, SelectData) Then
                ErrorMsg = "Error attempting to kill tag: " & Error2String(mMercuryComm.LastReaderErrorCode)
                Return False
            End If

            KilledTag = Tag.EpcWords
            retval = True

        Catch Ex As Exception
            ' The exception text is dropped. Callers receive only this fixed message.
            ErrorMsg = "Failed to read tag data for kill with exception"
            retval = False
        End Try

        Return retval
    End Function

    Private Sub ConfigureEventAndHardware()
        ' Faults when the link is not open. Otherwise it only republishes the reader information.
        If Not mMercuryComm.IsOpen Then
            Me.SetState(CtrlState.Faulted)
            Return
        End If

        RaiseEvent ReaderInformationChange(Me, mMercuryComm.Info)
    End Sub

    ''' <summary>
    ''' TimeOutCallback callback method for control thread timer
    ''' </summary>
    Private Sub TimeOutCallback(ByVal state As Object)
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.ProcessTimeout))
    End Sub

    ''' <summary>
    ''' Shared and independent of any instance: it uses its own MercuryComm, connects with that
    ''' class's default settings and always disconnects on success. Any exception yields False.
    ''' </summary>
    Public Shared Function DetectReader(ComPort As String) As Boolean
        Dim Result As Boolean = True

        Dim Reader As New MercuryComm()
        Try
            Reader.Connect(ComPort)
            Result = Reader.IsConnected  ' returns true if connection succeeded, false otherwise
            Reader.Disconnect()
        Catch Ex As System.Exception
            Result = False
        End Try

        Return Result
    End Function

End Class
