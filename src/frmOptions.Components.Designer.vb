Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPassword2New2 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnSetNewPassword2 As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents nudScanTime As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents tabZebra As System.Windows.Forms.TabPage
    Friend WithEvents btnZebra As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cmsMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents WhiteWoodToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents StainedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FinishedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents GlazedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents InsertPanelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tabTagData As System.Windows.Forms.TabPage
    Friend WithEvents txtMfrCode As System.Windows.Forms.TextBox
    Friend WithEvents txtStationId As System.Windows.Forms.TextBox
    Friend WithEvents txtPlantCode As System.Windows.Forms.TextBox
    Friend WithEvents lblStationId As System.Windows.Forms.Label
    Friend WithEvents lblPlantCode As System.Windows.Forms.Label
    Friend WithEvents lblMfrCode As System.Windows.Forms.Label
    Friend WithEvents cboFilterValue As System.Windows.Forms.ComboBox
    Friend WithEvents lblFilterValue As System.Windows.Forms.Label
    Friend WithEvents btnSecurity As System.Windows.Forms.Button
    Friend WithEvents btnTagData As System.Windows.Forms.Button
    Friend WithEvents btnShifts As System.Windows.Forms.Button
    Friend WithEvents tabShifts As System.Windows.Forms.TabPage
    Friend WithEvents lblShift1StartTime As System.Windows.Forms.Label
    Friend WithEvents dtpShift1StartTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblShift2StartTime As System.Windows.Forms.Label
    Friend WithEvents dtpShift2StartTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblShift3StartTime As System.Windows.Forms.Label
    Friend WithEvents dtpShift3StartTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents cbUMILabels As System.Windows.Forms.CheckBox
    Friend WithEvents txtFileLocation As System.Windows.Forms.TextBox
    Friend WithEvents btnOFD As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ofdItemNumbers As System.Windows.Forms.OpenFileDialog
    Friend WithEvents txtZebraPrinterIPAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblRG900SerialNumber As System.Windows.Forms.Label
    Friend WithEvents cboRG900SerialNumber As System.Windows.Forms.ComboBox
    Friend WithEvents btnPrinterPing As System.Windows.Forms.Button
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents RadioGroup1 As DevExpress.XtraEditors.RadioGroup

    ''' <summary>
    ''' Creates the second set of controls (the fields declared in frmOptions.vb); the first set above
    ''' stays declared and is not created. Each menu button btnXxx in tlpMenu2 shows the page tabXxx
    ''' of tbcPanels2.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Me.titleLabel = New System.Windows.Forms.Label()
        Me.lblSeparator2 = New System.Windows.Forms.Label()
        Me.lblOptionName2 = New System.Windows.Forms.Label()
        Me.tlpMenu2 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnGeneral2 = New System.Windows.Forms.Button()
        Me.shiftsButton = New System.Windows.Forms.Button()
        Me.tagDataButton = New System.Windows.Forms.Button()
        Me.zebraButton = New System.Windows.Forms.Button()
        Me.btnRG9502 = New System.Windows.Forms.Button()
        Me.emailNotificationButton = New System.Windows.Forms.Button()
        Me.btnDatabase2 = New System.Windows.Forms.Button()
        Me.securityButton = New System.Windows.Forms.Button()
        Me.tbcPanels2 = New System.Windows.Forms.TabControl()
        Me.tabGeneral2 = New System.Windows.Forms.TabPage()
        Me.shiftsTab = New System.Windows.Forms.TabPage()
        Me.tagDataTab = New System.Windows.Forms.TabPage()
        Me.zebraTab = New System.Windows.Forms.TabPage()
        Me.tabRG9502 = New System.Windows.Forms.TabPage()
        Me.tabEmailNotification2 = New System.Windows.Forms.TabPage()
        Me.tabDatabase2 = New System.Windows.Forms.TabPage()
        Me.tabSecurity2 = New System.Windows.Forms.TabPage()
        Me.btnOK2 = New System.Windows.Forms.Button()
        Me.btnCancel2 = New System.Windows.Forms.Button()
        ' General
        Me.spnActivityTimeout = New DevExpress.XtraEditors.SpinEdit()
        Me.btnDownActivityTimeout2 = New System.Windows.Forms.Button()
        Me.btnUpActivityTimeout2 = New System.Windows.Forms.Button()
        Me.rgLabelZoneType = New DevExpress.XtraEditors.RadioGroup()
        Me.mtxtNumberOfLabels = New System.Windows.Forms.MaskedTextBox()
        Me.nudTargetDefault_TargetMin = New System.Windows.Forms.NumericUpDown()
        Me.fileLocationLabel = New System.Windows.Forms.Label()
        Me.fileLocationTextBox = New System.Windows.Forms.TextBox()
        Me.browseButton = New System.Windows.Forms.Button()
        Me.itemNumbersOpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.umiLabelsCheckBox = New System.Windows.Forms.CheckBox()
        ' Shifts
        Me.shift1StartLabel = New System.Windows.Forms.Label()
        Me.shift1StartPicker = New System.Windows.Forms.DateTimePicker()
        Me.shift2StartLabel = New System.Windows.Forms.Label()
        Me.shift2StartPicker = New System.Windows.Forms.DateTimePicker()
        Me.shift3StartLabel = New System.Windows.Forms.Label()
        Me.shift3StartPicker = New System.Windows.Forms.DateTimePicker()
        Me.dtpStart = New System.Windows.Forms.DateTimePicker()
        Me.dtpEnd = New System.Windows.Forms.DateTimePicker()
        Me.dtpReceived = New System.Windows.Forms.DateTimePicker()
        ' Tag data
        Me.mfrCodeLabel = New System.Windows.Forms.Label()
        Me.mfrCodeTextBox = New System.Windows.Forms.TextBox()
        Me.plantCodeLabel = New System.Windows.Forms.Label()
        Me.plantCodeTextBox = New System.Windows.Forms.TextBox()
        Me.stationIdLabel = New System.Windows.Forms.Label()
        Me.stationIdTextBox = New System.Windows.Forms.TextBox()
        Me.filterValueLabel = New System.Windows.Forms.Label()
        Me.filterValueComboBox = New System.Windows.Forms.ComboBox()
        ' Zebra printer
        Me.zebraPrinterIpTextBox = New System.Windows.Forms.TextBox()
        Me.cboPrinters_FTDI = New System.Windows.Forms.ComboBox()
        ' RG950 reader
        Me.lblRG900Info2 = New System.Windows.Forms.Label()
        Me.txtRG900Address = New System.Windows.Forms.TextBox()
        Me.btnTestConnection2 = New System.Windows.Forms.Button()
        Me.lblRG900Status2 = New System.Windows.Forms.Label()
        Me.lblRG900Power2 = New System.Windows.Forms.Label()
        Me.txtRFIDPower2 = New System.Windows.Forms.TextBox()
        Me.lblRG900PowerUoM2 = New System.Windows.Forms.Label()
        Me.cboRFIDRegion = New System.Windows.Forms.ComboBox()
        Me.rg900SerialLabel = New System.Windows.Forms.Label()
        Me.rg900SerialComboBox = New System.Windows.Forms.ComboBox()
        ' E-mail notification
        Me.chkEnableEmailNotifications2 = New System.Windows.Forms.CheckBox()
        Me.lblSMTPServerName2 = New System.Windows.Forms.Label()
        Me.txtSMTPServerName2 = New System.Windows.Forms.TextBox()
        Me.lblFromAdrs2 = New System.Windows.Forms.Label()
        Me.txtFromAddress2 = New System.Windows.Forms.TextBox()
        Me.lblToAddress2 = New System.Windows.Forms.Label()
        Me.txtToAddress2 = New System.Windows.Forms.TextBox()
        Me.lblSubject2 = New System.Windows.Forms.Label()
        Me.txtSubject2 = New System.Windows.Forms.TextBox()
        Me.btnSendTestEmail2 = New System.Windows.Forms.Button()
        ' Database
        Me.lblSQLConnectionString2 = New System.Windows.Forms.Label()
        Me.txtSQLConnectionString2 = New System.Windows.Forms.TextBox()
        Me.btnSQLTest2 = New System.Windows.Forms.Button()
        ' Security
        Me.currentPasswordGroupBox = New System.Windows.Forms.GroupBox()
        Me.lblCurrentPassword2 = New System.Windows.Forms.Label()
        Me.txtCurrentPassword2 = New System.Windows.Forms.TextBox()
        Me.newPasswordGroupBox = New System.Windows.Forms.GroupBox()
        Me.lblNewPassword12 = New System.Windows.Forms.Label()
        Me.txtNewPassword12 = New System.Windows.Forms.TextBox()
        Me.lblNewPassword22 = New System.Windows.Forms.Label()
        Me.txtNewPassword22 = New System.Windows.Forms.TextBox()
        Me.btnSetNewPassword3 = New System.Windows.Forms.Button()
        Me.SuspendLayout()

        Me.titleLabel.Name = "titleLabel"
        Me.titleLabel.Text = "Options"
        Me.titleLabel.Font = New System.Drawing.Font(Me.Font.FontFamily, 14.0F, System.Drawing.FontStyle.Bold)
        Me.titleLabel.Location = New System.Drawing.Point(12, 9)
        Me.titleLabel.AutoSize = True
        Me.lblSeparator2.Name = "lblSeparator2"
        Me.lblSeparator2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeparator2.Location = New System.Drawing.Point(12, 42)
        Me.lblSeparator2.Size = New System.Drawing.Size(676, 2)
        Me.lblOptionName2.Name = "lblOptionName2"
        Me.lblOptionName2.Font = New System.Drawing.Font(Me.Font, System.Drawing.FontStyle.Bold)
        Me.lblOptionName2.Location = New System.Drawing.Point(178, 54)
        Me.lblOptionName2.AutoSize = True

        ' The menu holds Buttons only: StyleButtons casts every control in it to Button.
        Me.tlpMenu2.Name = "tlpMenu2"
        Me.tlpMenu2.Location = New System.Drawing.Point(12, 54)
        Me.tlpMenu2.Size = New System.Drawing.Size(154, 320)
        Me.tlpMenu2.ColumnCount = 1
        Me.tlpMenu2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Dim menu As System.Windows.Forms.Button() = {Me.btnGeneral2, Me.shiftsButton, Me.tagDataButton, Me.zebraButton,
                                                     Me.btnRG9502, Me.emailNotificationButton, Me.btnDatabase2, Me.securityButton}
        Dim pages As System.Windows.Forms.TabPage() = {Me.tabGeneral2, Me.shiftsTab, Me.tagDataTab, Me.zebraTab,
                                                       Me.tabRG9502, Me.tabEmailNotification2, Me.tabDatabase2, Me.tabSecurity2}
        Dim keys As String() = {"General", "Shifts", "TagData", "Zebra", "RG950", "EmailNotification", "Database", "Security"}
        Dim captions As String() = {"General", "Shifts", "Tag Data", "Zebra Printer", "RG950 Reader", "E-mail Notification", "Database", "Security"}
        Me.tlpMenu2.RowCount = menu.Length
        For i As Integer = 0 To menu.Length - 1
            menu(i).Name = "btn" & keys(i)
            menu(i).Text = captions(i)
            menu(i).FlatStyle = System.Windows.Forms.FlatStyle.Flat
            menu(i).BackColor = System.Drawing.Color.White
            menu(i).TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            menu(i).Dock = System.Windows.Forms.DockStyle.Fill
            Me.tlpMenu2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0F))
            Me.tlpMenu2.Controls.Add(menu(i), 0, i)
            pages(i).Name = "tab" & keys(i)
            pages(i).Text = captions(i)
            pages(i).UseVisualStyleBackColor = True
            Me.tbcPanels2.TabPages.Add(pages(i))
        Next

        ' The page headers are hidden: the menu buttons choose the page.
        Me.tbcPanels2.Name = "tbcPanels2"
        Me.tbcPanels2.Location = New System.Drawing.Point(178, 76)
        Me.tbcPanels2.Size = New System.Drawing.Size(510, 340)
        Me.tbcPanels2.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.tbcPanels2.ItemSize = New System.Drawing.Size(0, 1)
        Me.tbcPanels2.SizeMode = System.Windows.Forms.TabSizeMode.Fixed

        ' General
        Me.spnActivityTimeout.Name = "spnActivityTimeout"
        Me.spnActivityTimeout.Properties.MinValue = 1D
        Me.spnActivityTimeout.Properties.MaxValue = 60D
        Me.spnActivityTimeout.Size = New System.Drawing.Size(60, 20)
        Me.btnDownActivityTimeout2.Name = "btnDownActivityTimeout2"
        Me.btnDownActivityTimeout2.Text = "-"
        Me.btnDownActivityTimeout2.Size = New System.Drawing.Size(28, 23)
        Me.btnUpActivityTimeout2.Name = "btnUpActivityTimeout2"
        Me.btnUpActivityTimeout2.Text = "+"
        Me.btnUpActivityTimeout2.Size = New System.Drawing.Size(28, 23)
        Me.rgLabelZoneType.Name = "rgLabelZoneType"
        Me.rgLabelZoneType.SetItems("Single zone", "Multiple zones")
        Me.rgLabelZoneType.Size = New System.Drawing.Size(260, 26)
        Me.mtxtNumberOfLabels.Name = "mtxtNumberOfLabels"
        Me.mtxtNumberOfLabels.Size = New System.Drawing.Size(60, 20)
        Me.nudTargetDefault_TargetMin.Name = "nudTargetDefault_TargetMin"
        Me.nudTargetDefault_TargetMin.Maximum = 999D
        Me.nudTargetDefault_TargetMin.Size = New System.Drawing.Size(60, 20)
        Me.fileLocationLabel.Name = "fileLocationLabel"
        Me.fileLocationTextBox.Name = "fileLocationTextBox"
        Me.fileLocationTextBox.Size = New System.Drawing.Size(250, 20)
        Me.browseButton.Name = "browseButton"
        Me.browseButton.Text = "..."
        Me.browseButton.Size = New System.Drawing.Size(30, 23)
        Me.itemNumbersOpenFileDialog.Title = "Item file"
        Me.itemNumbersOpenFileDialog.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
        Me.umiLabelsCheckBox.Name = "umiLabelsCheckBox"
        Me.umiLabelsCheckBox.Text = "UMI labels"
        Me.umiLabelsCheckBox.AutoSize = True
        PlaceRow(Me.tabGeneral2, 0, New System.Windows.Forms.Label(), "Activity timeout", Me.spnActivityTimeout, Me.btnDownActivityTimeout2, Me.btnUpActivityTimeout2)
        PlaceRow(Me.tabGeneral2, 1, New System.Windows.Forms.Label(), "Label zone type", Me.rgLabelZoneType)
        PlaceRow(Me.tabGeneral2, 2, New System.Windows.Forms.Label(), "Number of labels", Me.mtxtNumberOfLabels)
        PlaceRow(Me.tabGeneral2, 3, New System.Windows.Forms.Label(), "Default target minimum", Me.nudTargetDefault_TargetMin)
        PlaceRow(Me.tabGeneral2, 4, Me.fileLocationLabel, "Item file", Me.fileLocationTextBox, Me.browseButton)
        PlaceRow(Me.tabGeneral2, 5, Nothing, Nothing, Me.umiLabelsCheckBox)

        ' Shifts
        Dim pickers As System.Windows.Forms.DateTimePicker() = {Me.shift1StartPicker, Me.shift2StartPicker, Me.shift3StartPicker,
                                                                Me.dtpStart, Me.dtpEnd, Me.dtpReceived}
        Dim pickerNames As String() = {"shift1StartPicker", "shift2StartPicker", "shift3StartPicker", "dtpStart", "dtpEnd", "dtpReceived"}
        Dim pickerLabels As System.Windows.Forms.Label() = {Me.shift1StartLabel, Me.shift2StartLabel, Me.shift3StartLabel,
                                                            New System.Windows.Forms.Label(), New System.Windows.Forms.Label(), New System.Windows.Forms.Label()}
        Dim pickerCaptions As String() = {"Shift 1 start", "Shift 2 start", "Shift 3 start", "Start time", "End time", "Received time"}
        For i As Integer = 0 To pickers.Length - 1
            pickers(i).Name = pickerNames(i)
            pickers(i).Format = System.Windows.Forms.DateTimePickerFormat.Custom
            pickers(i).CustomFormat = "HH:mm"
            pickers(i).ShowUpDown = True
            pickers(i).Size = New System.Drawing.Size(80, 20)
            PlaceRow(Me.shiftsTab, i, pickerLabels(i), pickerCaptions(i), pickers(i))
        Next
        Me.shift1StartLabel.Name = "shift1StartLabel"
        Me.shift2StartLabel.Name = "shift2StartLabel"
        Me.shift3StartLabel.Name = "shift3StartLabel"

        ' Tag data
        Me.mfrCodeLabel.Name = "mfrCodeLabel"
        Me.mfrCodeTextBox.Name = "mfrCodeTextBox"
        Me.plantCodeLabel.Name = "plantCodeLabel"
        Me.plantCodeTextBox.Name = "plantCodeTextBox"
        Me.stationIdLabel.Name = "stationIdLabel"
        Me.stationIdTextBox.Name = "stationIdTextBox"
        Me.filterValueLabel.Name = "filterValueLabel"
        Me.filterValueComboBox.Name = "filterValueComboBox"
        Me.filterValueComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.filterValueComboBox.Size = New System.Drawing.Size(200, 21)
        PlaceRow(Me.tagDataTab, 0, Me.mfrCodeLabel, "Manufacturer code", Me.mfrCodeTextBox)
        PlaceRow(Me.tagDataTab, 1, Me.plantCodeLabel, "Plant code", Me.plantCodeTextBox)
        PlaceRow(Me.tagDataTab, 2, Me.stationIdLabel, "Station ID", Me.stationIdTextBox)
        PlaceRow(Me.tagDataTab, 3, Me.filterValueLabel, "Filter value", Me.filterValueComboBox)

        ' Zebra printer
        Me.zebraPrinterIpTextBox.Name = "zebraPrinterIpTextBox"
        Me.zebraPrinterIpTextBox.Size = New System.Drawing.Size(200, 20)
        Me.cboPrinters_FTDI.Name = "cboPrinters_FTDI"
        Me.cboPrinters_FTDI.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPrinters_FTDI.Size = New System.Drawing.Size(200, 21)
        PlaceRow(Me.zebraTab, 0, New System.Windows.Forms.Label(), "Printer IP address", Me.zebraPrinterIpTextBox)
        PlaceRow(Me.zebraTab, 1, New System.Windows.Forms.Label(), "USB printer", Me.cboPrinters_FTDI)

        ' RG950 reader
        Me.txtRG900Address.Name = "txtRG900Address"
        Me.txtRG900Address.Size = New System.Drawing.Size(160, 20)
        Me.btnTestConnection2.Name = "btnTestConnection2"
        Me.btnTestConnection2.Text = "Ping"
        Me.btnTestConnection2.Size = New System.Drawing.Size(75, 23)
        Me.lblRG900Info2.Name = "lblRG900Info2"
        Me.lblRG900Status2.Name = "lblRG900Status2"
        Me.lblRG900Power2.Name = "lblRG900Power2"
        Me.txtRFIDPower2.Name = "txtRFIDPower2"
        Me.txtRFIDPower2.Size = New System.Drawing.Size(60, 20)
        Me.lblRG900PowerUoM2.Name = "lblRG900PowerUoM2"
        Me.lblRG900PowerUoM2.Text = "dBm"
        Me.lblRG900PowerUoM2.AutoSize = True
        Me.cboRFIDRegion.Name = "cboRFIDRegion"
        Me.cboRFIDRegion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRFIDRegion.Items.AddRange(New Object() {"North America", "Europe", "China"})
        Me.cboRFIDRegion.Size = New System.Drawing.Size(160, 21)
        Me.rg900SerialLabel.Name = "rg900SerialLabel"
        Me.rg900SerialComboBox.Name = "rg900SerialComboBox"
        Me.rg900SerialComboBox.Size = New System.Drawing.Size(160, 21)
        PlaceRow(Me.tabRG9502, 0, Me.lblRG900Info2, "Reader address", Me.txtRG900Address, Me.btnTestConnection2, Me.lblRG900Status2)
        PlaceRow(Me.tabRG9502, 1, Me.lblRG900Power2, "Read power", Me.txtRFIDPower2, Me.lblRG900PowerUoM2)
        PlaceRow(Me.tabRG9502, 2, New System.Windows.Forms.Label(), "Region", Me.cboRFIDRegion)
        PlaceRow(Me.tabRG9502, 3, Me.rg900SerialLabel, "Reader serial number", Me.rg900SerialComboBox)

        ' E-mail notification
        Me.chkEnableEmailNotifications2.Name = "chkEnableEmailNotifications2"
        Me.chkEnableEmailNotifications2.Text = "Enable e-mail notifications"
        Me.chkEnableEmailNotifications2.AutoSize = True
        Me.lblSMTPServerName2.Name = "lblSMTPServerName2"
        Me.txtSMTPServerName2.Name = "txtSMTPServerName2"
        Me.txtSMTPServerName2.Size = New System.Drawing.Size(250, 20)
        Me.lblFromAdrs2.Name = "lblFromAdrs2"
        Me.txtFromAddress2.Name = "txtFromAddress2"
        Me.txtFromAddress2.Size = New System.Drawing.Size(250, 20)
        Me.lblToAddress2.Name = "lblToAddress2"
        Me.txtToAddress2.Name = "txtToAddress2"
        Me.txtToAddress2.Size = New System.Drawing.Size(250, 20)
        Me.lblSubject2.Name = "lblSubject2"
        Me.txtSubject2.Name = "txtSubject2"
        Me.txtSubject2.Size = New System.Drawing.Size(250, 20)
        Me.btnSendTestEmail2.Name = "btnSendTestEmail2"
        Me.btnSendTestEmail2.Text = "Send test e-mail"
        Me.btnSendTestEmail2.Size = New System.Drawing.Size(120, 23)
        PlaceRow(Me.tabEmailNotification2, 0, Nothing, Nothing, Me.chkEnableEmailNotifications2)
        PlaceRow(Me.tabEmailNotification2, 1, Me.lblSMTPServerName2, "SMTP server", Me.txtSMTPServerName2)
        PlaceRow(Me.tabEmailNotification2, 2, Me.lblFromAdrs2, "From address", Me.txtFromAddress2)
        PlaceRow(Me.tabEmailNotification2, 3, Me.lblToAddress2, "To address", Me.txtToAddress2)
        PlaceRow(Me.tabEmailNotification2, 4, Me.lblSubject2, "Subject", Me.txtSubject2)
        PlaceRow(Me.tabEmailNotification2, 5, Nothing, Nothing, Me.btnSendTestEmail2)

        ' Database
        Me.lblSQLConnectionString2.Name = "lblSQLConnectionString2"
        Me.txtSQLConnectionString2.Name = "txtSQLConnectionString2"
        Me.txtSQLConnectionString2.Size = New System.Drawing.Size(300, 20)
        Me.btnSQLTest2.Name = "btnSQLTest2"
        Me.btnSQLTest2.Text = "Test"
        Me.btnSQLTest2.Size = New System.Drawing.Size(75, 23)
        PlaceRow(Me.tabDatabase2, 0, Me.lblSQLConnectionString2, "SQL connection string", Me.txtSQLConnectionString2)
        PlaceRow(Me.tabDatabase2, 1, Nothing, Nothing, Me.btnSQLTest2)

        ' Security
        Me.currentPasswordGroupBox.Name = "currentPasswordGroupBox"
        Me.currentPasswordGroupBox.Text = "Current password"
        Me.currentPasswordGroupBox.Location = New System.Drawing.Point(10, 10)
        Me.currentPasswordGroupBox.Size = New System.Drawing.Size(480, 60)
        Me.newPasswordGroupBox.Name = "newPasswordGroupBox"
        Me.newPasswordGroupBox.Text = "New password"
        Me.newPasswordGroupBox.Location = New System.Drawing.Point(10, 80)
        Me.newPasswordGroupBox.Size = New System.Drawing.Size(480, 130)
        Me.lblCurrentPassword2.Name = "lblCurrentPassword2"
        Me.txtCurrentPassword2.Name = "txtCurrentPassword2"
        Me.lblNewPassword12.Name = "lblNewPassword12"
        Me.txtNewPassword12.Name = "txtNewPassword12"
        Me.lblNewPassword22.Name = "lblNewPassword22"
        Me.txtNewPassword22.Name = "txtNewPassword22"
        For Each t As System.Windows.Forms.TextBox In {Me.txtCurrentPassword2, Me.txtNewPassword12, Me.txtNewPassword22}
            t.UseSystemPasswordChar = True
            t.Size = New System.Drawing.Size(200, 20)
        Next
        Me.btnSetNewPassword3.Name = "btnSetNewPassword3"
        Me.btnSetNewPassword3.Text = "Set new password"
        Me.btnSetNewPassword3.Size = New System.Drawing.Size(120, 23)
        PlaceRow(Me.currentPasswordGroupBox, 0, Me.lblCurrentPassword2, "Current password", Me.txtCurrentPassword2)
        PlaceRow(Me.newPasswordGroupBox, 0, Me.lblNewPassword12, "New password", Me.txtNewPassword12)
        PlaceRow(Me.newPasswordGroupBox, 1, Me.lblNewPassword22, "Confirm new password", Me.txtNewPassword22)
        PlaceRow(Me.newPasswordGroupBox, 2, Nothing, Nothing, Me.btnSetNewPassword3)
        Me.tabSecurity2.Controls.Add(Me.currentPasswordGroupBox)
        Me.tabSecurity2.Controls.Add(Me.newPasswordGroupBox)

        Me.btnOK2.Name = "btnOK2"
        Me.btnOK2.Text = "OK"
        Me.btnOK2.Location = New System.Drawing.Point(532, 428)
        Me.btnOK2.Size = New System.Drawing.Size(75, 26)
        Me.btnCancel2.Name = "btnCancel2"
        Me.btnCancel2.Text = "Cancel"
        Me.btnCancel2.Location = New System.Drawing.Point(613, 428)
        Me.btnCancel2.Size = New System.Drawing.Size(75, 26)

        Me.Name = "frmOptions"
        Me.Text = "Options"
        Me.ClientSize = New System.Drawing.Size(700, 466)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.CancelButton = Me.btnCancel2
        Me.Controls.Add(Me.titleLabel)
        Me.Controls.Add(Me.lblSeparator2)
        Me.Controls.Add(Me.lblOptionName2)
        Me.Controls.Add(Me.tlpMenu2)
        Me.Controls.Add(Me.tbcPanels2)
        Me.Controls.Add(Me.btnOK2)
        Me.Controls.Add(Me.btnCancel2)

        ' Handlers, attached once every control exists.
        AddHandler Me.btnOK2.Click, AddressOf ConfirmOk
        AddHandler Me.btnCancel2.Click, AddressOf CancelButtonClick
        AddHandler Me.btnSetNewPassword3.Click, AddressOf ChangePassword
        For Each b As System.Windows.Forms.Button In menu
            AddHandler b.Click, AddressOf HandleMenuButtonClick
        Next
        AddHandler Me.btnUpActivityTimeout2.Click, AddressOf HandleIncreaseClick
        AddHandler Me.btnDownActivityTimeout2.Click, AddressOf HandleDecreaseClick
        AddHandler Me.btnTestConnection2.Click, AddressOf HandlePingClick
        AddHandler Me.browseButton.Click, AddressOf HandleBrowseClick
        AddHandler Me.chkEnableEmailNotifications2.CheckedChanged, AddressOf HandleCheckBoxChanged
        AddHandler Me.umiLabelsCheckBox.CheckedChanged, AddressOf HandleCheckBoxChanged
        AddHandler Me.btnSendTestEmail2.Click, AddressOf HandleNoOpClick
        AddHandler Me.btnSQLTest2.Click, AddressOf HandleEmptyEvent

        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    ''' <summary>
    ''' Lays out one row of a page: the label on the left (none when Nothing), the controls after it.
    ''' </summary>
    Private Sub PlaceRow(ByVal page As System.Windows.Forms.Control, ByVal row As Integer, ByVal label As System.Windows.Forms.Label,
                         ByVal caption As String, ByVal ParamArray controls() As System.Windows.Forms.Control)
        Dim top As Integer = 20 + row * 32
        Dim left As Integer = 170
        If label IsNot Nothing Then
            label.Text = caption
            label.AutoSize = True
            label.Location = New System.Drawing.Point(12, top + 3)
            page.Controls.Add(label)
        End If
        For Each c As System.Windows.Forms.Control In controls
            c.Location = New System.Drawing.Point(left, top)
            page.Controls.Add(c)
            left += c.Width + 6
        Next
    End Sub
End Class
