' Partial form code that drives an RFID validation run and supplies shared message-box helpers. A
' timer tick acts only while the reader is connected, and it moves the run forward by mode: in
' GatheringInfo, PrepareValidationRun resets the counters and switches to Printing; in Printing,
' StartReading starts a tag read, resets the validation fields and sets the next mode. The shared
' _runMode, the counters and _countedEpcs link these steps across ticks. Reader events can arrive
' off the UI thread, so their handlers repost themselves with BeginInvoke and log any exception.
' ValidateValidationItemNum checks a typed item number against the item records before a run.
Option Strict On
Option Explicit On

Imports DevExpress.XtraEditors
Imports RenleTro
Imports RenleTro.CabineTRACK.AWC
Imports RenleTro.FTDI
Imports Singletons

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ' ReaderControl holds our control to the THINGMAGIC M6.

    ' The following variable will hold our scanned item number.

    Private Shared Function BuildDialogResults(ByVal theButtons As MessageBoxButtons) As List(Of DialogResult)
        ' Results are added in the order the buttons appear, in a new list each call. For example,
        ' YesNoCancel gives Yes, No, Cancel. An unlisted value falls back to a single OK, so the
        ' list is never empty.
        Dim theResult As New List(Of DialogResult)

        Select Case theButtons
            Case MessageBoxButtons.AbortRetryIgnore
                theResult.Add(DialogResult.Abort)
                theResult.Add(DialogResult.Retry)
                theResult.Add(DialogResult.Ignore)

            Case MessageBoxButtons.OK
                theResult.Add(DialogResult.OK)

            Case MessageBoxButtons.OKCancel
                theResult.Add(DialogResult.OK)
                theResult.Add(DialogResult.Cancel)

            Case MessageBoxButtons.RetryCancel
                theResult.Add(DialogResult.Retry)
                theResult.Add(DialogResult.Cancel)

            Case MessageBoxButtons.YesNo
                theResult.Add(DialogResult.Yes)
                theResult.Add(DialogResult.No)

            Case MessageBoxButtons.YesNoCancel
                theResult.Add(DialogResult.Yes)
                theResult.Add(DialogResult.No)
                theResult.Add(DialogResult.Cancel)

            Case Else
                theResult.Add(DialogResult.OK)

        End Select

        Return theResult
    End Function

    ''' <summary>
    ''' Case expressions are checked in order and the first match wins. A code of 0 is matched
    ''' before the stored codes, and anything unmatched gets the last index.
    ''' </summary>
    Private Shared Function GetDefaultButtonIndex(ByVal theCode As Integer) As Integer
        Dim theIndex As Integer

        Select Case theCode
            Case 0
                theIndex = ResourceNumberReader.ReadInt32(1440)

            ' These Case values are read from ResourceNumberReader every time the function runs,
            ' not fixed at compile time, and the index returned for each case comes from the same
            ' source.
            Case ResourceNumberReader.ReadInt32(1432)
                theIndex = ResourceNumberReader.ReadInt32(1444)

            Case ResourceNumberReader.ReadInt32(1436)
                theIndex = ResourceNumberReader.ReadInt32(1448)

            Case Else
                theIndex = ResourceNumberReader.ReadInt32(1452)

        End Select
        Return theIndex
    End Function

    Private Shared Function GetDialogResultText(ByVal theResult As DialogResult) As String
        Dim theResultDescription As String

        ' Any value not listed falls to Case Else and returns "None", the same text as
        ' DialogResult.None, so callers cannot tell the two apart.
        Select Case theResult
            Case DialogResult.Abort
                theResultDescription = "Abort"

            Case DialogResult.Cancel
                theResultDescription = "Cancel"

            Case DialogResult.Ignore
                theResultDescription = "Ignore"

            Case DialogResult.No
                theResultDescription = "No"

            Case DialogResult.None
                theResultDescription = "None"

            Case DialogResult.OK
                theResultDescription = "OK"

            Case DialogResult.Retry
                theResultDescription = "Retry"

            Case DialogResult.Yes
                theResultDescription = "Yes"

            Case Else
                theResultDescription = "None"

        End Select
        Return theResultDescription
    End Function

    Private Shared Function GetAlignmentForOptions(ByVal theOptions As MessageBoxOptions) As ContentAlignment

        ' This is a flag test, so the alignment changes only when RightAlign is among the options.
        If (theOptions And MessageBoxOptions.RightAlign) <> 0 Then
            ' For example, RightAlign Or RtlReading gives MiddleRight, while DefaultDesktopOnly
            ' alone gives MiddleLeft.
            Return ContentAlignment.MiddleRight
        Else
            Return ContentAlignment.MiddleLeft
        End If
    End Function

    Private Sub HandleRunModeTick(ByVal sender As Object, ByVal e As EventArgs)

        ' While the reader control is missing or disconnected, the tick does nothing and _runMode
        ' keeps its value until a later tick. Modes other than these two are ignored.
        If Me.IsReaderConnected Then
            Select Case _runMode
                Case RunModes.GatheringInfo
                    PrepareValidationRun()

                Case RunModes.Printing
                    StartReading()

                Case Else

            End Select

        End If
    End Sub

    Private Sub PrepareValidationRun()

        ' This only acts while gathering info. Switching to Printing makes the next tick call
        ' StartReading instead.
        If RunModes.GatheringInfo = _runMode Then
            ' The counters are reset and _countedEpcs is cleared before the new run, so EPCs
            ' counted in an earlier run are not carried over into its totals.
            _passCount = 4
            _failCount = 2
            _countedEpcs.Clear()

            ' Next, set the controls.
            Me.txtDepth.Text = _passCount.ToString()
            Me.txtLabels.Text = _failCount.ToString()

            ' Next, start printing.
            SetRunMode(RunModes.Printing)

            ' Lastly enable the buttons appropriately.
            Me.tsbPrint.Enabled = True

            Me.tsbClearConfig.Enabled = False

            ' The antenna is set during this tick, so the reader is already configured when the
            ' next tick calls StartReading.
            Me.ReaderControl.Antenna = CType(ResourceNumberReader.ReadInt32(1492), RenleTro.RFID.ThingMagic.Antennas)

        End If

    End Sub

    Private Sub StartReading()

        If RunModes.Printing = _runMode Then
            ' We are ready to print.
            ' First configure the necessary fields.
            Me.tsbClearConfig.Enabled = False
            ' The tag read starts before the fields below are reset. The enabled state of tsbPrint
            ' then depends on whether the stored value is nonzero.
            Me.ReaderControl.StartReadTag(ResourceNumberReader.ReadInt32(1504))

            Me.txtValidateItemNumber.BackColor = SystemColors.Window
            Me.txtValidateItemNumber.ForeColor = Color.Black
            Me.tsbPrint.Enabled = ResourceNumberReader.ReadInt32(1508) <> 0

            Me.txtItemNumber.Text = Nothing
            Me.tslStatus.Text = String.Empty
            Me.txtID.Text = Nothing
            Me.lblScanning.BackColor = Color.White

            ' The next mode comes from a stored value. If that value is still Printing, every
            ' later tick calls StartReading again.
            SetRunMode(CType(ResourceNumberReader.ReadInt32(1512), RunModes))

        End If

    End Sub

    Protected Function ValidateValidationItemNum(ByVal Ctrl As Control) As Boolean
        ' Description, status and _currentItemNumber are cleared first, so they stay empty on
        ' every path that returns False.
        Me.lblValidateItemDescription.Text = Nothing
        Me.tslStatus.Text = String.Empty
        _currentItemNumber = Nothing

        ' Only a Nothing text counts as valid here. Empty or blank text trims to "", fails the
        ' dash test and returns False.
        If IsNothing(Ctrl.Text) Then
            ValidateValidationItemNum = True
        Else
            Dim theItemNumber As String = Ctrl.Text.Trim()

            ' Only trimmed text containing a dash, as item numbers do, is looked up. For example,
            ' "A-1" goes to TryGetItem, while "A1" fails validation without a lookup.
            If theItemNumber Like "*-*" Then
                ' First we need to look up the item record.
                Dim theRecord As ItemRecord = Nothing

                ' TryGetItem fills theRecord through its ByRef argument. theRecord is read only
                ' when the lookup succeeds.
                If Not TryGetItem(theItemNumber, theRecord) Then

                    ValidateValidationItemNum = False
                    Exit Function
                Else
                    ' The stored number and the status message use the number from the record, not
                    ' the typed text.
                    _currentItemNumber = theRecord.CALVENEXItemNumber

                    Me.lblValidateItemDescription.Text = theRecord.Description
                    Me.tslStatus.Text = String.Format("Configuration for item '{0}' not yet complete.  Please short reader, then scan or key in correct barcode now", theRecord.CALVENEXItemNumber)
                    ValidateValidationItemNum = True
                    Exit Function
                End If

            Else
                ValidateValidationItemNum = False
                Exit Function
            End If
        End If
    End Function

    Private Sub OnItemNumberChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' Each text change toggles the colours: red becomes yellow, and any other back colour
        ' becomes red. Starting from the Window colour that StartReading sets, successive edits
        ' give red, yellow, red and so on.
        If Me.txtValidateItemNumber.BackColor = Color.Red Then
            Me.txtValidateItemNumber.BackColor = Color.Yellow
            Me.txtValidateItemNumber.ForeColor = Color.Black
        Else
            Me.txtValidateItemNumber.BackColor = Color.Red
            Me.txtValidateItemNumber.ForeColor = Color.White
        End If

    End Sub

    Private ReadOnly Property IsReaderConnected As Boolean
        Get
            ' Checking for Nothing first keeps the property usable before a reader control exists.
            ' IsReaderConnected then returns False, and the tick handler does nothing.
            If ReaderControl Is Nothing Then
                Return False
            Else
                Return ReaderControl.IsConnected
            End If
        End Get
    End Property

    Private Sub NotifyConnectionChanged(ByVal state As Boolean)
        Try
            If Me.InvokeRequired Then
                ' BeginInvoke posts this same handler to the UI thread with the state boxed in an
                ' object array and returns at once, so RefreshReaderStatus and SwitchControls run later,
                ' on the UI thread.
                Me.BeginInvoke(New MXeControl.ConnectionStatusChangedDelegate(AddressOf Me.NotifyConnectionChanged), New Object() {state})
            Else
                Me.RefreshReaderStatus()
                Me.SwitchControls()
            End If
        Catch ex As Exception
            ' Exceptions are caught and logged with their message only, so a failure in this
            ' handler does not reach whoever raised the connection event.
            Logger.Log(CType(ResourceNumberReader.ReadInt32(1548), Logger.LogLevel), ResourceStringReader.ReadString(5097), New Object() {ex.Message})
        End Try
    End Sub

    Private Sub OnControlStateChanged(ByVal sender As MXeControl, ByVal state As MXeControl.CtrlState)
        Try
            If Me.InvokeRequired Then
                ' The arguments go into the array in the order of the delegate's parameters,
                ' because BeginInvoke passes them by position when it calls the handler on the UI
                ' thread.
                Me.BeginInvoke(New MXeControl.StatusChangeDelegate(AddressOf Me.OnControlStateChanged), New Object() {sender, state})
            End If
        Catch ex As Exception
            Logger.Log(CType(ResourceNumberReader.ReadInt32(1572), Logger.LogLevel), ResourceStringReader.ReadString(5200), New Object() {ex.Message})
        End Try
    End Sub

    Private Sub OnReaderInformationChanged(ByVal sender As MXeControl, ByVal info As RenleTro.RFID.ThingMagic.ReaderInformation)
        Try
            If Me.InvokeRequired Then
                ' As in the handler above, sender and info are packed in parameter order, and the
                ' repost returns at once without waiting for the UI thread.
                Me.BeginInvoke(New MXeControl.ReaderInformationChangeDelegate(AddressOf Me.OnReaderInformationChanged), New Object() {sender, info})
            End If
        Catch ex As Exception
            Logger.Log(CType(ResourceNumberReader.ReadInt32(1596), Logger.LogLevel), ResourceStringReader.ReadString(5283), New Object() {ex.Message})
        End Try
    End Sub

End Class
