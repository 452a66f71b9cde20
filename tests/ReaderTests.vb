Imports RenleTro.CabineTRACK.AWC
Imports RenleTro.RFID.ThingMagic.C1G2

''' <summary>
''' The reader: MXeControl's own calls against the reader stand-in, and the validation scan of the
''' main window counting what the reader reads.
''' </summary>
Public Class ReaderTests

    ''' <summary>
    ''' Builds an AWC96 tag string in which only the item and the serial vary; every other field is
    ''' fixed and the date is today's, so two calls with the same item and serial give the same
    ''' string and can be compared with what the reader reports.
    ''' </summary>
    Private Shared Function Tag(Item As String, Serial As UShort) As String
        Return AWC96.CreateTag(AWC96.FilterValues.Item, AWC96.ProcessCodes.RFIDLabel, Item, 1, 1, 1, Date.Today.ToOADate(), 1, Serial).ToString()
    End Function

    <Fact>
    Public Sub ReaderReadsOnceReadsForATimeKillsATagAndIsDetected()
        ' The reader's ComPort is a text file standing for the field, one tag string per line;
        ' appending or rewriting lines changes which tags the reader sees.
        Dim field As String = TempFile("reader.txt", Tag("89446-A9160", 1))
        Dim reader As New MXeControl() With {.ComPort = field}
        ' Blocking collections carry each event's result to the test from whatever thread raises
        ' it, and TryTake with a 5000 ms timeout fails the assert instead of hanging.
        Dim reads As New Concurrent.BlockingCollection(Of List(Of RFIDTag))
        Dim kills As New Concurrent.BlockingCollection(Of String)
        AddHandler reader.RFIDTagsRead, Sub(sender, found) reads.Add(found)
        ' A successful kill is recorded as "killed" and a refused one as its message, so one
        ' string checks both outcomes.
        AddHandler reader.KillTagResponse, Sub(sender, killed, ok, message) kills.Add(If(ok, "killed", message))
        reader.Start()
        Try
            Assert.True(WaitFor(Function() reader.IsConnected))
            Dim found As List(Of RFIDTag) = Nothing
            reader.ReadTag()
            ' A single ReadTag raises RFIDTagsRead once, with a list holding just the one tag in
            ' the field.
            Assert.True(reads.TryTake(found, 5000))
            Assert.Equal(Tag("89446-A9160", 1), found.Single().EPCString)

            ' Continuous reading for up to 10 s; one batch is enough, then the wait-for-stop call
            ' must report True.
            reader.StartReadTag(10000)
            Assert.True(reads.TryTake(found, 5000))
            Assert.True(reader.StopReadTagWithWait())

            ' With a second tag in the field the kill is refused.
            File.AppendAllLines(field, {Tag("89446-A9160", 2)})
            reader.StartKillTag(3000, Tag("89446-A9160", 1))
            Dim answer As String = Nothing
            Assert.True(kills.TryTake(answer, 5000))
            Assert.Equal("Multiple tags detected in reader field", answer)
            ' With only the target left, the kill succeeds and removes its line from the field
            ' file, leaving only blank lines at most.
            File.WriteAllLines(field, {Tag("89446-A9160", 1)})
            reader.StartKillTag(3000, Tag("89446-A9160", 1))
            Assert.True(kills.TryTake(answer, 5000))
            Assert.Equal("killed", answer)
            Assert.Empty(File.ReadAllLines(field).Where(Function(l) l.Trim() <> ""))

            ' Detection is true for the existing field file and false for a path that was never
            ' created.
            Assert.True(MXeControl.DetectReader(field))
            Assert.False(MXeControl.DetectReader(Path.Combine(Work, "no-reader.txt")))
        Finally
            ' Stopping in Finally keeps a failed assert from leaving the reader running into the
            ' next test.
            reader.Stop(2000)
        End Try
    End Sub

    ''' <summary>
    ''' Puts the tags in the reader's field and lets the window's reader read them once.
    ''' </summary>
    Private Shared Sub Read(Main As frmMain, Reader As MXeControl, ParamArray Epcs() As String)
        ' Writes to the field file that OpenMain set as the reader port.
        File.WriteAllLines(App.Configuration.RFIDReaderPort, Epcs)
        ' "?" marks the label as not yet updated, so the wait below ends once the window has
        ' handled this read; after 5 s the caller's asserts catch a missed read.
        Main.lblTagData.Text = "?"
        Reader.ReadTag()
        WaitFor(Function() Main.lblTagData.Text <> "?", 5)
    End Sub

    <Fact>
    Public Sub ValidationCountsMatchingAndOtherTagsOnceAndFlagsSeveralAtOnce()
        Dim main As frmMain = OpenMain()
        ' The window's own reader is fetched by reflection so reads can be triggered directly.
        Dim reader = DirectCast(GetField(main, "ReaderControl"), MXeControl)
        Try
            CallPrivate(main, "LoadItemsFromFile")
            Assert.True(WaitFor(Function() reader.IsConnected))
            main.XtraTabControl1.SelectedTab = main.tbpValidationScan
            main.txtValidateItemNumber.Text = "R1001-A"
            ' The description is built from the item file's row for R1001-A: 12.5, 30 and L.
            Assert.Equal("12.5 x 30, grain L", main.lblValidateItemDescription.Text)
            Assert.True(main.btnValidateTagsStartStop.Enabled)

            ' Starting sets the reader up on the next tick; the mode reading then takes comes from
            ' the hidden table, so the counting mode is set here.
            main.btnValidateTagsStartStop.PerformClick()
            Assert.True(WaitFor(Function() main.txtDepth.Text = "4"))
            Assert.Equal("Stop", main.btnValidateTagsStartStop.Text)
            ' Batch mode is forced after starting, since the mode the window takes comes from its
            ' table.
            SetField(main, "_runMode", RunModes.Batch)

            ' The tag's item, with its leading space, matches the second column of the R1001-A
            ' row, so it passes and the panel turns green.
            Read(main, reader, Tag(" 77311-4413", 7))
            Assert.Equal({" 77311-4413", "7", "5", "2"}, {main.lblTagData.Text, main.lblValidateFullTagData.Text, main.lblValidatePassCount.Text, main.lblValidateFailCount.Text})
            Assert.Equal(Color.Green, main.pnlObsInfo.BackColor)
            ' Reading the same tag again leaves the pass count unchanged: each tag is counted
            ' once.
            Read(main, reader, Tag(" 77311-4413", 7))
            Assert.Equal("5", main.lblValidatePassCount.Text)
            ' A valid AWC tag for another item adds one to the fail count and turns the panel red.
            Read(main, reader, Tag("89446-B1234", 1))
            Assert.Equal({"89446-B1234", "3"}, {main.lblTagData.Text, main.lblValidateFailCount.Text})
            Assert.Equal(Color.Red, main.pnlObsInfo.BackColor)
            ' An EPC that does not decode as AWC is also a failure.
            Read(main, reader, "E2801160600002054C6A1B2C")
            Assert.Equal({"Not a AWC Tag", "4"}, {main.lblTagData.Text, main.lblValidateFailCount.Text})
            ' Two tags at once are flagged, and neither count changes.
            Read(main, reader, Tag(" 77311-4413", 8), Tag(" 77311-4413", 9))
            Assert.Equal({"Multiple Tags (2)", "5", "4"}, {main.lblTagData.Text, main.lblValidatePassCount.Text, main.lblValidateFailCount.Text})
            Assert.Equal(Color.Red, main.pnlObsInfo.BackColor)

            main.btnValidateTagsStartStop.PerformClick()
            Assert.Equal("Start", main.btnValidateTagsStartStop.Text)
        Finally
            CloseMain(main)
        End Try
    End Sub

End Class
