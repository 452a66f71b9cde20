Imports RenleTro.CabineTRACK.AWC

''' <summary>
''' A print run: the label built from the template, the rules that start a run, and the printer
''' control and ZebraComm against the printer stand-in.
''' </summary>
Public Class PrintRunTests

    <Fact>
    Public Sub LabelCarriesTagItemSizesSoAndCalvenexNumberWithCommandCharactersBlanked()
        ' LabelFormat is shared, so each test sets the default template before building a label.
        RTFLabel.LabelFormat = RTFLabel.DEFAULT_TEMPLATE
        Dim run As New PrintRun("R1001-A", "45^00~123", 12, 30, "89446-A9160", 3)
        Dim label As String = RTFLabel.BuildLabelFormatAsString("AC4A0000", run)
        Assert.Contains("^RFW,H,1,14,1^FDAC4A0000^FS", label)
        Assert.Contains("^FB300,1,0,L^FDR1001-A^FS", label)
        ' Sizes are written with eight decimals, so 12 becomes 12.00000000.
        Assert.Contains("^FD12.00000000^FS", label)
        Assert.Contains("^FD30.00000000^FS", label)
        ' Each ^ and ~ in the SO number became a space, so 45^00~123 prints as 45 00 123.
        Assert.Contains("^FD45 00 123^FS", label)
        Assert.Contains("^FD89446-A9160^FS", label)
        ' The date uses the current culture's short date pattern.
        Assert.Contains("^FD" & run.PickDate.ToString("d") & "^FS", label)
        ' A missing value gives no label at all.
        Assert.Null(RTFLabel.BuildLabelFormatAsString("AC4A0000", New PrintRun("R1001-A", Nothing, 1, 1, "89446-A9160", 1)))
    End Sub

    <Fact>
    Public Sub RunStartsOnlyForAKnownItemAndANumericQuantity()
        Dim main As frmMain = OpenMain()
        Try
            CallPrivate(main, "LoadItemsFromFile")
            ' The SO number stays fixed while the item and the quantity are varied across three
            ' attempts.
            main.txtPrintSONumber.Text = "4500123"
            main.txtPrintRSIItemNumber.Text = "R9999-Z"
            main.txtPrintQty.Text = "3"
            ' An item that is not in the loaded list starts no run.
            CallPrivate(main, "OnStartRunClick", Nothing, EventArgs.Empty)
            Assert.Null(GetField(main, "_printRun"))

            main.txtPrintRSIItemNumber.Text = "R1001-A"
            main.txtPrintQty.Text = ""
            CallPrivate(main, "OnStartRunClick", Nothing, EventArgs.Empty)
            Assert.Null(GetField(main, "_printRun"))

            ' A good run is set up and its tag made; sending its first label stops where PrintNextLabel replaces
            ' text named by the hidden table (an empty search string).
            main.txtPrintQty.Text = "3"
            Assert.Equal("oldValue", Assert.Throws(Of ArgumentException)(Sub() CallPrivate(main, "OnStartRunClick", Nothing, EventArgs.Empty)).ParamName)
            Dim run = DirectCast(GetField(main, "_printRun"), PrintRun)
            ' The CALVENEX number comes from the item record, leading space included.
            Assert.Equal({"R1001-A", "4500123", " 77311-4413"}, {run.RSIPartNumber, run.SONumber, run.CALVENEXNumber})
            Assert.Equal(3, run.PrintQuantity)
            ' The tag manager is given the run's CALVENEX number before the first tag is made.
            Assert.Equal(" 77311-4413", DirectCast(GetField(main, "_tagManager"), TagManager).ItemNumber)
            Assert.Equal(3, main.ProgressBarControl1.Maximum)
            Assert.Equal("Printing 3 labels", main.lblPrintingLabels.Text)
            Assert.Equal("All Fields", main.btnPrintPause.Text)
        Finally
            CloseMain(main)
        End Try
    End Sub

    <Fact>
    Public Sub ZebraCommConnectsAndAnswersHostIdStatusAndConfiguration()
        Dim printer As Process = StartPrinter(9111, Path.Combine(Work, "zebracomm"))
        Dim zebra As New ZebraComm()
        Try
            Assert.False(New ZebraComm().ConnectEthernet("127.0.0.1", 9112))
            Assert.True(zebra.ConnectEthernet("127.0.0.1", 9111))
            Dim hostId As String = Nothing, hostStatus As String = Nothing
            Assert.True(zebra.GetHostId(hostId))
            Assert.Matches("^[0-9]+$", hostId)
            Assert.True(zebra.GetHostStatus(hostStatus))
            Assert.Equal(3, hostStatus.Split({vbCrLf}, StringSplitOptions.None).Length)
            Assert.NotNull(zebra.GetConfig())
            zebra.Disconnect()
            Assert.False(zebra.IsConnected)
            ' After Disconnect, a query throws InvalidOperationException instead of returning
            ' false.
            Assert.Throws(Of InvalidOperationException)(Sub() zebra.GetConfig())
        Finally
            zebra.Disconnect()
            printer.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub LabelQueuedWhilePrinterIsDownPrintsOnceItIsUp()
        Dim folder As String = Path.Combine(Work, "printed-" & Guid.NewGuid().ToString("N"))
        Dim control As New PrinterControl(New ZebraConfig("127.0.0.1", True))
        Dim connected As New Threading.ManualResetEvent(False)
        Dim printed As New Threading.ManualResetEvent(False)
        Dim status As Boolean, reply As String = Nothing
        ' Both events are raised from the control's thread, so the test waits on reset events
        ' instead of polling.
        AddHandler control.ConnectionStatusChanged, Sub(sender, isConnected) If isConnected Then connected.Set()
        AddHandler control.LabelPrinted, Sub(sender, ok, text)
                                             status = ok
                                             reply = text
                                             printed.Set()
                                         End Sub
        RTFLabel.LabelFormat = RTFLabel.DEFAULT_TEMPLATE
        Dim tags As New TagManager(New ShiftManager(New TimeSpan(6, 0, 0), New TimeSpan(14, 0, 0), New TimeSpan(22, 0, 0))) With {.ItemNumber = "89446-A9160"}
        Dim tag As AWC96 = tags.GetNextTag()
        control.Start()
        control.SendLabelFormat(RTFLabel.BuildLabelFormatAsString(tag.ToString(), New PrintRun("R1001-A", "4500123", 12, 30, "89446-A9160", 1)))
        Dim printer As Process = StartPrinter(9100, folder)
        Try
            ' The control waits a minute before each pass, so the label goes out on the second.
            Assert.True(connected.WaitOne(90000))
            Assert.True(control.IsConnected)
            Assert.True(printed.WaitOne(90000))
            Assert.True(status)
            Assert.Equal("0" & New String(tag.ToString().Where(AddressOf Char.IsDigit).ToArray()), reply)
            Dim sent As String = File.ReadAllText(Path.Combine(folder, "label-0001.zpl"))
            Assert.Contains("^FD" & tag.ToString() & "^FS", sent)
            Assert.Contains("^FDR1001-A^FS", sent)
            Assert.Contains("^FD4500123^FS", sent)
        Finally
            control.Stop(2000)
            printer.Kill()
        End Try
    End Sub

End Class
