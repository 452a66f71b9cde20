' Sets up an options dialog when it loads, fills its lists from detected FTDI devices and an enum,
' and copies stored configuration into the controls. It also handles password changes, OK and
' Cancel. OnLoad must create _formValidator and fill both combo boxes before it calls
' LoadSettings, because LoadSettings registers validations on that validator and selects items by
' index or by text. When the validator moves focus to a control, the handler switches to that
' control's tab page. OK saves the settings only after validation passes.
Option Explicit On
Option Strict On

Imports RenleTro.FTDI
Imports RenleTro.CabineTRACK.AWC
Imports RenleTro.Windows.Forms

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

#Region "Class Variables"
#End Region

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        For Each c As Control In tlpMenu2.Controls
            ' Every control in tlpMenu2 is hidden when _viewOnly is True and shown otherwise.
            c.Visible = (_viewOnly = False)
        Next

        ' Cleared before the first tab is activated below.
        _activeTabPage = Nothing

        StyleButtons(btnGeneral2)
        ActivateButtonTab(btnGeneral2)

        cboPrinters_FTDI.Items.Clear()

        'Enumerate available FTDI devices.
        Dim lstDevices As List(Of FTDI.DeviceInfo) = Nothing
        Dim lngCode As FTDI.StatusCode = FTDI.StatusCode.STATUS_SUCCESS

        ' The list is filled only when GetDevices returns True. Only devices whose ID equals this
        ' exact value are added. Each added serial becomes the selection, so the last match stays
        ' selected until LoadSettings replaces the selection.
        If FTDI.GetDevices(lstDevices, lngCode) = True Then
            For Each itm As FTDI.DeviceInfo In lstDevices
                If CInt(itm.ID) = &H4036001 Then cboPrinters_FTDI.SelectedIndex = cboPrinters_FTDI.Items.Add(itm.SerialNumber)
            Next
        End If

        filterValueComboBox.Items.Clear()
        ' Items follow enum order and skip the member named NONE. LoadSettings later selects from
        ' this list by position.
        For Each itm As AWC96.FilterValues In [Enum].GetValues(GetType(AWC96.FilterValues))
            If itm.ToString <> "NONE" Then filterValueComboBox.Items.Add(String.Format("{0}", itm))
        Next

        _formValidator = New FormValidator()
        ' Lets the form bring the right tab forward when the validator focuses a control.
        AddHandler _formValidator.MovingFocusToControl, AddressOf mValidator_MovingFocusToControl
        LoadSettings()
    End Sub
    Private Sub ChangePassword(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The current password is trimmed and hashed before comparing; the new entries must match
        ' exactly before being trimmed, hashed and saved.
        If Password.Get(txtCurrentPassword2.Text.Trim()) = App.Configuration.SettingsPassword Then
            If txtNewPassword12.Text = txtNewPassword22.Text Then
                App.Configuration.SettingsPassword = Password.Get(txtNewPassword12.Text.Trim())
                App.Configuration.Save()
                txtCurrentPassword2.Text = Nothing
                txtNewPassword12.Text = Nothing
                txtNewPassword22.Text = Nothing
                Return
            End If
            MessageBox.Show("The new passwords do not match.", "CabineTRACK Label Printer", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions))
            Return
        End If
        MessageBox.Show("The current password is incorrect.", "CabineTRACK Label Printer", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions))
    End Sub

    Private Sub HandleNoOpClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub ConfirmOk(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' ValidateForm returns True when a check fails, so settings are saved and DialogResult is
        ' set only when it returns False; the dialog stays open on invalid input.
        If Not ValidateForm() Then
            SaveSettings()

            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub
    Private Sub CancelButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Public Sub mValidator_MovingFocusToControl(ByVal Ctrl As Control)
        ' TryCast gives Nothing when the control's parent is not a TabPage, and that Nothing is
        ' passed on unchanged.
        ActivateTab(TryCast(Ctrl.Parent, TabPage), Nothing)
    End Sub
    Private Sub LoadSettings()
        txtSQLConnectionString2.Text = App.Configuration.SQLConnectionString
        ' A stored value other than 0 or 1 leaves the radio group's current selection as it is.
        Select Case App.Configuration.LabelZoneType
            Case 0 : rgLabelZoneType.SelectedIndex = 0
            Case 1 : rgLabelZoneType.SelectedIndex = 1
        End Select
        ' DefaultFilter is used directly as a list position, not as an enum value.
        filterValueComboBox.SelectedIndex = App.Configuration.DefaultFilter
        spnActivityTimeout.Text = App.Configuration.ActivityTimeout.ToString()
        ' The numeric fields are registered with the validator along with their stored value and
        ' the bounds 0 and 999, instead of being assigned directly.
        _formValidator.AddNumericValidation(Me.mtxtNumberOfLabels, App.Configuration.LabelZoneCount, 0UI, 999UI, False, False)
        _formValidator.AddNumericValidation(Me.nudTargetDefault_TargetMin, App.Configuration.DefaultTargetMin, 0UI, 999UI, False, False)

        ' Each stored time of day is added to today's date. For example, a StartTime of 07:30
        ' gives today at 07:30, and only the time part matters.
        dtpStart.Value = System.DateTime.Now().Date.Add(App.Configuration.StartTime)
        dtpEnd.Value = System.DateTime.Now().Date.Add(App.Configuration.EndTime)
        dtpReceived.Value = System.DateTime.Now().Date.Add(App.Configuration.ReceivedTime)

        ' FindStringExact returns -1 when the saved serial is not among the detected devices,
        ' which clears the selection made during enumeration.
        cboPrinters_FTDI.SelectedIndex = cboPrinters_FTDI.FindStringExact(App.Configuration.Printer_FTDI)
        ' Unlike the integer fields above, the RFID power uses decimal bounds of 0.0 to 31.5 plus
        ' an extra argument of 2.
        _formValidator.AddNumericValidation(Me.txtRFIDPower2, App.Configuration.RFIDReadPower, 0.0, 31.5, 2, False, False)
        _formValidator.AddRequiredValidation(Me.txtSMTPServerName2, App.Configuration.SMTPServerName)
        shift1StartPicker.Value = System.DateTime.Now().Date.Add(App.Configuration.Shift1Start)
        shift2StartPicker.Value = System.DateTime.Now().Date.Add(App.Configuration.Shift2Start)
        shift3StartPicker.Value = System.DateTime.Now().Date.Add(App.Configuration.Shift3Start)
        txtFromAddress2.Text = App.Configuration.EmailFromAddress
        txtToAddress2.Text = App.Configuration.EmailToAddress
        chkEnableEmailNotifications2.Checked = App.Configuration.EmailNotificationsEnabled
        ' The stored region number is applied directly as the combo box index.
        cboRFIDRegion.SelectedIndex = App.Configuration.RFIDRegion
        fileLocationTextBox.Text = App.Configuration.SavedItemsPath
        zebraPrinterIpTextBox.Text = App.Configuration.PrinterConfig
    End Sub
End Class
