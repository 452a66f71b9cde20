' Runs the form's printing side: it applies the print-mode settings, shows whether the printer and
' scanner are connected, and drives a print run one label at a time. PrintNextLabel builds a label
' from the tag manager's next tag and sends it to the printer control. ProcessLabelReply then
' handles the printer's reply. If the print succeeded and the printing level still allows it, the
' reply calls PrintNextLabel again, so the loop continues until _printRun reports it is done or a
' reply fails. _printingLevel, _printRun, _printerControl and _tagManager are shared by these
' methods, and _printingLevel decides whether the chain goes on.
Imports System.IO
Imports RenleTro
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.CabineTRACK.CALVENEX.API
Imports RenleTro.CabineTRACK.Printing
Imports RenleTro.CabineTRACK.Printing.RTF
Imports RenleTro.CabineTRACK.Tags
Imports RenleTro.Printing
Imports RenleTro.RFID.EPCglobal
Imports RenleTro.RFID.EPCglobal.Implementations
Imports RenleTro.RFID.EPCglobal.Implementations.Mifare
Imports RenleTro.RFID.ThingMagic
Imports Singletons

Partial Public Class frmMain
    Inherits Form

#Region "Settings"

    Private Sub HandleFormShown(ByVal sender As Object, ByVal e As EventArgs)
        ' Whether ApplyPrintMode treats this showing as a startup comes from a stored numeric
        ' setting, not from anything about the event.
        ApplyPrintMode(ResourceNumberReader.ReadInt32(840) <> 0)
    End Sub

    ''' <summary>
    ''' The printing level and whether the print quantity can be edited are both read from resource
    ''' values. A startup clears the job, item and description fields. Any other call only enables
    ''' pairing when the form validator passes.
    ''' </summary>
    Private Sub ApplyPrintMode(ByVal isStartup As Boolean)
        Me._printingLevel = CType(ResourceNumberReader.ReadInt32(844), PrintingLevel)
        Me.txtPrintQty.Enabled = ResourceNumberReader.ReadInt32(848) <> 0
        If isStartup Then
            Me.txtJobNumber.EditValue = Nothing
            Me.txtItemNumber.EditValue = Nothing
            Me.txtDescription.EditValue = Nothing
        Else
            Me.btnPair.Enabled = Me._formValidator.IsValid
        End If
        ' Focus returns to the job number in both cases, so entry always restarts at the first
        ' field.
        Me.txtJobNumber.Focus()
    End Sub

#End Region

#Region "Printing"

    Private Sub RefreshPrinterStatus()
        Dim printerConnected As Boolean = False
        ' With no printer control, the status stays false and the label shows the disconnected
        ' text and colours instead of throwing.
        If Me._printerControl IsNot Nothing Then
            printerConnected = Me._printerControl.IsConnected
        End If
        ' The text is a printer prefix followed by one of two suffixes. The scanner status uses
        ' the same two suffixes with a different prefix.
        Dim statusText As String = ResourceStringReader.ReadString(2485) & If(printerConnected, ResourceStringReader.ReadString(2527), ResourceStringReader.ReadString(2510))
        lblPrinterStatus.Text = statusText
        lblPrinterStatus.ForeColor = If(printerConnected, My.Resources.FriendlyMessageColor_Status_Good, My.Resources.FriendlyMessageColor_Status_Bad)
        lblPrinterStatus.BackColor = If(printerConnected, My.Resources.FriendlyMessageColor_Action_Good, My.Resources.FriendlyMessageColor_Action_Bad)
    End Sub

    Private Sub RefreshScannerStatus()
        Dim scannerConnected As Boolean = False
        ' The scanner counts as connected when the engine reports at least one device.
        If Me._barcodeEngine IsNot Nothing Then
            scannerConnected = Me._barcodeEngine.DeviceCount > 0
        End If
        Dim statusText As String = ResourceStringReader.ReadString(2542) & If(scannerConnected, ResourceStringReader.ReadString(2527), ResourceStringReader.ReadString(2510))
        lblBarcodeStatus.Text = statusText
        lblBarcodeStatus.ForeColor = If(scannerConnected, My.Resources.FriendlyMessageColor_Status_Good, My.Resources.FriendlyMessageColor_Status_Bad)
        lblBarcodeStatus.BackColor = If(scannerConnected, My.Resources.FriendlyMessageColor_Action_Good, My.Resources.FriendlyMessageColor_Action_Bad)
    End Sub

    ''' <summary>
    ''' Handles the printer's reply to one label. A successful print with data counts one printed
    ''' label and moves the run on; an empty reply or a failed print stops printing and warns the
    ''' operator.
    ''' </summary>
    Private Sub ProcessLabelReply(ByVal success As Boolean, ByVal data As String)
        If success And String.IsNullOrEmpty(data) = False Then
            ' The reply is split on two resource separators, with split options taken from a
            ' resource value. The number of fields picks which record constructor is used.
            Dim fields As String() = data.Split(New String() {ResourceStringReader.ReadString(2567), ResourceStringReader.ReadString(2572)}, CType(ResourceNumberReader.ReadInt32(880), StringSplitOptions))
            Dim record As RFIDPrintLogRecord = Nothing
            If fields.Length = 6 Then
                record = New RFIDPrintLogRecord(fields(0), fields(1), fields(2), fields(3), fields(4), fields(5))
            ElseIf fields.Length = 3 Then
                record = New RFIDPrintLogRecord(fields(0), fields(1), fields(2))
            Else
                Logger.Log(CType(ResourceNumberReader.ReadInt32(928), Logger.LogLevel), ResourceStringReader.ReadString(2575), data)
                record = New RFIDPrintLogRecord()
            End If
            Logger.Log(CType(ResourceNumberReader.ReadInt32(940), Logger.LogLevel), ResourceStringReader.ReadString(2638), record.ToString())
            ' The status is compared with a resource string, and a resource flag chooses whether
            ' case is ignored. Only a match counts as a printed label.
            If record IsNot Nothing And String.Compare(record.RFIDStatus, ResourceStringReader.ReadString(2683), ResourceNumberReader.ReadInt32(952) <> 0) = 0 Then
                Me._printRun.PrintedQty += 1
                Me.rcdPrintedQty.DataValue = Me._printRun.PrintedQty
                Me.txtRFIDStatus.ForeColor = My.Resources.FriendlyMessageColor_Status_Good
                ' Returning here skips the status text and the next-label call, so no further
                ' label is sent once the run is complete.
                If Me._printRun.IsDone Then
                    Me._printingLevel = CType(ResourceNumberReader.ReadInt32(964), PrintingLevel)
                    Me.txtRFIDStatus.ForeColor = My.Resources.FriendlyMessageColor_Status_Good
                    Me.btnPrintCancel.Enabled = ResourceNumberReader.ReadInt32(968) <> 0
                    Me.btnPrintStart.Enabled = ResourceNumberReader.ReadInt32(972) <> 0
                    SetMessageBox(ResourceStringReader.ReadString(2700), CType(ResourceNumberReader.ReadInt32(976), MessageBoxButtons), CType(ResourceNumberReader.ReadInt32(980), MessageBoxIcon), CType(ResourceNumberReader.ReadInt32(984), MessageBoxDefaultButton), CType(ResourceNumberReader.ReadInt32(988), MessageBoxOptions))
                    Return
                End If
                ' Shows the number of the label now being printed. For example, with 3 of 10
                ' printed, the text gets 4 and 10.
                Me.txtPrintStatus.Text = String.Format(ResourceStringReader.ReadString(2737), Me._printRun.PrintedQty + 1, Me._printRun.PrintQuantity)
                ' The chain only continues while the printing level equals this resource value.
                ' Any other level leaves the run waiting after this label.
                If Me._printingLevel = ResourceNumberReader.ReadInt32(996) Then
                    PrintNextLabel()
                End If
            Else
                ' A reply whose status does not match sets the level, the colour and the message,
                ' but leaves the run buttons as they were.
                Me._printingLevel = CType(ResourceNumberReader.ReadInt32(1000), PrintingLevel)
                Me.txtRFIDStatus.ForeColor = My.Resources.FriendlyMessageColor_Action_Bad
                SetMessageBox(ResourceStringReader.ReadString(2790), CType(ResourceNumberReader.ReadInt32(1004), MessageBoxButtons), CType(ResourceNumberReader.ReadInt32(1008), MessageBoxIcon), CType(ResourceNumberReader.ReadInt32(1012), MessageBoxDefaultButton), CType(ResourceNumberReader.ReadInt32(1016), MessageBoxOptions))
            End If
        Else
            ' A failed print or an empty reply sets the run buttons and the printing level from their
            ' resource values.
            Me._printingLevel = CType(ResourceNumberReader.ReadInt32(1020), PrintingLevel)
            Me.txtRFIDStatus.ForeColor = My.Resources.FriendlyMessageColor_Action_Bad
            Me.btnPrintCancel.Enabled = ResourceNumberReader.ReadInt32(1024) <> 0
            Me.btnPrintStart.Enabled = ResourceNumberReader.ReadInt32(1028) <> 0
            SetMessageBox(ResourceStringReader.ReadString(2922), CType(ResourceNumberReader.ReadInt32(1032), MessageBoxButtons), CType(ResourceNumberReader.ReadInt32(1036), MessageBoxIcon), CType(ResourceNumberReader.ReadInt32(1040), MessageBoxDefaultButton), CType(ResourceNumberReader.ReadInt32(1044), MessageBoxOptions))
        End If
    End Sub

    Private Sub PrintNextLabel()
        ' The tag text goes through two replacements, one substituting and one removing a resource
        ' string, before it is embedded in the label format.
        Dim tagData As String = Me._tagManager.GetNextTag().ToString()
        tagData = tagData.Replace(ResourceStringReader.ReadString(2985), ResourceStringReader.ReadString(2996))
        tagData = tagData.Replace(ResourceStringReader.ReadString(3007), "")
        Dim labelFormat As String = RTFLabel.BuildLabelFormatAsString(tagData, Me._printRun)
        ' Both the tag text and the full label format are logged before printing, so they are recorded even
        ' if the print call throws.
        Logger.Log(CType(ResourceNumberReader.ReadInt32(1048), Logger.LogLevel), ResourceStringReader.ReadString(3010) & tagData)
        Logger.Log(CType(ResourceNumberReader.ReadInt32(1056), Logger.LogLevel), ResourceStringReader.ReadString(3037) & labelFormat)
        ' The reply to this label comes back through ProcessLabelReply, which may call this method
        ' again.
        Me._printerControl.SendLabelFormat(labelFormat)
    End Sub

    Private Sub OpenPrintLog()
        Dim logPath As String = Path.Combine(AppDataPaths.GetDataFolderPath(), ResourceStringReader.ReadString(3064))
        ' If the log file exists, its containing folder is opened through the shell, not the file
        ' itself.
        If File.Exists(logPath) Then
            Process.Start(My.Computer.FileSystem.GetParentPath(logPath))
            Return
        End If
        ' If the log does not exist, it is created with resource text and a resource append flag.
        ' The folder is not opened on that call, so a second call is needed to open it.
        My.Computer.FileSystem.WriteAllText(logPath, ResourceStringReader.ReadString(3099), ResourceNumberReader.ReadInt32(1064) <> 0)
    End Sub

#End Region

End Class
