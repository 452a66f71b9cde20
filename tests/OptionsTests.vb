''' <summary>
''' The options from the main window's menu: the password, the pages, checks, saving and what the
''' main window applies; the password change, the ping and the activity timeout.
''' </summary>
Public Class OptionsTests

    ''' <summary>
    ''' Opens the options from the menu, answering the password dialog with Entered and handing
    ''' the options to Use.
    ''' </summary>
    Private Shared Sub OpenOptions(Main As frmMain, Entered As String, Use As Action(Of frmOptions))
        ' Each dialog that the menu click opens comes to the handler in turn: the password prompt
        ' is filled with Entered and confirmed with OK, and any other dialog is taken as the
        ' options window.
        WithDialogs(Sub() Main.mnuOptions.PerformClick(),
                    Sub(dialog)
                        If TypeOf dialog Is frmEnterPassword Then
                            DirectCast(dialog, frmEnterPassword).txtPassword.Text = Entered
                            DirectCast(dialog, frmEnterPassword).btnOK.PerformClick()
                        Else
                            Use(DirectCast(dialog, frmOptions))
                        End If
                    End Sub)
    End Sub

    ''' <summary>
    ''' The page buttons are every control in tlpMenu2; Cast(Of Button) throws if any other kind of
    ''' control is added there.
    ''' </summary>
    Private Shared Function MenuButtons(Options As frmOptions) As List(Of Button)
        Return Options.tlpMenu2.Controls.Cast(Of Button)().ToList()
    End Function

    <Fact>
    Public Sub WrongPasswordSaysSoAndOpensViewOnlyRightOneReachesEveryPageAndCancelKeepsSettings()
        Dim main As frmMain = OpenMain()
        Dim menuVisible As New List(Of Boolean), pages As New List(Of String)
        Try
            ' A wrong password shows its message and still opens the options, but with no page
            ' button visible.
            OpenOptions(main, "wrong", Sub(options)
                                           menuVisible.Add(MenuButtons(options).Any(Function(b) b.Visible))
                                           options.btnCancel2.PerformClick()
                                       End Sub)
            Assert.Equal({"The password entered is not correct."}, Dialogs)

            ' Shift1Start is kept so the test can show that Cancel, after an edit, leaves the
            ' stored configuration untouched.
            Dim shift1 As TimeSpan = App.Configuration.Shift1Start
            OpenOptions(main, "admin", Sub(options)
                                           menuVisible.Add(MenuButtons(options).All(Function(b) b.Visible))
                                           For Each menuButton As Button In MenuButtons(options)
                                               menuButton.PerformClick()
                                               ' Each entry records the tab name, the page heading
                                               ' and the button caption, joined with = so they can
                                               ' be split apart for the checks below.
                                               pages.Add(options.tbcPanels2.SelectedTab.Name & "=" & options.lblOptionName2.Text.Trim() & "=" & menuButton.Text)
                                           Next
                                           options.shift1StartPicker.Value = Date.Today.AddHours(5)
                                           options.btnCancel2.PerformClick()
                                       End Sub)
            Assert.Equal({False, True}, menuVisible)
            ' Eight distinct entries mean the page buttons land on eight different combinations of
            ' tab, heading and caption.
            Assert.Equal(8, pages.Distinct().Count())
            ' On every page, the heading must equal the caption of the button that opened it.
            Assert.All(pages, Sub(page) Assert.Equal(page.Split("="c)(1), page.Split("="c)(2)))
            Assert.Equal(shift1, App.Configuration.Shift1Start)
        Finally
            CloseMain(main)
        End Try
    End Sub

    <Fact>
    Public Sub OkKeepsBadValuesAtTheirFieldAndSavesGoodOnesWhichTheMainWindowApplies()
        Dim main As frmMain = OpenMain()
        ' stops records, after each OK, the tab the window is on and whether it stayed open.
        Dim stops As New List(Of String)
        ' A one-row item file in the work folder, used to see the main window reload items once
        ' the options are saved.
        Dim newItems As String = TempFile("items-new.txt", Items, "R2002-C" & vbTab & "89446-C5555" & vbTab & "5" & vbTab & "5" & vbTab & "L")
        Try
            OpenOptions(main, "admin", Sub(options)
                                           ' Shift 2 at 05:00 is refused, so the first OK is
                                           ' expected to leave the window open on the shifts tab
                                           ' with a message.
                                           options.shift2StartPicker.Value = Date.Today.AddHours(5)
                                           options.btnOK2.PerformClick()
                                           stops.Add(options.tbcPanels2.SelectedTab.Name & If(options.Visible, " open", " closed"))
                                           options.shift2StartPicker.Value = Date.Today.AddHours(14)
                                           ' Once the shift times are acceptable, a non-numeric
                                           ' RFID power is the next refusal, and it moves the
                                           ' window to the reader tab.
                                           options.txtRFIDPower2.Text = "abc"
                                           options.btnOK2.PerformClick()
                                           stops.Add(options.tbcPanels2.SelectedTab.Name & If(options.Visible, " open", " closed"))
                                           options.txtRFIDPower2.Text = "20"
                                           options.shift1StartPicker.Value = Date.Today.AddHours(7)
                                           options.shift2StartPicker.Value = Date.Today.AddHours(15)
                                           options.shift3StartPicker.Value = Date.Today.AddHours(23)
                                           ' With every field valid, the third OK saves and closes
                                           ' the window.
                                           options.fileLocationTextBox.Text = newItems
                                           options.btnOK2.PerformClick()
                                       End Sub)
            Assert.Equal({"tabShifts open", "tabRG950 open"}, stops)
            ' There is one message for each refused OK; the successful OK shows none.
            Assert.Equal(2, Dialogs.Count)
            ' The settings are read back from the file on disk, so this checks what was written
            ' and not the in-memory configuration.
            Dim saved As New AppConfiguration(Path.Combine(ELDENIA.AppDir, "CabineTRACK.settings"))
            Assert.Equal((New TimeSpan(7, 0, 0), New TimeSpan(23, 0, 0), 20.0, newItems), (saved.Shift1Start, saved.Shift3Start, saved.RFIDReadPower, saved.SavedItemsPath))

            ' A fresh ShiftManager built on the saved times gives the text the main window should
            ' now show, which proves the window applied the new shifts.
            Dim shifts As New ShiftManager(New TimeSpan(7, 0, 0), New TimeSpan(15, 0, 0), New TimeSpan(23, 0, 0))
            Assert.Equal(String.Format("Shift {0} - Next Change: {1}", shifts.CurrentShiftNum, shifts.NextStartShiftDateTime), main.lblCurrentShift.Text)
            ' R2002-C exists only in items-new.txt, so finding it shows that the new item file was
            ' loaded as well.
            Assert.True(DirectCast(GetField(main, "_itemRecords"), SortedList(Of String, ItemRecord)).ContainsKey("R2002-C"))
        Finally
            CloseMain(main)
            ' Every test shares the settings file, so the shift times are put back and saved.
            App.Configuration.Shift1Start = New TimeSpan(6, 0, 0)
            App.Configuration.Shift2Start = New TimeSpan(14, 0, 0)
            App.Configuration.Shift3Start = New TimeSpan(22, 0, 0)
            App.Configuration.Save()
        End Try
    End Sub

    <Fact>
    Public Sub ChangedPasswordIsTheOneAskedFor()
        Dim main As frmMain = OpenMain()
        Dim opened As New List(Of Boolean)
        Try
            OpenOptions(main, "admin", Sub(options)
                                           ' The security page is opened first; a wrong current
                                           ' password refuses the change and shows a message.
                                           options.securityButton.PerformClick()
                                           options.txtCurrentPassword2.Text = "nope"
                                           options.btnSetNewPassword3.PerformClick()
                                           options.txtCurrentPassword2.Text = "admin"
                                           options.txtNewPassword12.Text = "s3cret"
                                           options.txtNewPassword22.Text = "s3cret"
                                           ' Matching new passwords given with the right current
                                           ' one change the password at once, before Cancel, as
                                           ' the next assertions show.
                                           options.btnSetNewPassword3.PerformClick()
                                           options.btnCancel2.PerformClick()
                                       End Sub)
            Assert.Equal({"The current password is incorrect."}, Dialogs)
            ' SettingsPassword holds Password.Get of the entered text, not the text itself.
            Assert.Equal(Password.Get("s3cret"), App.Configuration.SettingsPassword)
            ' The old password no longer opens the full options.
            OpenOptions(main, "admin", Sub(options) options.btnCancel2.PerformClick())
            Assert.Equal({"The password entered is not correct."}, Dialogs)
            OpenOptions(main, "s3cret", Sub(options)
                                            opened.Add(MenuButtons(options).All(Function(b) b.Visible))
                                            options.btnCancel2.PerformClick()
                                        End Sub)
            Assert.Equal({True}, opened)
        Finally
            CloseMain(main)
            ' The password is put back so that other tests can still open the options with admin.
            App.Configuration.SettingsPassword = Password.Get("admin")
            App.Configuration.Save()
        End Try
    End Sub

    <Fact>
    Public Sub PingAnswersAndTheActivityTimeoutStepsAndWrapsRound()
        Dim steps As New List(Of Decimal)
        ' frmOptions(False) is built on its own, without the main window, and shown as a dialog so
        ' that its buttons respond.
        Using options As New frmOptions(False)
            WithDialogs(Sub() options.ShowDialog(),
                        Sub(dialog)
                            ' These steps run in the dialog callback once the window is up; the
                            ' connection test against the loopback address produces the single
                            ' dialog checked below.
                            options.btnRG9502.PerformClick()
                            options.txtRG900Address.Text = "127.0.0.1"
                            options.btnTestConnection2.PerformClick()
                            options.btnGeneral2.PerformClick()
                            Dim spin = options.spnActivityTimeout
                            ' Starting one below the maximum, up reaches MaxValue, up again wraps
                            ' round to MinValue, and down wraps back to MaxValue.
                            spin.Value = spin.Properties.MaxValue - 1
                            For Each stepButton As Button In {options.btnUpActivityTimeout2, options.btnUpActivityTimeout2, options.btnDownActivityTimeout2}
                                stepButton.PerformClick()
                                steps.Add(spin.Value)
                            Next
                            options.btnCancel2.PerformClick()
                        End Sub)
            ' The connection test's only message is expected to have empty text.
            Assert.Equal({""}, Dialogs)
            Dim spinEdit = options.spnActivityTimeout
            Assert.Equal({spinEdit.Properties.MaxValue, spinEdit.Properties.MinValue, spinEdit.Properties.MaxValue}, steps)
        End Using
    End Sub

End Class
