' Holds the state of the main form, which has a validation-scan tab and a print-labels tab. The
' fields keep the barcode engine and scanner, an RFID reader control, a printer control, shift and
' tag managers, the current print run, item records, pass and fail counters, and the settings for
' the last message box. The regex constants check scanned or typed tag IDs, quantities, item
' numbers and serial numbers. When the form closes, scanners are disconnected first, and then the
' printer and reader controls go together in one array to a shared holder.
Imports RenleTro.Threading
Imports RenleTro.Logging
Imports RenleTro.Reflection
Imports RenleTro.Windows.Forms
Imports RenleTro.CabineTRACK.AWC
Imports System.Timers
Imports System.Threading.Thread
Imports System.Data.OleDb
Imports System.ComponentModel
Imports RenleTro.Zebra.BarcodeEngine
Imports System.Threading
Imports RenleTro.Collections.Generic
Imports XtraT = DevExpress.XtraTab

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Constants"

#Region "Regular Expressions"
    ''' <summary>
    ''' Matches one of W, X, T or P followed by 7 to 12 digits. For example, "W1234567" matches,
    ''' while "W123456" (six digits) and "w1234567" (lowercase) do not.
    ''' </summary>
    Private Const TagIdPattern As String = "^[WXTP][0-9]{7,12}$"
    ''' <summary>
    ''' Matches the same tag ID with exactly two leading digits, such as "12W1234567".
    ''' </summary>
    Private Const TwoDigitTagIdPattern As String = "^[0-9]{2}[WXTP][0-9]{7,12}$"
    ''' <summary>
    ''' Matches the same tag ID with exactly three leading digits, such as "123P1234567".
    ''' </summary>
    Private Const ThreeDigitTagIdPattern As String = "^[0-9]{3}[WXTP][0-9]{7,12}$"
    ''' <summary>
    ''' Accepts whole numbers from 1 to 5000 with no leading zero. The alternatives cover 1–9,
    ''' 10–99, 100–999, 1000–4999 and exactly 5000, so "5000" matches and "5001", "0" and "05" fail.
    ''' </summary>
    Private Const QuantityPattern As String = "^([1-9]|[1-9][0-9]|[1-9][0-9]{2}|[1-4][0-9]{3}|5000)$"
    ''' <summary>
    ''' Needs uppercase alphanumeric segments with at least one hyphen before the last segment.
    ''' "AB-12" and "AB--12" match, because -* can take one hyphen and the required hyphen takes the
    ''' next. "AB12" and "ab-12" fail.
    ''' </summary>
    Private Const ItemNumberPattern As String = "^([0-9A-Z]+-*[0-9A-Z]*-[0-9A-Z]+)$"
    ''' <summary>
    ''' Is the same pattern as ItemNumberPattern, so changing that constant changes this criterion
    ''' too.
    ''' </summary>
    Private Const RSIItemCriteria As String = ItemNumberPattern
    ''' <summary>
    ''' Matches six or more digits with nothing else, such as "123456".
    ''' </summary>
    Private Const NumericCodePattern As String = "^[0-9]{6,}$"
    ''' <summary>
    ''' Matches a prefix, then one or more Z, then digits, then "W#", then digits. For "AB-1Z5W#2"
    ''' the prefix is "AB-1", and backtracking lets Z appear in the prefix as well.
    ''' </summary>
    Private Const SerialNumberPattern As String = "^[0-9A-Z-]+Z+[0-9]+W#[0-9]+$"
#End Region


#End Region

#Region "Scanning and Tag Reading/Validating"

    Private _barcodeEngine As BarcodeEngine
    Private _barcodeScanner As scanner = Nothing

    ''' <summary>
    ''' Validation Scan Control
    ''' </summary>
    Private _mainFormValidator As FormValidator

    ''' <summary>
    ''' Reader Control
    ''' </summary>
    Private ReaderControl As MXeControl

    ''' <summary>
    ''' Print Scan Control
    ''' </summary>
    Private _formValidator As FormValidator

    ''' <summary>
    ''' Printer Control 
    ''' </summary>
    Private _printerControl As PrinterControl

    ''' <summary>
    ''' Shift Manager 
    ''' </summary>
    Private Shifts As ShiftManager
    Private _tagManager As TagManager

    ''' <summary>
    ''' Print Run 
    ''' </summary>
    Private _printRun As PrintRun

    ''' <summary>
    ''' Printing Level
    ''' </summary>
    Private _printingLevel As PrintingLevel = CType(Singletons.ResourceNumberReader.ReadInt32(3828), PrintingLevel)


    ''' <summary>
    ''' List of AWCPartNumber against Tag information
    ''' </summary>
    Private _itemRecords As New SortedList(Of String, ItemRecord)


    ''' <summary>
    ''' Run Mode
    ''' </summary>
    Private _runMode As RunModes


    ''' <summary>
    ''' Start/Stop, determines when its scanned or not
    ''' </summary>
    Private _isRunning As Boolean

    Private _startButton As Button

    ''' <summary>
    ''' Current Item Number
    ''' </summary>
    Private _currentItemNumber As String

    Private _passCount As Integer

    ''' <summary>
    ''' Is Nothing until a list is assigned, so it must be created before any Add or Contains.
    ''' </summary>
    Private _countedEpcs As List(Of String)

    Private _awcClient As AWC96

#End Region

    ''' <summary>
    ''' Fail Count
    ''' </summary>
    Private _failCount As Integer

#Region "Enums"


#Region "Printing Print Levels"

    ''' <summary>
    ''' A value of -1 lies outside every zero-based index, which lets it mark that nothing is
    ''' selected.
    ''' </summary>
    Private Const IndexNone As Integer = -1
    Private Const IndexZero As Integer = 0
    Private Const IndexOne As Integer = 1
    Private Const IndexTwo As Integer = 2
    Private Const IndexThree As Integer = 3

#End Region

#End Region

#Region "Message Box Property Values"

    ''' <summary>
    ''' Last Message
    ''' </summary>
    Private _lastMessage As String

    ''' <summary>
    ''' Message Box Buttons
    ''' </summary>
    Private _messageButtons As MessageBoxButtons

    ''' <summary>
    ''' Message Box Icons
    ''' </summary>
    Private _messageIcon As MessageBoxIcon

    ''' <summary>
    ''' Message Box Default Button
    ''' </summary>
    Private _messageDefaultButton As MessageBoxDefaultButton

    ''' <summary>
    ''' Message Box Options
    ''' </summary>
    Private _messageOptions As MessageBoxOptions

    ''' <summary>
    ''' Message Box Result
    ''' </summary>
    Private _dialogResult As System.Windows.Forms.DialogResult

#End Region

#Region "Component Designer"

    ''' <summary>
    ''' Required by the Windows Form Designer
    ''' </summary>
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are WithEvents, any Handles clauses attach as soon as
    ''' InitializeComponent assigns them.
    ''' </summary>
    Friend WithEvents ilIcons As System.Windows.Forms.ImageList
    Friend WithEvents tbpValidationScan As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ppLoading As DevExpress.XtraWaitForm.ProgressPanel
    Friend WithEvents lblValidateItemDescription As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtValidateItemNumber As System.Windows.Forms.TextBox
    Friend WithEvents btnValidateTagsStartStop As System.Windows.Forms.Button
    Friend WithEvents pnlObsInfo As System.Windows.Forms.Panel
    Friend WithEvents lblValidateFailCount As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblValidatePassCount As System.Windows.Forms.Label
    Friend WithEvents lblCurPalletCount As System.Windows.Forms.Label
    Friend WithEvents tbpPrintLabels As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents lblPrintItemDescription As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtPrintRSIItemNumber As System.Windows.Forms.TextBox
    Friend WithEvents btnPrintStart As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents txtPrintQty As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pnlPrintStatus As System.Windows.Forms.Panel
    Friend WithEvents btnPrintCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnPrintPause As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lblPrintingLabels As System.Windows.Forms.Label
    Friend WithEvents ProgressBarControl1 As DevExpress.XtraEditors.ProgressBarControl
    Friend WithEvents pnlPrintStatusNotification As System.Windows.Forms.Panel
    Friend WithEvents btnPrintStatusOK As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnPrintStatusCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnPrintStatusResume As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lblIcon As System.Windows.Forms.Label
    Friend WithEvents lblPrintStatus As System.Windows.Forms.Label
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents lblValidateFullTagData As System.Windows.Forms.Label
    Friend WithEvents lblTagData As System.Windows.Forms.Label
    Friend WithEvents lblScanning As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblCurrentShift As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblBarcodeStatus As System.Windows.Forms.Label
    Friend WithEvents lblReaderStatus As System.Windows.Forms.Label
    Friend WithEvents lblPrinterStatus As System.Windows.Forms.Label
    Friend WithEvents btnMenu As System.Windows.Forms.Button
    ''' <summary>
    ''' The Windows.Forms timers here are fully qualified because System.Timers is also imported,
    ''' and their Tick events run on the UI thread.
    ''' </summary>
    Friend WithEvents tmrUpdateScanningIcon As System.Windows.Forms.Timer
    Friend WithEvents cmsMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' DoWork runs on a thread-pool thread, so controls must be updated only from ProgressChanged
    ''' or RunWorkerCompleted.
    ''' </summary>
    Friend WithEvents bgwRetrieveRFIDTable As System.ComponentModel.BackgroundWorker
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lblPrintAWCItemNumber As System.Windows.Forms.Label
    Friend WithEvents lblValidatationAWCItemNumber As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtPrintSONumber As System.Windows.Forms.TextBox

#End Region

    ''' <summary>
    ''' InitializeComponent creates and wires every designer control, so no control field may be
    ''' used before it returns.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The order matters: the shared handler gets the closing arguments first, scanners are
    ''' disconnected next, and only then are the thread-managed controls handed over.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As System.Windows.Forms.FormClosingEventArgs)
        Singletons.InstanceHolder0712.Invoke(Me, e)
        DisconnectScanners()
        ' This integer is read before the array is built and goes to the holder together with it.
        Dim b As Integer = Singletons.ResourceNumberReader.ReadInt32(400)
        ' The declared upper bound is the resource value minus one, so the array length equals
        ' that resource value. The two slot indexes read below must be less than it, or the
        ' assignment throws IndexOutOfRangeException.
        Dim controls As ThreadManager() = New ThreadManager(Singletons.ResourceNumberReader.ReadInt32(404) - 1) {}
        controls(Singletons.ResourceNumberReader.ReadInt32(408)) = _printerControl
        controls(Singletons.ResourceNumberReader.ReadInt32(412)) = ReaderControl
        Singletons.SingletonHolder0083.Invoke(b, controls)
    End Sub

End Class
