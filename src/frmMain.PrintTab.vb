Imports RenleTro
Imports RenleTro.Zebra.BarcodeEngine

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Private Member Variables"

    'Keep track of the current state of the printer
    'Handle tags and log

#End Region

#Region "HandleBarcodeRead"

    Protected Sub HandleBarcodeRead(ByVal Barcode As BarcodeScanData)

        Dim strBarcodeText As String = FormatBarcodeText(Barcode.ToString())
        Dim eBarcodeType As BarcodeDataType = Barcode.BarcodeDataType

        If eBarcodeType = BarcodeDataType.Code128 Then

            If strBarcodeText.StartsWith(My.Resources.Log_CALVENEXItemPrefix) Then

                'Get the positions of the first and last dash
                Dim firstDash As Integer = strBarcodeText.IndexOf(My.Resources.Grammar_Dash)
                ' When the text holds a single dash, both positions are the same, so the RSI
                ' field gets the text before it and the CALVENEX field the text after it. For
                ' text shaped P1-P2-P3, the RSI field gets P1 and the CALVENEX field gets P3,
                ' and P2 is not used.
                Dim lastDash As Integer = strBarcodeText.LastIndexOf(My.Resources.Grammar_Dash)

                ' IndexOf returns -1 only when there is no dash at all, and then LastIndexOf
                ' is -1 too, so both checks reject the same input.
                If firstDash = -1 OrElse lastDash = -1 Then
                    Logger.Log(Logger.LogLevel.Error, My.Resources.Log_UnknownBarcode, New Object() {Barcode.ToString(), Barcode.BarcodeDataType, lblExpectedCALVENEXItemNumber.Text})
                    MessageBox.Show(String.Format(My.Resources.Error_CantParseItemNumberAndQuantity, strBarcodeText), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, 0)
                    Exit Sub
                Else

                    Select Case _runMode
                        Case RunModes.TAG
                            txtPrintRSIItemNumber.Text = strBarcodeText.Substring(0, firstDash)
                            txtPrintSONumber.Text = strBarcodeText.Substring(lastDash + 1)
                        Case RunModes.ASSISTED
                            ' Assisted mode takes only the part before the first dash and
                            ' ignores the rest.
                            cboRSINumber.Text = strBarcodeText.Substring(0, firstDash)
                    End Select
                End If
            ElseIf strBarcodeText.StartsWith(My.Resources.Log_RSIItemPrefix) Then
                Select Case _runMode
                    Case RunModes.TAG
                        'Tag RSI item number
                        txtPrintRSIItemNumber.Text = strBarcodeText
                    Case RunModes.ASSISTED
                        cboRSINumber.Text = strBarcodeText
                End Select
            Else
                'Unknown barcode content
                Logger.Log(Logger.LogLevel.Error, My.Resources.Log_UnknownBarcode, New Object() {Barcode.ToString(), Barcode.BarcodeDataType, lblExpectedCALVENEXItemNumber.Text})
                MessageBox.Show(String.Format(My.Resources.Error_CantParseItemNumberAndQuantity, strBarcodeText), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, 0)
            End If
        Else
            If strBarcodeText.StartsWith(My.Resources.Log_RSIItemPrefix) Then
                Select Case _runMode
                    Case RunModes.TAG
                        txtPrintRSIItemNumber.Text = strBarcodeText
                    Case RunModes.ASSISTED
                        cboRSINumber.Text = strBarcodeText
                End Select
            End If

            ' This test runs separately from the RSI-prefix test above, so text matching both
            ' prefixes fills both fields.
            If strBarcodeText.StartsWith(My.Resources.Log_QuantityPrefix) Then
                Select Case _runMode
                    Case RunModes.TAG
                        txtPrintQty.Text = strBarcodeText
                End Select
            ElseIf strBarcodeText.StartsWith(My.Resources.Log_CALVENEXNumberPrefix) Then
                ' The scanned CALVENEX number replaces the field only while the field still
                ' equals the expected number. Any other state is logged and reported as a tag
                ' mismatch.
                If lblExpectedCALVENEXItemNumber.Text = txtPrintSONumber.Text Then
                    txtPrintSONumber.Text = strBarcodeText
                Else
                    Logger.Log(Logger.LogLevel.Error, My.Resources.Log_TagMismatch, New Object() {Barcode.ToString(), Barcode.BarcodeDataType, lblExpectedCALVENEXItemNumber.Text})
                    MessageBox.Show(String.Format(My.Resources.Error_TagMismatch, strBarcodeText), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, 0)
                End If
            End If
        End If
    End Sub

#End Region

#Region "RunMode"

    Private Sub SetRunMode(ByVal eMode As RunModes)
        _runMode = eMode
        UpdateRunModeControls()
    End Sub

#End Region

#Region "ValidateRSIItemNum"

    Protected Function ValidateRSIItemNum(Ctrl As Control) As Boolean
        'Clear out our key fields
        lblPrintAWCItemNumber.Text = Nothing
        lblPrintItemDescription.Text = Nothing

        ' The labels were cleared above, so any False result leaves them blank.
        If String.IsNullOrWhiteSpace(Ctrl.Text) Then
            Return False
        Else
            'Make sure we have an RSI item number w/ CALVENEX item number
            Dim strRSIItemNum As String = FormatBarcodeText(Ctrl.Text)

            If strRSIItemNum.StartsWith(My.Resources.Log_RSIItemPrefix) Then
                Dim sirRSIItem As ItemRecord = Nothing
                ' The function returns True only when the text has the RSI prefix and the item
                ' is found. Only on success is the foil type reset to 0.
                If TryGetItem(strRSIItemNum, sirRSIItem) Then
                    lblPrintAWCItemNumber.Text = sirRSIItem.CALVENEXItemNumber
                    lblPrintItemDescription.Text = sirRSIItem.Description
                    _tagManager.ProcessCode = 0
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If

    End Function

#End Region

#Region "PrinterStatus"

    Private ReadOnly Property IsPrinterReady As Boolean
        Get
            ' With no printer control the printer counts as not ready.
            If _printerControl Is Nothing Then Return False
            Return _printerControl.IsConnected
        End Get
    End Property

#End Region

#Region "PrinterEvents"

    Private Sub OnConnectionStatusChanged(ByVal priPrinter As PrinterControl, ByVal bIsReady As Boolean)
        ' Printer callbacks can arrive off the UI thread. BeginInvoke queues the same call
        ' with the same arguments on the UI thread and returns without waiting.
        If InvokeRequired Then
            BeginInvoke(New PrinterControl.ConnectionStatusChangedDelegate(AddressOf OnConnectionStatusChanged), New Object() {priPrinter, bIsReady})
        Else
            RefreshPrinterStatus()
        End If
    End Sub

    Private Sub OnPrintQueueEmpty(ByVal priPrinter As PrinterControl)
        Throw New NotImplementedException()
    End Sub

    Private Sub OnLabelPrinted(ByVal priPrinter As PrinterControl, ByVal isLabelPrinted As Boolean, ByVal strErrorMessage As String)
        If InvokeRequired Then
            BeginInvoke(New PrinterControl.LabelPrintedDelegate(AddressOf OnLabelPrinted), New Object() {priPrinter, isLabelPrinted, strErrorMessage})
        Else
            ProcessLabelReply(isLabelPrinted, strErrorMessage)
        End If
    End Sub

    Private Sub OnPrinterStateChanged(ByVal priPrinter As PrinterControl, ByVal eCurrentState As PrinterControl.CtrlState)
    End Sub

#End Region

#Region "EitherPrintEvent"

    Private Sub OnStartRunClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        'Get info on the item to print
        Dim sirRSIItem As ItemRecord = Nothing
        Dim bFound As Boolean = TryGetItem(txtPrintRSIItemNumber.Text, sirRSIItem)
        Dim nQuantity As Integer
        ' When the item is not found or the quantity is not a whole number, no new run is
        ' created and any earlier run stays in place.
        If Not bFound OrElse Not Integer.TryParse(txtPrintQty.Text, nQuantity) Then Exit Sub

        ' Fractional width and length are rounded half to even, so 2.5 becomes 2.
        _printRun = New PrintRun(sirRSIItem.ELDENIAItemNumber, txtPrintSONumber.Text, CInt(sirRSIItem.Width), CInt(sirRSIItem.Length), sirRSIItem.CALVENEXItemNumber, nQuantity)

        HideMessagePanel()
        _tagManager.ItemNumber = _printRun.CALVENEXNumber

        'Set the controls for the run
        btnLabel.Enabled = False
        btnPrintPause.Text = My.Resources.Button_AllFields
        btnPrintPause.Enabled = True
        cboOverallScalingMode.Enabled = False
        cboPrinterTray.Enabled = False

        ProgressBarControl1.Position = 0
        ' The progress bar runs from 0 up to the run's quantity.
        ProgressBarControl1.Properties.Maximum = _printRun.PrintQuantity
        lblPrintingLabels.Text = String.Format(My.Resources.Status_PrintQuantity, _printRun.PrintQuantity)

        ' Every new run starts at all fields, which matches the button text set above.
        _printingLevel = PrintingLevel.AllFields
        PrintNextLabel()

    End Sub

    ''' <summary>
    ''' This only switches between the two levels. Any other level leaves both the level and the
    ''' button unchanged.
    ''' </summary>
    Private Sub TogglePrintingLevel(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Select Case _printingLevel
            Case PrintingLevel.AllFields
                _printingLevel = PrintingLevel.QuantityOnly
                btnPrintPause.Text = My.Resources.Button_QuantityOnly
            Case PrintingLevel.QuantityOnly
                _printingLevel = PrintingLevel.AllFields
                ' The next label is printed only when switching back to all fields.
                PrintNextLabel()
                btnPrintPause.Text = My.Resources.Button_AllFields
        End Select
    End Sub

#End Region

End Class
