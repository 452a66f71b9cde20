' Handles the main form's RFID reads, shift changes, reader status and settings dialog. Reader and
' shift callbacks are moved onto the UI thread, and in Batch mode the tags are passed to
' ProcessTags. ProcessTags counts each EPC toward the pass or fail total once, by comparing its
' AWC item number with _currentItemNumber. ShowOptions takes a snapshot of the configuration,
' shows the options dialog, and then rebuilds only what changed: the saved items, the printer
' connection, the ShiftManager and TagManager, and the reader.
Imports RenleTro
Imports RenleTro.CabineTRACK.AWC
Imports RenleTro.RFID.ThingMagic.C1G2
Imports RenleTro.Zebra
Imports Westwind.Utilities

Partial Public Class frmMain
    Inherits Form

    Private Sub OnRfidTagsRead(
                              reader As MXeControl,
                              tags As List(Of RFIDTag)
                              )
        Try
            ' Callbacks can arrive off the UI thread, so BeginInvoke re-posts the same call to the
            ' form's thread without blocking the caller. Exit Sub stops the off-thread pass from
            ' touching any controls.
            If InvokeRequired Then
                BeginInvoke(New MXeControl.RFIDTagsReadDelegate(AddressOf OnRfidTagsRead), reader, tags)
                Exit Sub

            End If

            ' Inventory mode ignores reads, and a mode without a Case here also does nothing.
            Select Case _runMode
                Case RunModes.Inventory : Exit Sub

                Case RunModes.Batch : ProcessTags(tags)
            End Select


        Catch ex As Exception
            ' The exception is logged with its dump and not rethrown, so a bad read cannot end the
            ' reader's callback.
            Logger.Log(Logger.LogLevel.Error, "RFIDTagsRead() Exception {0}", ex.ToDump)
        End Try


    End Sub

    Private Sub OnShiftChanged(
                              sender As ShiftManager
                              )

        ' Any exception while updating the label is swallowed without logging.
        Try
            If InvokeRequired Then
                BeginInvoke(New ShiftManager.OnShiftChangeDelegate(AddressOf OnShiftChanged), sender)
                Exit Sub

            End If

            UpdateShiftLabel()

        Catch ex As Exception
        End Try


    End Sub

    Private Sub UpdateShiftLabel()

        lblCurrentShift.Text = String.Format("Shift {0} - Next Change: {1}", Shifts.CurrentShiftNum.ToString, Shifts.NextStartShiftDateTime)

    End Sub

    Private Sub ProcessTags(
                           tags As List(Of RFIDTag)
                           )
        ' The defaults leave the panel grey and the counts unchanged. For example, an empty tag
        ' list only clears both labels and rewrites the same counts.
        Dim statusColor As Color = SystemColors.Control
        Dim increment As Integer = 0

        lblTagData.Text = Nothing
        lblValidateFullTagData.Text = Nothing

        ' A read with more than one tag is rejected and none of its tags are counted. For example,
        ' 3 tags show "Multiple Tags (3)" in red.
        If tags.Count > 1 Then
            lblTagData.Text = String.Format("Multiple Tags ({0})", tags.Count.ToString)
            statusColor = Color.Red
        ElseIf tags.Count = 1 Then


            Dim tag As RFIDTag = tags(0)

            ' increment is 1 only the first time an EPC is seen, so a repeat read still refreshes
            ' the labels and colour but adds nothing. For example, a matching tag read twice adds
            ' 1 to the pass count and then 0, and turns the panel green both times.
            If Not _countedEpcs.Contains(tag.EPCString) Then
                _countedEpcs.Add(tag.EPCString)
                increment = 1
            End If

            ' TryCast gives Nothing, not an exception, when the EPC data is of another type.
            Dim awcTag As AWC96 = TryCast(tag.EPCData, AWC96)

            If awcTag Is Nothing Then
                lblTagData.Text = "Not a AWC Tag"
                statusColor = Color.Red

                ' A tag that is not AWC96 is counted in _failCount, the same as a tag with a
                ' different item number.
                _failCount += increment

            Else

                lblValidateFullTagData.Text = awcTag.SerialNumber

                lblTagData.Text = awcTag.ItemNumber

                ' A matching item number is counted in _passCount, which is shown in
                ' lblValidatePassCount.
                If awcTag.ItemNumber = _currentItemNumber Then
                    _passCount += increment
                    statusColor = Color.Green
                Else
                    _failCount += increment
                    statusColor = Color.Red
                End If


            End If
        End If

        lblValidatePassCount.Text = _passCount.ToString
        lblValidateFailCount.Text = _failCount.ToString

        pnlObsInfo.BackColor = statusColor


    End Sub

    Private Sub RefreshReaderStatus()

        ' Without a reader control, readerActive stays True, so "MXe Bypassed" is drawn in the
        ' active style, green on black.
        Dim readerActive As Boolean = True
        Dim statusText As String = "MXe Bypassed"

        If Not ReaderControl Is Nothing Then

            readerActive = IsReaderConnected
            statusText = ReaderControl.ComPort

        End If

        lblReaderStatus.Text = String.Format("MXe Mode: {0}", statusText)
        lblReaderStatus.BackColor = If(readerActive, Color.Black, SystemColors.Control)
        lblReaderStatus.ForeColor = If(readerActive, Color.Green, Color.Red)

    End Sub


    Private Sub OnMenuButtonClick(sender As Object, e As EventArgs)

        ' The menu opens at the button's bottom-left corner in screen coordinates and drops toward
        ' the upper right.
        cmsMenu.Show(btnMenu.PointToScreen(New Point(0, btnMenu.Height)), ToolStripDropDownDirection.AboveRight)

    End Sub

    Private Sub OnSettingsClicked(sender As Object, e As EventArgs)

        ShowOptions(sender, e)

    End Sub


    Private Sub ShowOptions(sender As Object, e As EventArgs)

        Dim cancelled As Boolean = False
        ' Returns True only when the transformed entry equals the stored value. A wrong password
        ' still opens the options form, view-only. Only closing the password dialog without OK
        ' skips the form.
        Dim passwordValid As Boolean = CheckPasswordEntry(App.Configuration.SettingsPassword, cancelled)

        ' Closing the password dialog without OK returns here before any state is captured.
        If cancelled Then Exit Sub

        Using optionsForm As New frmOptions(Not passwordValid)

            'Temp Values

            Dim oldAlarmThreshold = App.Configuration.VelocityAlarmThreshold
            Dim oldPrinterConfig = App.Configuration.PrinterConfig
            Dim oldNumberOfAreas = App.Configuration.AwcDefaultNumberOfAreas
            Dim oldNumberOfRows = App.Configuration.AwcDefaultNumberOfRows
            Dim oldNumberOfColumns = App.Configuration.AwcDefaultNumberOfColumns
            Dim oldShift1Start = App.Configuration.Shift1Start
            Dim oldShift2Start = App.Configuration.Shift2Start
            Dim oldShift3Start = App.Configuration.Shift3Start
            Dim oldSavedItemsPath = App.Configuration.SavedItemsPath


            optionsForm.ShowDialog()

            If App.Configuration.SavedItemsPath <> oldSavedItemsPath Then
                LoadItemsFromFile()
            End If


            If App.Configuration.PrinterConfig <> oldPrinterConfig Then

                ' The printer is stopped before its address changes and restarted with the new
                ' value.
                _printerControl.Stop(1000)
                _printerControl.SetIPAddress(App.Configuration.PrinterConfig)
                _printerControl.Start()

            End If

            ' Make our changes (if any)

            If App.Configuration.Shift1Start <> oldShift1Start OrElse
               App.Configuration.Shift2Start <> oldShift2Start OrElse
               App.Configuration.Shift3Start <> oldShift3Start Then

                ' The old ShiftManager is replaced. The handler and the label are set up on the
                ' new instance so that shift events keep reaching the form.
                Shifts = New ShiftManager(
                                          App.Configuration.Shift1Start,
                                          App.Configuration.Shift2Start,
                                          App.Configuration.Shift3Start
                                          )

                AddHandler Shifts.OnShiftChange, AddressOf OnShiftChanged

                UpdateShiftLabel()

                ' TagManager is rebuilt with the new Shifts. This branch also covers any area, row
                ' or column changes, so the ElseIf runs only when the shifts are unchanged.
                _tagManager = New TagManager(Shifts)

            ElseIf App.Configuration.AwcDefaultNumberOfAreas <> oldNumberOfAreas OrElse
                   App.Configuration.AwcDefaultNumberOfRows <> oldNumberOfRows OrElse
                   App.Configuration.AwcDefaultNumberOfColumns <> oldNumberOfColumns Then

                _tagManager = New TagManager(Shifts)

            End If

            ' A connected reader is stopped when the form's own connection flag is False or the
            ' configured port differs. For example, a change from COM3 to COM4 stops the reader
            ' here, and the next block restarts it on COM4 if Stop has cleared IsConnected.
            If ReaderControl.IsConnected Then

                If Not IsReaderConnected OrElse ReaderControl.ComPort <> App.Configuration.RFIDReaderPort Then

                    ReaderControl.Stop(1000)

                End If

            End If

            ' This block also starts a reader that was not connected before the dialog, whatever
            ' setting changed.
            If Not ReaderControl.IsConnected Then

                ReaderControl.ComPort = App.Configuration.RFIDReaderPort
                ReaderControl.Start()

            End If

            ' The threshold is sent to the reader only when it changed.
            If oldAlarmThreshold <> App.Configuration.VelocityAlarmThreshold Then
                ReaderControl.VelocityAlarmThreshold = App.Configuration.VelocityAlarmThreshold

            End If

        End Using

    End Sub

    Protected Function CheckPasswordEntry(
                                         EncryptedValidPassword As String,
                                         Optional ByRef Cancelled As Boolean = False
                                         ) As Boolean
        Dim isValid As Boolean = False
        ' The Finally block disposes the dialog even if ShowDialog throws.
        Dim dlg As New frmEnterPassword

        Try
            If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                ' The stored value is compared with Password.Get of the entry as it stands. A
                ' mismatch shows a message and returns False with Cancelled left untouched.
                If Password.Get(dlg.GetPasswordValue) = EncryptedValidPassword Then
                    isValid = True
                Else
                    MessageBox.Show("The password entered is not correct.", "Error Entering Password",
                                    MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If
            Else
                ' Cancelled is ByRef and is only ever set to True here, so the caller must start
                ' it as False.
                Cancelled = True
            End If
        Finally
            If dlg IsNot Nothing Then dlg.Dispose()
        End Try

        Return isValid


    End Function

End Class
