' Drives a Zebra label printer over Ethernet or a serial link from a background thread, so callers
' never wait on printer I/O. Callers queue label formats; ThreadMain, the thread body run through
' ThreadManager, reconnects and initializes the printer whenever it is not connected, then drains
' the queue and reports each label through LabelPrinted. After draining, the thread waits on the
' end signal and the queue's wait handle; a queue signal triggers a status check, and a failed
' check marks the control Faulted and closes the connection. State moves only through SetState,
' which raises StatusChange on each real change.
Imports System.Threading
Imports RenleTro
Imports RenleTro.IO
Imports CabineTRACK.LabelPrinter
Imports RenleTro.Utility
Imports RenleTro.Persistence
Imports RenleTro.Threading
Imports RenleTro.Logger


Public Class PrinterControl
	Inherits ThreadManager

#Region " Fields & Structures "

	''' <summary>
	''' Used only by the one-argument SetCommPort.
	''' </summary>
	Private Const DefaultBaudRate As Integer = 9600
	Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
	Public Event PrintQueueEmpty As PrintQueueEmptyDelegate
	Public Event LabelPrinted As LabelPrintedDelegate
	Public Event StatusChange As StatusChangeDelegate

	Public Delegate Sub ConnectionStatusChangedDelegate(ByVal sender As PrinterControl, ByVal IsConnected As Boolean)
	Public Delegate Sub PrintQueueEmptyDelegate(ByVal sender As PrinterControl)
	Public Delegate Sub LabelPrintedDelegate(ByVal sender As PrinterControl, ByVal Status As Boolean, ByVal Reply As String)
	Public Delegate Sub StatusChangeDelegate(ByVal sender As PrinterControl, ByVal Status As PrinterControl.CtrlState)

	''' <summary>
	''' 250000 ms, about 4 minutes 10 seconds, is the longest the thread waits on an empty queue
	''' before starting another pass.
	''' </summary>
	Private Const QueueEmptyTimeOut As Integer = 250000
	''' <summary>
	''' Every pass first waits 60000 ms for the end signal. This also spaces out reconnect attempts
	''' after a failed start.
	''' </summary>
	Private Const StatusUpdateTimeOut As Integer = 60000

	Private syncObj As Object = New Object

	Private mThread As System.Threading.Thread

	Private bLastConnectionStatus As Boolean = True 'Let's start by assuming the the pritner is connected, this will get straighten up later.
	Private bLastPrintStatus As Boolean = True 'Asume command to pritner is successfull by default
	Private bTagExpected As Boolean = False

	'Data members
	Protected mPrinter As ZebraComm
	Protected mIPAddress As String
	Protected mPortName As String
	Protected mBaudRate As Integer
	Protected mConfig As ZebraConfig
	''' <summary>
	''' Starts as Stopped and should be changed only through SetState, so StatusChange is raised for
	''' every real change.
	''' </summary>
	Protected mCurrentState As CtrlState = CtrlState.Stopped
	''' <summary>
	''' Filled from any thread by the public SendLabelFormat and drained by the worker thread in
	''' ThreadMain.
	''' </summary>
	Protected mEventQueue As BlockingQueue(Of CtrlEvent)

	Private mLastReply As String = Nothing
	Private mQueueCount As Integer = 0

	Public Enum CtrlState
		Idle
		Initializing
		PrintingLabel
		Stopped
		Faulted
	End Enum

	Public Enum CtrlEventId
		PrintLabel
		PrinterError
	End Enum

	''' <summary>
	''' For PrintLabel, Data holds the label format string; for PrinterError, it holds a value read
	''' with CBool, where False closes the connection.
	''' </summary>
	Public Class CtrlEvent
		Public EventId As CtrlEventId
		Public Data As Object

		Public Sub New(ByVal EventId As CtrlEventId)
			Me.New(EventId, Nothing)
		End Sub


		Public Sub New(ByVal EventId As CtrlEventId, ByVal Data As Object)
			Me.EventId = EventId
			Me.Data = Data
		End Sub

		''' <summary>
		''' An event with no Data prints its id alone; with Data it prints, for example,
		''' "PrinterError - False".
		''' </summary>
		Public Overrides Function ToString() As String
			Dim sString As String = Me.EventId.ToString

			If Not Me.Data Is Nothing Then _
				sString = sString & " - " & Me.Data.ToString

			Return sString

		End Function

	End Class


#End Region


	''' <summary>
	''' An IP address takes precedence over a port name, and the baud rate is kept only on the
	''' serial branch. If neither is set, no connection is ever opened, and each start attempt fails
	''' at initialization.
	''' </summary>
	Public Sub New(ByVal Config As ZebraConfig)

		If Not isNothing(Config.IPAddress) Then

			mIPAddress = Config.IPAddress
			mPortName = Nothing

		ElseIf Not isNothing(Config.PortName) Then

			mIPAddress = Nothing

			mPortName = Config.PortName
			mBaudRate = Config.BaudRate

		End If

		mConfig = Config
		mEventQueue = New BlockingQueue(Of CtrlEvent)(13500)

	End Sub

	Public Overrides ReadOnly Property Name As String
		Get
			Return "RTF Printer Control"
		End Get

	End Property

    ''' <summary>
    ''' Stays False until the first open creates mPrinter, so the thread's first pass always runs
    ''' StartPrinterControl.
    ''' </summary>
    Public ReadOnly Property IsConnected As Boolean
        Get
            If mPrinter IsNot Nothing Then
                Return mPrinter.IsConnected
            Else
                Return False
            End If
        End Get
    End Property

	Public ReadOnly Property PrinterAddress As String
		Get
			If isNothing(Me.mIPAddress) = False Then Return Me.mIPAddress

			Return Me.mPortName

		End Get

	End Property

	''' <summary>
	''' Only the port name and baud rate are stored; OpenPrinterControl always connects with even
	''' parity, 7 data bits and one stop bit. The IP address is not cleared, so a configured IP
	''' still wins over the port.
	''' </summary>
	Public Function SetCommPort(ByVal PortName As String, ByVal BaudRate As Integer, ByVal Parity As System.IO.Ports.Parity,
						  ByVal DataBits As Integer, ByVal StopBits As System.IO.Ports.StopBits, ByVal Handshake As System.IO.Ports.Handshake) As Boolean

		Me.mPortName = PortName
		mBaudRate = BaudRate
		Return True

	End Function

	Public Function SetCommPort(ByVal PortName As String, ByVal BaudRate As Integer) As Boolean
		Return Me.SetCommPort(PortName, BaudRate, System.IO.Ports.Parity.Even, 7, System.IO.Ports.StopBits.One, System.IO.Ports.Handshake.None)
	End Function


	Public Function SetCommPort(ByVal PortName As String) As Boolean
		' DefaultBaudRate (9600) is used when only a port name is given.
		Return Me.SetCommPort(PortName, DefaultBaudRate, System.IO.Ports.Parity.Even, 7, System.IO.Ports.StopBits.One, System.IO.Ports.Handshake.None)
	End Function


	''' <summary>
	''' Clears the port so PrinterAddress reports the IP. The new address is used only at the next
	''' reconnect, because connections open only in StartPrinterControl.
	''' </summary>
	Public Sub SetIPAddress(ByVal IPAddress As String)
		Me.mPortName = Nothing
		Me.mIPAddress = IPAddress
	End Sub

	''' <summary>
	''' Sends three commands in order and stops at the first failure. On failure, that command's
	''' reply moves into ErrorMsg and RXD becomes Nothing; on success, RXD holds the reply to the
	''' last command.
	''' </summary>
	Private Function GetPrinterStatus(ByVal Printer As ZebraComm,
									 ByRef RXD As String,
								   ByRef ErrorMsg As String) As Boolean

		Dim bSuccess As Boolean = False

		' Returns before touching RXD or ErrorMsg, so both keep the caller's values.
		If Not Printer.IsConnected Then Return False 'can't get status if printer is not connected.

        ' If "~HQ" commands works, we consider the printer in basic working order, ignore the errors detailed in ERR and ES.

		If Printer.SendCommand(Std.ZebraSupported.PING, RXD) Then 'HiHi
            If Printer.SendCommand(Std.ZebraSupported.LABEL_STATUS, RXD) Then 'HS
                If Printer.SendCommand(Std.ZebraSupported.SYSTEM_STATUS, RXD) Then

                    bSuccess = True

                Else
                    ErrorMsg = RXD
                    RXD = Nothing
                End If
            Else
                ErrorMsg = RXD
                RXD = Nothing
            End If
		Else
			ErrorMsg = RXD
            RXD = Nothing
        End If

		Return bSuccess
    End Function
#Region " Public Usage Methods "
	''' <summary>
	''' Only queues the label; it is printed later on the worker thread, and the result arrives
	''' through LabelPrinted.
	''' </summary>
	Public Sub SendLabelFormat(ByVal LabelFormat As String)
		Me.mEventQueue.Enqueue(New PrinterControl.CtrlEvent(PrinterControl.CtrlEventId.PrintLabel, LabelFormat))
	End Sub

	Public Function GetQueueCount() As Integer
		Return Me.mQueueCount
	End Function

#End Region

#Region " Thread "
	'Thread Body
	Protected Overrides Sub ThreadMain()

		Dim ReadString As String = Nothing 'Input from buffer
		' WaitAny returns an index into this array, so index 0 means the end signal and
		' WAIT_OBJECT_0 + 1 means the queue was signalled.
		Dim waitHandles() As WaitHandle = {Me.EndThread, Me.mEventQueue.WaitHandle}

		Dim bEndThread As Boolean = False
		Dim waitResult As Integer = RenleTro.Win32.WaitConstants.WAIT_TIMEOUT

        Do
            Try

                ' Each pass begins with this wait. A label queued while the thread idles in
                ' WaitAny first causes a status check, then waits up to 60 s here before it is
                ' drained and printed.
                If (Me.EndThread.WaitOne(StatusUpdateTimeOut, False)) Then
                    bEndThread = True
                    Exit Do
                End If

                ' If the printer is not connected, we (re)connect it.
                If Not Me.IsConnected Then
                    ' Continue Do skips draining, so even after a successful start, queued labels
                    ' wait for the next pass and another 60 s wait.
                    Call Me.StartPrinterControl()
                    Continue Do
                End If

                ' Events added while draining are also handled before the thread waits again.
                Do Until Me.mEventQueue.IsEmpty
                    Call Me.ProcessThreadEvent(Me.mEventQueue.Dequeue)
                Loop

                waitResult = WaitHandle.WaitAny(waitHandles, QueueEmptyTimeOut, True)

                ' Looks like we've been idle for a while but have gotten a queue empty notification.
                ' Lets make sure the printer is connected and initialized or what ever appropriate.
                If (waitResult = Win32.WaitConstants.WAIT_TIMEOUT) OrElse (waitResult = Win32.WaitConstants.WAIT_ABANDONED) Then Continue Do


                If (waitResult = Win32.WaitConstants.WAIT_OBJECT_0 + 1) Then
                    ' Nothing is passed for the error message, so failure text is discarded; only
                    ' the Faulted state and the closed connection show the failure.
                    If Not Me.GetPrinterStatus(mPrinter, ReadString, Nothing) Then
                        Call Me.SetState(CtrlState.Faulted)
                        Call Me.ClosePrinterControl()
                    End If
                End If

            Catch ex As Exception
                ' An exception does not end the loop or close the connection; the next pass checks
                ' IsConnected again.
                Me.SetState(CtrlState.Faulted)
                WriteToLog(LogLevel.Error, "Fault occurred in Printer Control Thread. [{0}]", ex.Message)
            End Try

        Loop Until bEndThread

		'Clean Up
		'Loop exited due to thread shutdown, Cleanup would go here.

		Call Me.ClosePrinterControl()
		Me.SetState(CtrlState.Stopped)
	End Sub

	Private Sub ProcessThreadEvent(ByVal evt As CtrlEvent)

        Select Case evt.EventId
            Case PrinterControl.CtrlEventId.PrintLabel
                Call Me.SetState(CtrlState.PrintingLabel)

                Dim sLastMessage As String = Nothing
                ' The two-argument call picks the private overload. TryCast yields Nothing when
                ' Data is not a String.
                Dim bStatus As Boolean = Me.SendLabelFormat(TryCast(evt.Data, String), sLastMessage)

                ' Raised whether or not printing succeeded; on failure the reply is Nothing.
                RaiseEvent LabelPrinted(Me, bStatus, sLastMessage)

            Case PrinterControl.CtrlEventId.PrinterError
                Call Me.SetState(CtrlState.Faulted)
                ' False closes the connection; either value is logged.
                Me.ChangeControlState(CBool(evt.Data))

        End Select

    End Sub
    ''' <summary>
    ''' For example, Faulted to Faulted raises nothing, while Idle to PrintingLabel raises
    ''' StatusChange once.
    ''' </summary>
    Protected Sub SetState(ByVal NewState As CtrlState)
        If Me.mCurrentState <> NewState Then
            RaiseEvent StatusChange(Me, NewState)
        End If
        Me.mCurrentState = NewState
    End Sub

#End Region

#Region " Initialize & Shutdown "

    ''' <summary>
    ''' This procedire is responsible for bringing the printer control from a fault state to an initializeed/ready state or an idle state
    ''' </summary>

    Private Sub StartPrinterControl()
        Me.SetState(PrinterControl.CtrlState.Initializing)

        ' Starts True so that, with no address set, the code falls through to InitPrinter, which
        ' fails because nothing is connected.
        Dim ControlIsOpen As Boolean = True

        ' we're stopping and starting the port.. in order to ensure a good connection.


        If Not isNothing(Me.mIPAddress) Then
            'open printer control at ip address
            ControlIsOpen = OpenPrinterControl(Me.mIPAddress)

        ElseIf Not isNothing(Me.mPortName) Then
            ControlIsOpen = OpenPrinterControl(Me.mPortName, Me.mBaudRate)
        End If

        If Not ControlIsOpen Then
            Me.SetState(PrinterControl.CtrlState.Faulted)
            WriteToLog(LogLevel.Error, "Printer Control Startup Serve remote socket error.")
            Return
        End If

        ' Initialization sends the configured PrintHead through the overload taking a string.
        If Me.InitPrinter = True Then
            Me.bLastConnectionStatus = True
            RaiseEvent ConnectionStatusChanged(Me, True)
            Me.SetState(CtrlState.Idle)
        Else

            ' After a failed initialization, the state stays Initializing, and the thread retries
            ' after the next 60 s wait.
            Me.ClosePrinterControl()


        End If


    End Sub

    ''' <summary>
    ''' Reuses one ZebraComm for the whole life of the control; an existing instance is disconnected
    ''' before connecting again on fixed port 9100.
    ''' </summary>
    Private Function OpenPrinterControl(ByVal IPAddress As String) As Boolean
        If mPrinter Is Nothing Then
            mPrinter = New ZebraComm
            AddHandler mPrinter.ConnectionStatusChanged, AddressOf Me.PrinterConnectionStatusChanged
        Else
            mPrinter.Disconnect()
        End If

        Return mPrinter.ConnectEthernet(IPAddress, 9100)

    End Function

    Private Function OpenPrinterControl(ByVal PortName As String, ByVal BaudRate As Integer) As Boolean
        If mPrinter Is Nothing Then
            mPrinter = New ZebraComm
            AddHandler mPrinter.ConnectionStatusChanged, AddressOf Me.PrinterConnectionStatusChanged
        Else
            mPrinter.Disconnect()
        End If

        Return mPrinter.ConnectSerial(PortName, BaudRate, System.IO.Ports.Parity.Even, 7, System.IO.Ports.StopBits.One)
    End Function

    ''' <summary>
    ''' Raises ConnectionStatusChanged(False) on every call, even when already disconnected.
    ''' mPrinter is kept, so the next open reuses it.
    ''' </summary>
    Private Sub ClosePrinterControl()

        RaiseEvent ConnectionStatusChanged(Me, False)
        Me.bLastConnectionStatus = False

        'clean up after ourself
        If Me.mPrinter IsNot Nothing Then
            RemoveHandler Me.mPrinter.ConnectionStatusChanged, AddressOf PrinterConnectionStatusChanged
            If Me.mPrinter.IsConnected Then Me.mPrinter.Disconnect()
        End If

    End Sub


    Protected Function InitPrinter() As Boolean
        Return Me.InitPrinter(Me.mConfig.PrintHead)
    End Function

    ''' <summary>
    ''' Returns False, without throwing, when the printer is not connected or InitializeLabel fails
    ''' or throws; an exception is logged first.
    ''' </summary>
    Private Function InitPrinter(ByVal PrinterHead As String) As Boolean

        Dim bSuccess As Boolean = False

        Try
            bSuccess = Me.IsConnected

            If bSuccess Then bSuccess = Me.mPrinter.InitializeLabel(PrinterHead)
        Catch e As Exception
            WriteToLog(LogLevel.Error, "Fault occurred in Printer Initialization routine. [{0}]", e.Message)
            bSuccess = False
        End Try

        Return bSuccess

    End Function
#End Region

#Region " Low Level Communicaiton "

    ''' <summary>
    ''' The label format goes through InitializeLabel, the same path the print head string takes at
    ''' startup. SendLabel is then called with 1, and its return becomes the reply. The result is
    ''' True whenever InitializeLabel succeeded, whatever the reply says.
    ''' </summary>
    Private Function SendLabelFormat(ByVal LabelFormat As String,
                                        ByRef ReplyValue As String) As Boolean

        ReplyValue = Nothing

        If Me.InitPrinter(LabelFormat) Then

            ReplyValue = Me.mPrinter.SendLabel(1)

            SendLabelFormat = True
        Else
            SendLabelFormat = False
        End If

    End Function

    Private Sub ChangeControlState(ByVal NewState As Boolean)
        'Log control state change
        If Not NewState Then
            Me.ClosePrinterControl()
        End If

        ' The message uses mIPAddress, so on a serial link the address part is empty.
        WriteToLog(LogLevel.Informational, "RTF Label Printer {0} contorl {1}.", mIPAddress, If(NewState, "opened", "closed"))
    End Sub

    Private Sub PrinterConnectionStatusChanged(ByVal sender As ZebraComm, ByVal bStatus As Boolean)
    End Sub

    Private Sub OnPrintQueueEmpty()
        RaiseEvent PrintQueueEmpty(Me)
    End Sub

    Private Sub OnPrinterIdle()
    End Sub


#End Region
End Class
