Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Friend WithEvents ssStatus As System.Windows.Forms.StatusStrip
    Friend WithEvents tslStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents rcdPrintedQty As RenleTro.Windows.Forms.RecordDisplay
    Friend WithEvents txtPrintStatus As System.Windows.Forms.TextBox
    Friend WithEvents txtRFIDStatus As System.Windows.Forms.TextBox
    Friend WithEvents grpOptions As System.Windows.Forms.GroupBox
    Friend WithEvents nudPrintingCopies As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtLabelText As System.Windows.Forms.TextBox
    Friend WithEvents cboOverallScalingMode As System.Windows.Forms.ComboBox
    Friend WithEvents cboPrinterTray As System.Windows.Forms.ComboBox
    Friend WithEvents cboRSINumber As System.Windows.Forms.ComboBox
    Friend WithEvents btnLabel As System.Windows.Forms.Button
    Friend WithEvents grpReview As System.Windows.Forms.GroupBox
    Friend WithEvents txtJobNumber As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtItemNumber As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtDescription As DevExpress.XtraEditors.TextEdit
    Friend WithEvents btnPair As System.Windows.Forms.Button
    Friend WithEvents lblExpectedCALVENEXItemNumber As System.Windows.Forms.Label
    Friend WithEvents lblItemNumber As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lblResult As System.Windows.Forms.Label
    Friend WithEvents dgvLabels As System.Windows.Forms.DataGridView
    Friend WithEvents lblValidationResult As System.Windows.Forms.Label
    Friend WithEvents tsValidation As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbPrint As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbClearConfig As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtDepth As System.Windows.Forms.TextBox
    Friend WithEvents txtLabels As System.Windows.Forms.TextBox
    Friend WithEvents txtID As System.Windows.Forms.TextBox
    Friend WithEvents btnExportTagAWCSettings As System.Windows.Forms.Button
    Friend WithEvents tbctlMain As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents tpSerialProductFilters As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents tpTagAwcSettings As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents bsSerialProductFilters As System.Windows.Forms.BindingSource

    ''' <summary>
    ''' A row of controls, laid out left to right.
    ''' </summary>
    Private Shared Function Flow(ParamArray Controls() As Control) As FlowLayoutPanel
        Dim row As New FlowLayoutPanel With {.AutoSize = True, .WrapContents = False, .Margin = New Padding(4)}
        row.Controls.AddRange(Controls)
        Return row
    End Function

    Private Shared Function Caption(Text As String) As Label
        Return New Label With {.Text = Text, .AutoSize = True, .Anchor = AnchorStyles.Left, .Padding = New Padding(0, 6, 0, 0)}
    End Function

    ''' <summary>
    ''' A column of rows filling a page or a panel.
    ''' </summary>
    Private Shared Function Stack(Parent As Control, ParamArray Rows() As Control) As FlowLayoutPanel
        Dim column As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True}
        column.Controls.AddRange(Rows)
        Parent.Controls.Add(column)
        Return column
    End Function

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Me.ilIcons = New ImageList(Me._components)
        Me.tmrUpdateScanningIcon = New Timer(Me._components) With {.Interval = 500, .Enabled = True}
        Me.Timer1 = New Timer(Me._components) With {.Interval = 500, .Enabled = True}
        Me.bgwRetrieveRFIDTable = New System.ComponentModel.BackgroundWorker()
        Me.bsSerialProductFilters = New BindingSource(Me._components)
        For i As Integer = 0 To 3
            ' Blank placeholder icons: information, error, warning, question.
            Me.ilIcons.Images.Add(New Bitmap(16, 16))
        Next

        ' Status bar, menu and the two tabs.
        Me.lblPrinterStatus = New Label With {.AutoSize = True, .Padding = New Padding(4)}
        Me.lblReaderStatus = New Label With {.AutoSize = True, .Padding = New Padding(4)}
        Me.lblBarcodeStatus = New Label With {.AutoSize = True, .Padding = New Padding(4)}
        Me.lblCurrentShift = New Label With {.AutoSize = True, .Padding = New Padding(4)}
        Me.lblVersion = New Label With {.AutoSize = True, .Padding = New Padding(4)}
        Me.btnMenu = New Button With {.Text = "Menu", .AutoSize = True}
        Me.TableLayoutPanel1 = New TableLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .ColumnCount = 6, .RowCount = 1}
        Me.TableLayoutPanel1.Controls.AddRange(New Control() {Me.lblPrinterStatus, Me.lblReaderStatus, Me.lblBarcodeStatus, Me.lblCurrentShift, Me.lblVersion, Me.btnMenu})
        Me.mnuOptions = New ToolStripMenuItem("Options...")
        Me.mnuSep1 = New ToolStripSeparator()
        Me.mnuExit = New ToolStripMenuItem("Exit")
        Me.cmsMenu = New ContextMenuStrip(Me._components)
        Me.cmsMenu.Items.AddRange(New ToolStripItem() {Me.mnuOptions, Me.mnuSep1, Me.mnuExit})
        Me.tslStatus = New ToolStripStatusLabel()
        Me.ssStatus = New StatusStrip()
        Me.ssStatus.Items.Add(Me.tslStatus)
        Me.tbpPrintLabels = New DevExpress.XtraTab.XtraTabPage With {.Text = "Print Labels", .Name = "tbpPrintLabels"}
        Me.tbpValidationScan = New DevExpress.XtraTab.XtraTabPage With {.Text = "Validation Scan", .Name = "tbpValidationScan"}
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl With {.Dock = DockStyle.Fill}
        Me.XtraTabControl1.TabPages.AddRange(New TabPage() {Me.tbpPrintLabels, Me.tbpValidationScan})
        Me.ppLoading = New DevExpress.XtraWaitForm.ProgressPanel With {.Text = "Loading items...", .AutoSize = True, .Location = New Point(360, 250), .Visible = False, .BorderStyle = BorderStyle.FixedSingle, .Padding = New Padding(12)}

        ' Print Labels: the item, SO number and quantity that start a run.
        Me.Label1 = Caption("Item #")
        Me.txtPrintRSIItemNumber = New TextBox With {.Width = 160}
        Me.lblPrintAWCItemNumber = New Label With {.AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}
        Me.lblPrintItemDescription = New Label With {.AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}
        Me.Label5 = Caption("SO #")
        Me.txtPrintSONumber = New TextBox With {.Width = 160}
        Me.Label2 = Caption("Quantity")
        Me.txtPrintQty = New TextBox With {.Width = 60}
        Me.btnPrintStart = New DevExpress.XtraEditors.SimpleButton With {.Text = "Start Run", .AutoSize = True}
        Me.Panel2 = Flow(Me.Label1, Me.txtPrintRSIItemNumber, Me.lblPrintAWCItemNumber, Me.lblPrintItemDescription)

        ' The run's progress.
        Me.lblPrintingLabels = New Label With {.AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}
        Me.ProgressBarControl1 = New DevExpress.XtraEditors.ProgressBarControl With {.Width = 240}
        Me.btnPrintPause = New DevExpress.XtraEditors.SimpleButton With {.AutoSize = True, .Enabled = False}
        Me.btnPrintCancel = New DevExpress.XtraEditors.SimpleButton With {.Text = "New Run", .AutoSize = True}
        Me.rcdPrintedQty = New RenleTro.Windows.Forms.RecordDisplay With {.AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}
        Me.txtPrintStatus = New TextBox With {.Width = 140, .ReadOnly = True}
        Me.txtRFIDStatus = New TextBox With {.Width = 140, .ReadOnly = True, .Text = "RFID"}
        Me.pnlPrintStatus = Flow(Me.lblPrintingLabels, Me.ProgressBarControl1, Me.rcdPrintedQty, Me.txtPrintStatus, Me.txtRFIDStatus, Me.btnPrintPause, Me.btnPrintCancel)

        ' The message panel and its buttons.
        Me.lblIcon = New Label With {.ImageList = Me.ilIcons, .Size = New Size(24, 24)}
        Me.lblPrintStatus = New Label With {.Size = New Size(420, 40)}
        Me.btnPrintStatusOK = New DevExpress.XtraEditors.SimpleButton With {.AutoSize = True}
        Me.btnPrintStatusCancel = New DevExpress.XtraEditors.SimpleButton With {.AutoSize = True}
        Me.btnPrintStatusResume = New DevExpress.XtraEditors.SimpleButton With {.AutoSize = True}
        Me.pnlPrintStatusNotification = Flow(Me.lblIcon, Me.lblPrintStatus, Me.btnPrintStatusOK, Me.btnPrintStatusCancel, Me.btnPrintStatusResume)
        Me.pnlPrintStatusNotification.BorderStyle = BorderStyle.FixedSingle
        Me.pnlPrintStatusNotification.Visible = False

        ' Label options and the job review.
        Me.nudPrintingCopies = New NumericUpDown With {.Minimum = 1, .Maximum = 100, .Width = 60}
        Me.txtLabelText = New TextBox With {.Width = 80}
        Me.cboOverallScalingMode = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 100}
        Me.cboOverallScalingMode.Items.AddRange(New Object() {"None", "Fit"})
        Me.cboPrinterTray = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 100}
        Me.cboPrinterTray.Items.AddRange(New Object() {"Tray 1", "Tray 2"})
        Me.cboRSINumber = New ComboBox With {.Width = 140}
        Me.btnLabel = New Button With {.Text = "Label", .AutoSize = True}
        Me.grpOptions = New GroupBox With {.Text = "Label Options", .Size = New Size(860, 100)}
        Stack(Me.grpOptions, Flow(Caption("Copies"), Me.nudPrintingCopies, Caption("Label text"), Me.txtLabelText, Caption("Scaling"), Me.cboOverallScalingMode, Caption("Tray"), Me.cboPrinterTray),
              Flow(Caption("Assisted item"), Me.cboRSINumber, Me.btnLabel))
        Me.txtJobNumber = New DevExpress.XtraEditors.TextEdit With {.Width = 110}
        Me.txtItemNumber = New DevExpress.XtraEditors.TextEdit With {.Width = 110}
        Me.txtDescription = New DevExpress.XtraEditors.TextEdit With {.Width = 160}
        Me.btnPair = New Button With {.Text = "Pair", .AutoSize = True}
        Me.lblExpectedCALVENEXItemNumber = New Label With {.AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}
        Me.lblItemNumber = New Label With {.AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}
        Me.lblDescription = New Label With {.AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}
        Me.lblResult = New Label With {.AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}
        Me.dgvLabels = New DataGridView With {.Size = New Size(600, 90), .AllowUserToAddRows = False}
        Me.grpReview = New GroupBox With {.Text = "Review", .Size = New Size(860, 200)}
        Stack(Me.grpReview, Flow(Caption("Job"), Me.txtJobNumber, Caption("Item"), Me.txtItemNumber, Caption("Description"), Me.txtDescription, Me.btnPair),
              Flow(Me.lblExpectedCALVENEXItemNumber, Me.lblItemNumber, Me.lblDescription, Me.lblResult), Me.dgvLabels)
        Stack(Me.tbpPrintLabels, Me.Panel2, Flow(Me.Label5, Me.txtPrintSONumber, Me.Label2, Me.txtPrintQty, Me.btnPrintStart),
              Me.pnlPrintStatus, Me.pnlPrintStatusNotification, Me.grpOptions, Me.grpReview)

        ' Validation Scan: the item, the start/stop button and the counts.
        Me.Label4 = Caption("Item #")
        Me.txtValidateItemNumber = New TextBox With {.Width = 160}
        Me.btnValidateTagsStartStop = New Button With {.Text = "Start", .AutoSize = True, .Enabled = False}
        Me.lblValidateItemDescription = New Label With {.AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}
        Me.lblValidatationAWCItemNumber = New Label With {.AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}
        Me.Label7 = Caption("Matching")
        Me.lblValidatePassCount = New Label With {.AutoSize = True, .Font = New Font(Me.Font.FontFamily, 20), .Text = "0"}
        Me.lblValidateFailCount = New Label With {.AutoSize = True, .Font = New Font(Me.Font.FontFamily, 20), .Text = "0"}
        Me.lblCurPalletCount = New Label With {.AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}
        Me.lblTagData = New Label With {.AutoSize = True, .Font = New Font(Me.Font.FontFamily, 16)}
        Me.lblValidateFullTagData = New Label With {.AutoSize = True, .Font = New Font(Me.Font.FontFamily, 16)}
        Me.lblScanning = New Label With {.AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}
        Me.lblValidationResult = New Label With {.AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}
        Me.pnlObsInfo = New Panel With {.Size = New Size(600, 160), .BorderStyle = BorderStyle.FixedSingle}
        Stack(Me.pnlObsInfo, Flow(Me.Label7, Me.lblValidatePassCount, Caption("Other"), Me.lblValidateFailCount, Me.lblCurPalletCount),
              Flow(Caption("Last tag"), Me.lblTagData, Caption("Serial"), Me.lblValidateFullTagData), Flow(Me.lblScanning, Me.lblValidationResult))
        Me.tsbPrint = New ToolStripButton("Print") With {.Enabled = False}
        Me.tsbClearConfig = New ToolStripButton("Clear Config")
        Me.tsValidation = New ToolStrip With {.Dock = DockStyle.None, .GripStyle = ToolStripGripStyle.Hidden}
        Me.tsValidation.Items.AddRange(New ToolStripItem() {Me.tsbPrint, Me.tsbClearConfig})
        Me.txtDepth = New TextBox With {.Width = 50, .ReadOnly = True}
        Me.txtLabels = New TextBox With {.Width = 50, .ReadOnly = True}
        Me.txtID = New TextBox With {.Width = 120}
        Me.btnExportTagAWCSettings = New Button With {.Text = "Export Tag Settings", .AutoSize = True, .Enabled = False}
        Me.tpSerialProductFilters = New DevExpress.XtraTab.XtraTabPage With {.Text = "Serial Product Filters"}
        Me.tpTagAwcSettings = New DevExpress.XtraTab.XtraTabPage With {.Text = "Tag AWC Settings"}
        Me.tbctlMain = New DevExpress.XtraTab.XtraTabControl With {.Size = New Size(600, 60)}
        Me.tbctlMain.TabPages.AddRange(New TabPage() {Me.tpSerialProductFilters, Me.tpTagAwcSettings})
        Stack(Me.tbpValidationScan, Flow(Me.Label4, Me.txtValidateItemNumber, Me.btnValidateTagsStartStop, Me.lblValidateItemDescription, Me.lblValidatationAWCItemNumber),
              Me.pnlObsInfo, Flow(Me.tsValidation, Caption("Start counts"), Me.txtDepth, Me.txtLabels, Caption("ID"), Me.txtID, Me.btnExportTagAWCSettings), Me.tbctlMain)

        Me._startButton = Me.btnValidateTagsStartStop

        Me.ClientSize = New Size(900, 640)
        Me.Controls.Add(Me.ppLoading)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.ssStatus)
        Me.Name = "frmMain"
        Me.StartPosition = FormStartPosition.CenterScreen

        AddHandler Me.Shown, AddressOf HandleFormShown
        AddHandler Me.tmrUpdateScanningIcon.Tick, AddressOf BlinkTabHeader
        AddHandler Me.Timer1.Tick, AddressOf HandleRunModeTick
        AddHandler Me.bgwRetrieveRFIDTable.DoWork, AddressOf OnWorkerDoWork
        AddHandler Me.bgwRetrieveRFIDTable.ProgressChanged, AddressOf OnWorkerProgressChanged
        AddHandler Me.bgwRetrieveRFIDTable.RunWorkerCompleted, AddressOf OnWorkerCompleted
        AddHandler Me.btnMenu.Click, AddressOf OnMenuButtonClick
        AddHandler Me.mnuOptions.Click, AddressOf OnSettingsClicked
        AddHandler Me.mnuExit.Click, Sub() Close()
        AddHandler Me.btnPrintStart.Click, AddressOf OnStartRunClick
        AddHandler Me.btnPrintPause.Click, AddressOf TogglePrintingLevel
        AddHandler Me.btnPrintStatusOK.Click, AddressOf OnPrintButtonClick
        AddHandler Me.btnPrintStatusCancel.Click, AddressOf OnPrintButtonClick
        AddHandler Me.btnPrintStatusResume.Click, AddressOf OnPrintButtonClick
        AddHandler Me.txtValidateItemNumber.TextChanged, AddressOf OnItemNumberChanged
        AddHandler Me.btnValidateTagsStartStop.Click, AddressOf HandleStartStopClick
        AddHandler Me.tbctlMain.TabPageChanged, AddressOf HandleTabPageChanged
    End Sub

#End Region

End Class
