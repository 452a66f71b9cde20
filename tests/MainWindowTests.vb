''' <summary>
''' The main window from its start: devices, the item list, look-up, scans, the printing level,
''' the message panel and closing.
''' </summary>
Public Class MainWindowTests

    <Fact>
    Public Sub StartShowsBothTabsAndConnectsReaderAndScanner()
        Dim main As frmMain = OpenMain()
        Try
            ' The tab captions are compared in order, so a renamed, reordered or extra tab fails
            ' the test.
            Assert.Equal({"Print Labels", "Validation Scan"}, main.XtraTabControl1.TabPages.Cast(Of TabPage)().Select(Function(p) p.Text).ToArray())
            Assert.StartsWith("Version ", main.lblVersion.Text)
            Assert.Matches("^Shift [123] - Next Change: ", main.lblCurrentShift.Text)
            ' The reader connects on its own thread, so the green status is polled with WaitFor
            ' instead of being read at once; the port text check after it relies on that
            ' connection having happened.
            Assert.True(WaitFor(Function() main.lblReaderStatus.ForeColor = Color.Green))
            Assert.Equal("MXe Mode: " & App.Configuration.RFIDReaderPort, main.lblReaderStatus.Text)
            ' The barcode scanner's state is checked through a back colour taken from the project
            ' resources, not through text.
            Assert.Equal(Global.CabineTRACK.LabelPrinter.VELRIRA.My.Resources.FriendlyMessageColor_Action_Good, main.lblBarcodeStatus.BackColor)
        Finally
            CloseMain(main)
        End Try
    End Sub

    <Fact>
    Public Sub ItemFileLoadsGoodRowsAndSaysWhenMissingOrWithoutAGoodRow()
        Dim main As frmMain = OpenMain()
        Try
            ' The load at start stops at OpenPrintLog (its file name comes from the hidden table), so
            ' the load that a new item file in Options makes is used.
            App.Configuration.SavedItemsPath = TempFile("items2.txt", Items, "R1002-B" & vbTab & "89446-B1234" & vbTab & "10" & vbTab & "20" & vbTab & "C", "R1001-A" & vbTab & "DUPLICATE" & vbTab & "1" & vbTab & "1" & vbTab & "L", "short" & vbTab & "row")
            ' A file whose rows are all usable or quietly skipped gives no dialog at all.
            Assert.Empty(WithDialogs(Sub() CallPrivate(main, "LoadItemsFromFile")))
            Dim records = DirectCast(GetField(main, "_itemRecords"), SortedList(Of String, ItemRecord))
            ' The keys come out sorted because the records sit in a SortedList; the two-field
            ' "short row" is left out, and the DUPLICATE row for R1001-A does not displace the
            ' value checked next.
            Assert.Equal({"R1001-A", "R1002-B"}, records.Keys.ToArray())
            ' The leading space in the CALVENEX number is kept as loaded, so any comparison
            ' against it must include the space.
            Assert.Equal(" 77311-4413", records("R1001-A").CALVENEXItemNumber)

            App.Configuration.SavedItemsPath = Path.Combine(Work, "missing.txt")
            ' A missing file is reported by a message, not by an exception.
            Assert.Equal({"The saved item file could not be found."}, WithDialogs(Sub() CallPrivate(main, "LoadItemsFromFile")))
            App.Configuration.SavedItemsPath = TempFile("bad.txt", "one", "two" & vbTab & "fields")
            Assert.Equal({"No records were loaded from the file."}, WithDialogs(Sub() CallPrivate(main, "LoadItemsFromFile")))
            ' records was fetched before these two loads, so its emptiness shows that the failed
            ' load cleared the same list rather than swapping in a new one.
            Assert.Empty(records)
        Finally
            CloseMain(main)
        End Try
    End Sub

    <Fact>
    Public Sub TypingAnItemShowsItsCalvenexNumberAndDescriptionAndAnUnknownOneClearsThem()
        Dim main As frmMain = OpenMain()
        Try
            ' Items are loaded explicitly first; the text box then looks the item up on each Text
            ' change, with no button press.
            CallPrivate(main, "LoadItemsFromFile")
            main.txtPrintRSIItemNumber.Text = "R1001-A"
            Assert.Equal(" 77311-4413", main.lblPrintAWCItemNumber.Text)
            Assert.Equal("12.5 x 30, grain L", main.lblPrintItemDescription.Text)
            ' An unknown item blanks both labels instead of leaving the previous item's values
            ' showing.
            main.txtPrintRSIItemNumber.Text = "R9999-Z"
            Assert.Equal("", main.lblPrintAWCItemNumber.Text)
            Assert.Equal("", main.lblPrintItemDescription.Text)
        Finally
            CloseMain(main)
        End Try
    End Sub

    <Fact>
    Public Sub ScansFillItemSoAndQuantityAndAnUnknownCodeWarns()
        Dim main As frmMain = OpenMain()
        ' Scans are fed through the file this variable names: each appended line is one scan,
        ' written as symbology, a space, then the data.
        Dim scanner As String = Environment.GetEnvironmentVariable("CABINETRACK_SCANNER_FILE")
        Try
            ' The lower-case rc1001-4500123 is split at the dash: the part before it, upper-cased,
            ' fills the item and the part after it fills the SO number.
            File.AppendAllText(scanner, "Code128 rc1001-4500123" & vbLf)
            Assert.True(WaitFor(Function() main.txtPrintRSIItemNumber.Text = "RC1001"))
            Assert.Equal("4500123", main.txtPrintSONumber.Text)
            ' Code39 0012 fills the quantity with its leading zeros intact, while R1002-B is taken
            ' whole as the item even though it has a dash.
            File.AppendAllText(scanner, "Code39 0012" & vbLf & "Code128 R1002-B" & vbLf)
            Assert.True(WaitFor(Function() main.txtPrintRSIItemNumber.Text = "R1002-B"))
            Assert.Equal("0012", main.txtPrintQty.Text)

            ' The two bad scans are read on another thread, so the test waits until both dialogs
            ' have appeared before WithDialogs returns its list.
            WithDialogs(Sub()
                            File.AppendAllText(scanner, "Code128 XYZ" & vbLf & "Code39 S777" & vbLf)
                            WaitFor(Function() Dialogs.Count = 2)
                        End Sub)
            Assert.Equal({"The barcode 'XYZ' is not an item number, SO number or quantity.", "The scanned number 'S777' does not match this run."}, Dialogs)
            ' Neither rejected scan touches the SO number that the first scan set.
            Assert.Equal("4500123", main.txtPrintSONumber.Text)
        Finally
            CloseMain(main)
        End Try
    End Sub

    <Fact>
    Public Sub PrintingLevelSwitchesAndTheMessagePanelAnswersByLevel()
        Dim main As frmMain = OpenMain()
        Try
            ' One toggle from the level the window starts at gives QuantityOnly, shown both on the
            ' button and in the private field.
            CallPrivate(main, "TogglePrintingLevel", Nothing, EventArgs.Empty)
            Assert.Equal("Quantity Only", main.btnPrintPause.Text)
            Assert.Equal(PrintingLevel.QuantityOnly, GetField(main, "_printingLevel"))

            ' OK and Cancel fill the two right-hand buttons.
            CallPrivate(main, "SetMessageBox", "Check the label", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, MessageBoxOptions.RightAlign)
            Assert.True(main.pnlPrintStatusNotification.Visible)
            Assert.Equal("Check the label", main.lblPrintStatus.Text)
            Assert.Equal(ContentAlignment.MiddleRight, main.lblPrintStatus.TextAlign)
            Assert.Equal(2, main.lblIcon.ImageIndex)
            Assert.False(main.btnPrintStatusOK.Visible)
            Assert.Equal({"OK", "Cancel"}, {main.btnPrintStatusCancel.Text, main.btnPrintStatusResume.Text})

            ' At the start level only OK or Cancel answers; Cancel hides the panel.
            CallPrivate(main, "SetMessageBox", "Again?", MessageBoxButtons.RetryCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            ' DefaultDesktopOnly, unlike RightAlign above, leaves the text aligned left.
            Assert.Equal(ContentAlignment.MiddleLeft, main.lblPrintStatus.TextAlign)
            SetField(main, "_printingLevel", PrintingLevel.Start)
            ' In the layout shown above, the first choice (Retry here) sits on
            ' btnPrintStatusCancel, and at this level it leaves the panel open.
            main.btnPrintStatusCancel.PerformClick()
            Assert.True(main.pnlPrintStatusNotification.Visible)
            main.btnPrintStatusResume.PerformClick()
            Assert.False(main.pnlPrintStatusNotification.Visible)
        Finally
            CloseMain(main)
        End Try
    End Sub

    <Fact>
    Public Sub ClosingLetsTheScannersGoBeforeTheHiddenHandOver()
        Dim main As frmMain = OpenMain()
        Dim scanner As String = Environment.GetEnvironmentVariable("CABINETRACK_SCANNER_FILE")
        Try
            ' The printer and reader hand-over sizes its array from the hidden table (0), so it stops
            ' there, after the scanners are let go.
            Assert.Throws(Of IndexOutOfRangeException)(Sub() CallPrivate(main, "OnFormClosing", New FormClosingEventArgs(CloseReason.UserClosing, False)))
            ' A scan written after closing must go unread, which shows the scanners were released
            ' before the exception.
            File.AppendAllText(scanner, "Code128 R1001-A" & vbLf)
            ' WaitFor is expected to time out here, so the short wait keeps the test quick.
            Assert.False(WaitFor(Function() main.txtPrintRSIItemNumber.Text <> "", 1))
        Finally
            ' The hand-over never finished, so the printer and reader threads are stopped here
            ' directly and the window is disposed instead of going through CloseMain.
            DirectCast(GetField(main, "_printerControl"), PrinterControl).Stop(2000)
            DirectCast(GetField(main, "ReaderControl"), MXeControl).Stop(2000)
            main.Dispose()
        End Try
    End Sub

End Class
