' Sets up the main form when it loads. It applies settings, picks the starting tab, and starts the
' printer and RFID reader controls with their event handlers. It then builds shift and tag
' tracking and registers field validators. Barcode scanners come from a scanner engine whose read
' and connection events are moved onto the UI thread before they are handled.
' LoadApplicationSettings runs before the first read of App.Configuration, and ShiftManager is
' built before the TagManager that receives it. Item numbers are padded with spaces and then
' checked again against the item pattern.
Imports System.Text.RegularExpressions
Imports RenleTro
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.CabineTRACK.CALVENEX.Shift_Manager
Imports RenleTro.Logger
Imports RenleTro.Windows.Forms
Imports RenleTro.Zebra.BarcodeEngine

Partial Public Class frmMain
  Inherits Form

#Region "Declarations"
#End Region

#Region "Form Methods"
  Protected Overrides Sub OnLoad(e As EventArgs)
    MyBase.OnLoad(e)

    Text = String.Concat(My.Application.Info.ProductName, " - Version ", My.Application.Info.Version.ToString)
    lblVersion.Text = String.Concat("Version ", My.Application.Info.Version.ToString)

    LoadApplicationSettings()

    WriteToLog(LogLevel.Normal, My.Resources.Separator)
    WriteToLog(LogLevel.Verbose, My.Resources.Separator)

    ' A StartupMode of 0 opens the print tab and 1 opens the validation tab; any other value
    ' leaves the tab control as it is.
    Select Case App.Configuration.StartupMode
      Case 0
        XtraTabControl1.SelectedTab = tbpPrintLabels
      Case 1
        XtraTabControl1.SelectedTab = tbpValidationScan
    End Select

    RefreshReaderStatus()
    RefreshPrinterStatus()
    ' RefreshScannerStatus runs here before any scanner is connected, and ConnectScanners calls it
    ' again once a scanner is found.
    RefreshScannerStatus()
    ConnectScanners()

    Dim printerConfig As ZebraConfig = New ZebraConfig(App.Configuration.PrinterConfig, True)

    _printerControl = New PrinterControl(printerConfig)
    AddHandler _printerControl.ConnectionStatusChanged, AddressOf OnConnectionStatusChanged
    AddHandler _printerControl.LabelPrinted, AddressOf OnLabelPrinted
    AddHandler _printerControl.PrintQueueEmpty, AddressOf OnPrintQueueEmpty
    AddHandler _printerControl.StatusChange, AddressOf OnPrinterStateChanged
    _printerControl.Start()

    dgvLabels.ColumnHeadersHeight = 30
    dgvLabels.RowTemplate.Height = 30

    tslStatus.Text = "Ready"

    Shifts = New ShiftManager(App.Configuration.Shift1Start, App.Configuration.Shift2Start, App.Configuration.Shift3Start)

    AddHandler Shifts.OnShiftChange, AddressOf OnShiftChanged
    _tagManager = New TagManager(Shifts)

    UpdateShiftLabel()

    _formValidator = New FormValidator()
    AddHandler _formValidator.ControlValidated, AddressOf ItemControlValidated
    ' Each field is registered with its own rule: a validation method, a digits-only pattern, or
    ' numeric arguments for the copies count.
    _formValidator.AddControl(txtPrintRSIItemNumber, Nothing, AddressOf ValidateRSIItemNum, True)
    _formValidator.AddControl(txtLabelText, Nothing, "^\d+$", True)
    _formValidator.AddControl(nudPrintingCopies, 1, 100, 1, True, True)

    lblItemNumber.Text = Nothing
    lblDescription.Text = Nothing
    lblResult.Text = "-"
    lblValidationResult.Text = "-"

    ' The counted-EPC list is created before the reader is started further down.
    _countedEpcs = New List(Of String)

    ReaderControl = New MXeControl()
    AddHandler ReaderControl.ConnectionStatusChanged, AddressOf NotifyConnectionChanged
    AddHandler ReaderControl.ReaderInformationChange, AddressOf OnReaderInformationChanged
    AddHandler ReaderControl.StatusChange, AddressOf OnControlStateChanged
    AddHandler ReaderControl.RFIDTagsRead, AddressOf OnRfidTagsRead
    ' Port, antenna and transmit power are set before Start is called.
    ReaderControl.ComPort = App.Configuration.RFIDReaderPort
    ReaderControl.Antenna = RenleTro.RFID.ThingMagic.Antennas.Antenna1
    ReaderControl.TxPower = App.Configuration.RFIDReadPower
    ReaderControl.Start()

    _mainFormValidator = New FormValidator()
    AddHandler _mainFormValidator.ControlValidated, AddressOf ResultsControlValidated
    ' Whether this field validates immediately depends on Settings.ValidationDisplayImmediate.
    _mainFormValidator.AddControl(txtValidateItemNumber, Nothing, AddressOf ValidateValidationItemNum, Settings.ValidationDisplayImmediate)

    txtPrintRSIItemNumber.Select()

    _runMode = RunModes.None
  End Sub
#End Region

#Region "Barcode Reader"
  Private Sub ConnectScanners()
    Try
      _barcodeEngine = New BarcodeEngine()
      Dim scanCount As Integer = _barcodeEngine.ScannerCount

      AddHandler _barcodeEngine.ScannerConnectionChange, AddressOf OnScannerConnectionChanged
      AddHandler _barcodeEngine.barcodePerformedRead, AddressOf OnBarcodeRead

      ' When several scanners are listed, the loop leaves only the last one in _barcodeScanner;
      ' with none, nothing is assigned and the status is not refreshed again.
      If _barcodeEngine.ScannerCount > 0 Then
        For Each item As scanner In _barcodeEngine.Scanners
          _barcodeScanner = item
        Next

        RefreshScannerStatus()
      End If
    Catch ex As Exception
      ' A failure is only logged at Debug level, so the form keeps loading without a scanner.
      WriteToLog(LogLevel.Debug, My.Resources.ExceptionFound, Name, "ConnectScanners", ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Handlers are detached before Cleanup so the engine's later events no longer reach the form; if
  ''' the engine was never created, the exception is caught and logged.
  ''' </summary>
  Private Sub DisconnectScanners()
    Try
      RemoveHandler _barcodeEngine.ScannerConnectionChange, AddressOf OnScannerConnectionChanged
      RemoveHandler _barcodeEngine.barcodePerformedRead, AddressOf OnBarcodeRead
      _barcodeEngine.Cleanup()
    Catch ex As Exception
      WriteToLog(LogLevel.Debug, My.Resources.ExceptionFound, Name, "DisconnectScanners", ex.Message)
    End Try
  End Sub

  Private Sub OnBarcodeRead(ByVal sender As scanner, ByVal e As BarcodeScanData)
    ' BeginInvoke queues this same handler on the UI thread without blocking the scanner's
    ' thread, and HandleBarcodeRead runs there.
    If InvokeRequired Then BeginInvoke(New BarcodeEngine.BarcodeReadDelegate(AddressOf OnBarcodeRead), sender, e) Else HandleBarcodeRead(e)
  End Sub

  Private Sub OnScannerConnectionChanged(ByVal sender As scanner, ByVal Connected As Boolean)
    ' Like OnBarcodeRead, this re-queues itself on the UI thread, then logs the scanner's model,
    ' serial and firmware with connected or disconnected text.
    If InvokeRequired Then BeginInvoke(New BarcodeEngine.ScannerConnectionChangeDelegate(AddressOf OnScannerConnectionChanged), sender, Connected) Else WriteToLog(LogLevel.Normal, My.Resources.Scanner, sender.ModelName, sender.SerialNumber, sender.Firmware, IIf(Connected, My.Resources.DeviceConnected, My.Resources.DeviceDisconnected))
  End Sub
#End Region

#Region "Validations"

  ''' <summary>
  ''' Item-number padding is done in place through ByRef. A value that already matches
  ''' RSIItemCriteria is space-padded to the maximum length, and an all-digit value to the minimum
  ''' length, for example "123" with a minimum of 6 becomes "   123". The padded value is checked
  ''' again, and the Boolean result is returned as an Object. PadLeft leaves values that are already
  ''' long enough unchanged.
  ''' </summary>
  Private Function NormalizeItemNumber(ByRef value As String) As Object
    If Regex.IsMatch(value, RSIItemCriteria) Then
      value = value.PadLeft(Settings.RSIItemMaxLength)
    ElseIf Regex.IsMatch(value, "^\d+$") Then
      value = value.PadLeft(Settings.RSIItemMinLength)
    End If

    Return Regex.IsMatch(value, RSIItemCriteria)
  End Function
#End Region

End Class
