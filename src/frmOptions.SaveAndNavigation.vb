' Validates the options form, copies its values into App.Configuration and saves them, and pairs
' menu buttons with tab pages. ValidateForm is meant to run before SaveSettings, since
' SaveSettings converts the RFID power text with CInt and only the validator checks that it is
' numeric. Buttons and pages are matched by name: a button btnX goes with the page tabX, and the
' navigation methods swap the three-letter prefix to move between them, using the recursive
' FindControl search. _activeTabPage holds the page currently shown, so selecting it again does
' nothing.
Imports System.IO
Imports RenleTro
Imports RenleTro.Windows.Forms
Imports Westwind.Utilities
Imports System.Drawing.Printing

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when a problem is found, not when the form is valid. The checks run in order
    ''' and stop at the first failure. A failure shows a message, brings the related tab or button
    ''' forward and focuses the control; False means every check passed.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        If Not IsNumeric(txtRFIDPower2.Text) Then
            MessageBox.Show("Please fix all data entry mistakes and resubmit", "Options", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
            StyleButtons(btnRG9502)
            txtRFIDPower2.SelectAll()
            txtRFIDPower2.Focus()
            Return True
        Else
            ' Shift start times must rise strictly by time of day, so equal times fail too: shift1
            ' at 08:00 and shift2 at 08:00 stops here. Only the time part of each picker is
            ' compared.
            Dim ts As TimeSpan = shift1StartPicker.Value.TimeOfDay
            If ts.CompareTo(shift2StartPicker.Value.TimeOfDay) >= 0 Then
                MessageBox.Show("Inactivity Automatic Admin Lock Timeout is set to a large value.  We recommend 2 minutes or less.  Do you wish to continue?", "Options", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
                StyleButtons(shiftsButton)
                shift2StartPicker.Focus()
                Return True
            Else
                ts = shift2StartPicker.Value.TimeOfDay
                If ts.CompareTo(shift3StartPicker.Value.TimeOfDay) >= 0 Then
                    MessageBox.Show("Inactivity Automatic Logout Timeout is set to a large value.  We recommend 1 minute or less.  Do you wish to continue?", "Options", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
                    StyleButtons(shiftsButton)
                    shift3StartPicker.Focus()
                    Return True
                ElseIf Not _formValidator.IsValid(txtFromAddress2) Then
                    MessageBox.Show("Shared inventory folder should be set to a valid path.  Path information can also contain computer names and shared folder names.  (E.g.: \\MyPC\MySharedFolder or \\192.168.0.10\MySharedFolder)" & vbCr & vbCr & "Do you wish to proceed anyways?", "Options", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
                    ' The tab is looked up by its page name, so renaming that page breaks this
                    ' lookup.
                    tbcPanels2.SelectedTab = tbcPanels2.TabPages("tabEmailNotification")
                    txtFromAddress2.Select()
                    Return True
                ElseIf Not _formValidator.IsValid(txtToAddress2) Then
                    MessageBox.Show("Inventory output folder should be set to a valid path.  Path information can also contain computer names and shared folder names.  (E.g.: \\MyPC\MySharedFolder or \\192.168.0.10\MySharedFolder)", "Options", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
                    tbcPanels2.SelectedTab = tbcPanels2.TabPages("tabEmailNotification")
                    txtToAddress2.Select()
                    Return True
                ElseIf Not _formValidator.IsValid(txtSQLConnectionString2) Then
                    MessageBox.Show("Inventory Acquisition Log output folder should be set to a valid path.  Path information can also contain computer names and shared folder names.  (E.g.: \\MyPC\MySharedFolder or \\192.168.0.10\MySharedFolder)" & vbCr & vbCr & "Do you wish to proceed anyways?", "Options", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
                    tbcPanels2.SelectedTab = tbcPanels2.TabPages("tabDatabase")
                    txtSQLConnectionString2.Select()
                    Return True
                ElseIf Not _formValidator.IsValid(txtSMTPServerName2) Then
                    MessageBox.Show("Re-Verify Log output folder output folder should be set to a valid path.  Path information can also contain computer names and shared folder names.  (E.g.: \\MyPC\MySharedFolder or \\192.168.0.10\MySharedFolder)" & vbCr & vbCr & "Do you wish to proceed anyways?", "Options", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
                    tbcPanels2.SelectedTab = tbcPanels2.TabPages("tabEmailNotification")
                    txtSMTPServerName2.Select()
                    Return True
                Else
                    Return False
                End If
            End If
        End If
    End Function

    Private Sub SaveSettings()

        ' CInt throws on non-numeric text, so this relies on ValidateForm having passed first.
        App.Configuration.RFIDReadPower = CInt(txtRFIDPower2.Text)
        App.Configuration.RFIDRegion = cboRFIDRegion.SelectedIndex
        ' CByte throws an OverflowException if the spinner value exceeds 255.
        App.Configuration.ActivityTimeout = CByte(spnActivityTimeout.Value)
        ' Text fields are trimmed before they are stored, except the SQL connection string, which
        ' is kept exactly as typed.
        App.Configuration.EmailFromAddress = Trim(txtFromAddress2.Text)
        App.Configuration.EmailToAddress = Trim(txtToAddress2.Text)
        App.Configuration.SavedItemsPath = Trim(fileLocationTextBox.Text)
        App.Configuration.PrinterConfig = Trim(zebraPrinterIpTextBox.Text)

        App.Configuration.Shift1Start = StripFractionalSeconds(shift1StartPicker.Value.TimeOfDay)
        App.Configuration.Shift2Start = StripFractionalSeconds(shift2StartPicker.Value.TimeOfDay)
        App.Configuration.Shift3Start = StripFractionalSeconds(shift3StartPicker.Value.TimeOfDay)

        App.Configuration.EmailNotificationsEnabled = chkEnableEmailNotifications2.Checked
        App.Configuration.SMTPServerName = Trim(txtSMTPServerName2.Text)
        App.Configuration.SQLConnectionString = txtSQLConnectionString2.Text

        ' Save is called once, after every field has been copied.
        App.Configuration.Save()
    End Sub

    Private Sub ActivateButtonTab(ByVal button As Button)

        If button Is Nothing Then Exit Sub

        ' The first three characters of the button name are replaced with tab, so btnDatabase
        ' looks for tabDatabase. Names shorter than three characters make Substring throw. A
        ' missing page yields Nothing, which ActivateTab ignores.
        Dim p = TryCast(FindControl(Me.tbcPanels2, "tab" & button.Name.Substring(3)), TabPage)

        ActivateTab(p, button)

    End Sub

    Private Sub ActivateTab(ByVal page As TabPage, ByVal button As Button)
        If page Is Nothing Then Exit Sub

        ' Selecting the page that is already active leaves the tab and the label unchanged.
        If Not page.Equals(_activeTabPage) Then
            tbcPanels2.SelectedTab = page
            _activeTabPage = page
            If button Is Nothing Then
                ' With no button given, the matching menu button is found in tlpMenu2 by swapping
                ' the prefix back, so tabEmailNotification maps to btnEmailNotification.
                button = FindButton(Me.tlpMenu2, GetTabKey(page))
            End If
            If Not button Is Nothing Then
                ' The header label shows the button caption with a trailing space, or is cleared
                ' when no button matches.
                lblOptionName2.Text = button.Text & " "
            Else
                lblOptionName2.Text = ""
            End If
        End If
    End Sub
    Private Function FindButton(ByVal c As TableLayoutPanel, ByVal name As String) As Button
        If c Is Nothing Then Return Nothing

        ' TryCast gives Nothing when the matched control is not a Button.
        Return TryCast(FindControl(c, name), Button)
    End Function
    Private Function FindControl(ByVal c As Control, ByVal name As String) As Control
        ' Direct children are checked first, matching names case-insensitively under the current
        ' culture, before any child is searched recursively. So a shallower match wins over one
        ' nested deeper inside an earlier sibling.
        For Each d As Control In c.Controls
            If d.Name.Equals(name, StringComparison.CurrentCultureIgnoreCase) = False Then
                Continue For
            End If

            Return d
        Next
        For Each d As Control In c.Controls
            Dim cc As Control = FindControl(d, name)
            If Not cc Is Nothing Then
                Return cc
            End If
        Next
        ' Nothing means no control at any depth has the name.
        Return Nothing
    End Function
    Private Function GetTabKey(ByVal c As TabPage) As String
        ' This reverses the mapping in ActivateButtonTab, and page names need at least three
        ' characters.
        Return "btn" & c.Name.Substring(3)
    End Function

End Class
