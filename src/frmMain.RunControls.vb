Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Scanned or typed text as it is compared: trimmed and upper case.
    ''' </summary>
    Private Function FormatBarcodeText(ByVal Text As String) As String
        Return Text.Trim().ToUpperInvariant()
    End Function

    ''' <summary>
    ''' Takes the label format from the template the settings name (DEFAULT_TEMPLATE where none is
    ''' named) and starts loading the items in the background, with the window disabled and the
    ''' loading panel shown until OnWorkerCompleted.
    ''' </summary>
    Private Sub LoadApplicationSettings()
        Dim template As String = App.Configuration.LabelTemplatePath
        RTFLabel.LabelFormat = If(String.IsNullOrEmpty(template), RTFLabel.DEFAULT_TEMPLATE, IO.File.ReadAllText(template))

        ' Under Mono a window disabled before it is first shown takes no input once enabled
        ' again, so the disabling is queued; it still runs before OnWorkerCompleted.
        BeginInvoke(New MethodInvoker(Sub() Me.Enabled = False))
        ppLoading.Visible = True
        ppLoading.BringToFront()
        bgwRetrieveRFIDTable.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' The validation tab's start/stop button: starting lets HandleRunModeTick set the reader up
    ''' and start reading; stopping ends the reading.
    ''' </summary>
    Private Sub HandleStartStopClick(ByVal sender As Object, ByVal e As EventArgs)
        _isRunning = Not _isRunning
        If _isRunning Then
            SetRunMode(RunModes.GatheringInfo)
        Else
            ReaderControl.StopReadTag()
            SetRunMode(RunModes.None)
        End If
    End Sub

    Private Sub UpdateRunModeControls()
        _startButton.Text = If(_isRunning, "Stop", "Start")
        txtValidateItemNumber.Enabled = Not _isRunning
    End Sub

    ''' <summary>
    ''' The start/stop button works while the reader is connected and an item is chosen, and
    ''' always to stop a run.
    ''' </summary>
    Private Sub SwitchControls()
        _startButton.Enabled = _isRunning OrElse (IsReaderConnected AndAlso _currentItemNumber IsNot Nothing)
    End Sub

    Private Sub ItemControlValidated(ByVal Ctrl As Control, ByVal IsValid As Boolean)
        Ctrl.BackColor = If(IsValid, SystemColors.Window, Color.MistyRose)
    End Sub

    Private Sub ResultsControlValidated(ByVal Ctrl As Control, ByVal IsValid As Boolean)
        SwitchControls()
    End Sub

End Class
