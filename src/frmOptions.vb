' Declares the fields, constructor and disposal logic for a Windows Forms options dialog whose
' controls are spread over a tab control with pages for general settings, the reader, security,
' the database, email notification, printing, tag data and shifts. The constructor builds the
' controls through InitializeComponent and only then records whether the dialog is view-only. The
' form's state is kept in the private fields. Dispose releases the designer's component container
' before handing off to the base form.
Imports RenleTro.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Every control is declared Friend WithEvents, so Handles clauses can bind to it and other
    ''' code in the same assembly can reach it; assigning a new object to one of these fields moves
    ''' the Handles-bound handlers to that object.
    ''' </summary>
    Friend WithEvents lblOptionName2 As System.Windows.Forms.Label
    Friend WithEvents lblSeparator2 As System.Windows.Forms.Label
    Friend WithEvents btnOK2 As System.Windows.Forms.Button
    Friend WithEvents btnCancel2 As System.Windows.Forms.Button
    Friend WithEvents chkEnableEmailNotifications2 As System.Windows.Forms.CheckBox
    Friend WithEvents lblSMTPServerName2 As System.Windows.Forms.Label
    Friend WithEvents txtSMTPServerName2 As System.Windows.Forms.TextBox
    Friend WithEvents lblFromAdrs2 As System.Windows.Forms.Label
    Friend WithEvents txtFromAddress2 As System.Windows.Forms.TextBox
    Friend WithEvents lblToAddress2 As System.Windows.Forms.Label
    Friend WithEvents txtToAddress2 As System.Windows.Forms.TextBox
    Friend WithEvents lblSubject2 As System.Windows.Forms.Label
    Friend WithEvents txtSubject2 As System.Windows.Forms.TextBox
    Friend WithEvents btnSendTestEmail2 As System.Windows.Forms.Button
    Friend WithEvents lblSQLConnectionString2 As System.Windows.Forms.Label
    Friend WithEvents txtSQLConnectionString2 As System.Windows.Forms.TextBox
    Friend WithEvents btnSQLTest2 As System.Windows.Forms.Button
    Friend WithEvents btnTestConnection2 As System.Windows.Forms.Button
    Friend WithEvents lblRG900Info2 As System.Windows.Forms.Label
    Friend WithEvents lblRG900Status2 As System.Windows.Forms.Label
    Friend WithEvents lblNewPassword12 As System.Windows.Forms.Label
    Friend WithEvents txtNewPassword12 As System.Windows.Forms.TextBox
    Friend WithEvents lblNewPassword22 As System.Windows.Forms.Label
    Friend WithEvents txtNewPassword22 As System.Windows.Forms.TextBox
    Friend WithEvents btnSetNewPassword3 As System.Windows.Forms.Button
    Friend WithEvents lblCurrentPassword2 As System.Windows.Forms.Label
    Friend WithEvents txtCurrentPassword2 As System.Windows.Forms.TextBox
    Friend WithEvents lblRG900Power2 As System.Windows.Forms.Label
    Friend WithEvents txtRFIDPower2 As System.Windows.Forms.TextBox
    Friend WithEvents lblRG900PowerUoM2 As System.Windows.Forms.Label
    ''' <summary>
    ''' The tab control hosts the pages declared below it, including zebraTab, tagDataTab and
    ''' shiftsTab, which come later in this list; where a page appears on screen depends on the
    ''' order it is added to TabPages, not on the order of these fields.
    ''' </summary>
    Friend WithEvents tbcPanels2 As System.Windows.Forms.TabControl
    Friend WithEvents tabGeneral2 As System.Windows.Forms.TabPage
    Friend WithEvents tabRG9502 As System.Windows.Forms.TabPage
    Friend WithEvents tabSecurity2 As System.Windows.Forms.TabPage
    Friend WithEvents tabDatabase2 As System.Windows.Forms.TabPage
    Friend WithEvents tabEmailNotification2 As System.Windows.Forms.TabPage
    Friend WithEvents btnDownActivityTimeout2 As System.Windows.Forms.Button
    Friend WithEvents btnUpActivityTimeout2 As System.Windows.Forms.Button
    Friend WithEvents titleLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' The table layout panel holds a column of buttons named after the tab pages.
    ''' </summary>
    Friend WithEvents tlpMenu2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnRG9502 As System.Windows.Forms.Button
    Friend WithEvents btnGeneral2 As System.Windows.Forms.Button
    Friend WithEvents btnDatabase2 As System.Windows.Forms.Button
    Friend WithEvents currentPasswordGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents newPasswordGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents txtConfirmCurrentPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtConfirmNewPassword As System.Windows.Forms.TextBox
    Friend WithEvents newPasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents confirmPasswordLabel As System.Windows.Forms.Label
    Friend WithEvents setNewPassword2Button As System.Windows.Forms.Button
    ''' <summary>
    ''' SpinEdit and RadioGroup come from the DevExpress XtraEditors library rather than
    ''' System.Windows.Forms, so their value and event members follow that library's API.
    ''' </summary>
    Friend WithEvents scanTimeSpinEdit As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents zebraTab As System.Windows.Forms.TabPage
    Friend WithEvents zebraButton As System.Windows.Forms.Button
    ''' <summary>
    ''' Menu items and separators are declared alternately here, but the order the menu shows them
    ''' in is the order they are added to the strip's Items collection.
    ''' </summary>
    Friend WithEvents contextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents whiteWoodMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents firstMenuSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents stainedMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents finishedMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents glazedMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents fourthMenuSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents insertPanelMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tagDataTab As System.Windows.Forms.TabPage
    Friend WithEvents mfrCodeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents stationIdTextBox As System.Windows.Forms.TextBox
    Friend WithEvents plantCodeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents stationIdLabel As System.Windows.Forms.Label
    Friend WithEvents plantCodeLabel As System.Windows.Forms.Label
    Friend WithEvents mfrCodeLabel As System.Windows.Forms.Label
    Friend WithEvents filterValueComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents filterValueLabel As System.Windows.Forms.Label
    Friend WithEvents securityButton As System.Windows.Forms.Button
    Friend WithEvents tagDataButton As System.Windows.Forms.Button
    Friend WithEvents shiftsButton As System.Windows.Forms.Button
    Friend WithEvents shiftsTab As System.Windows.Forms.TabPage
    Friend WithEvents shift1StartLabel As System.Windows.Forms.Label
    Friend WithEvents shift1StartPicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents shift2StartLabel As System.Windows.Forms.Label
    Friend WithEvents shift2StartPicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents shift3StartLabel As System.Windows.Forms.Label
    Friend WithEvents shift3StartPicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents umiLabelsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents fileLocationTextBox As System.Windows.Forms.TextBox
    Friend WithEvents browseButton As System.Windows.Forms.Button
    Friend WithEvents fileLocationLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' OpenFileDialog is a component, not a control, so it has no place in any container's Controls
    ''' collection.
    ''' </summary>
    Friend WithEvents itemNumbersOpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents zebraPrinterIpTextBox As System.Windows.Forms.TextBox
    Friend WithEvents rg900SerialLabel As System.Windows.Forms.Label
    Friend WithEvents rg900SerialComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents printerPingButton As System.Windows.Forms.Button
    Friend WithEvents connectionRadioGroup As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents emailNotificationButton As System.Windows.Forms.Button
    Friend WithEvents spnActivityTimeout As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents rgLabelZoneType As DevExpress.XtraEditors.RadioGroup
    ''' <summary>
    ''' A MaskedTextBox only accepts characters that fit its Mask, so reading its Text may return
    ''' prompt or literal characters unless the text mask format excludes them.
    ''' </summary>
    Friend WithEvents mtxtNumberOfLabels As System.Windows.Forms.MaskedTextBox
    Friend WithEvents nudTargetDefault_TargetMin As System.Windows.Forms.NumericUpDown
    Friend WithEvents dtpStart As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpEnd As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpReceived As System.Windows.Forms.DateTimePicker
    Friend WithEvents cboPrinters_FTDI As System.Windows.Forms.ComboBox
    Friend WithEvents txtRG900Address As System.Windows.Forms.TextBox
    Friend WithEvents cboRFIDRegion As System.Windows.Forms.ComboBox

    ''' <summary>
    ''' Starts as Nothing, meaning no tab page has been recorded yet; the explicit initializer
    ''' matches the default for a reference field.
    ''' </summary>
    Private _activeTabPage As System.Windows.Forms.TabPage = Nothing
    ''' <summary>
    ''' Stays False while InitializeComponent runs, because the constructor assigns it only after
    ''' that call, so any handler that fires during control setup sees an editable form.
    ''' </summary>
    Private _viewOnly As Boolean
    ''' <summary>
    ''' Not assigned here, so it is Nothing until some other member creates it.
    ''' </summary>
    Private _formValidator As FormValidator
    ''' <summary>
    ''' Protected so that forms derived from this one can reach the reader control; nothing here
    ''' assigns it, so it begins as Nothing.
    ''' </summary>
    Protected mReaderCtrl As MXeControl

    ''' <summary>
    ''' Callers must choose at construction whether the dialog is read-only; there is no
    ''' parameterless constructor here.
    ''' </summary>
    Public Sub New(ByVal ViewOnly As Boolean)
        MyBase.New()
        ' Must run first, because it creates the controls that the fields above refer to; until it
        ' returns, those fields are Nothing.
        Me.InitializeComponent()
        _viewOnly = ViewOnly
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only when Dispose is called explicitly, not from a finalizer, so
        ' managed objects are touched only then; _components is checked because it stays Nothing
        ' when the designer registers no components.
        If disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        ' Always called, whether or not _components exists, so the base form can release its
        ' window handle and child controls.
        MyBase.Dispose(disposing)
    End Sub
End Class
