' Event handlers for the options form. Menu buttons are all reset to white before the clicked one
' is highlighted and handed to ActivateButtonTab. The activity-timeout spinner wraps from its
' maximum to its minimum and back. A ping test, check boxes whose image follows their state, and a
' file browse button fill out the rest.
Option Explicit On
Option Infer Off

Imports System.Net.NetworkInformation
Imports Westwind.Utilities

Partial Public Class frmOptions
    Inherits Form

    Private Sub HandleMenuButtonClick(sender As Object, e As EventArgs)

        ' TryCast yields Nothing for a non-Button sender, and StyleButtons then only clears the
        ' highlights.
        Dim btn As Button = TryCast(sender, Button)
        StyleButtons(btn)
    End Sub
    Private Sub StyleButtons(ByVal btn As Button)
        ' Every control in tlpMenu2 must be a Button; the loop's cast throws on any other control.
        For Each menuButton As Button In tlpMenu2.Controls
            menuButton.BackColor = Color.White
        Next
        If btn IsNot Nothing Then
            btn.BackColor = Color.LightSteelBlue
            ActivateButtonTab(btn)
        End If
    End Sub

    Private Shared Function StripFractionalSeconds(ByVal ts As TimeSpan) As TimeSpan
        ' Keeps only hours and minutes, so 1.02:30:45 becomes 02:30:00, with days and seconds
        ' dropped.
        Return New TimeSpan(ts.Hours, ts.Minutes, 0)
    End Function

    Private Sub HandleIncreaseClick(sender As Object, e As EventArgs)
        Dim newValue As Decimal = spnActivityTimeout.Value + 1
        ' Going past the maximum wraps to the minimum instead of stopping.
        If newValue > spnActivityTimeout.Properties.MaxValue Then
            spnActivityTimeout.Value = spnActivityTimeout.Properties.MinValue
        Else
            spnActivityTimeout.Value = newValue
        End If
    End Sub

    Private Sub HandleDecreaseClick(sender As Object, e As EventArgs)
        Dim newValue As Decimal = spnActivityTimeout.Value - 1
        ' Going below the minimum wraps to the maximum.
        If newValue < spnActivityTimeout.Properties.MinValue Then
            spnActivityTimeout.Value = spnActivityTimeout.Properties.MaxValue
        Else
            spnActivityTimeout.Value = newValue
        End If
    End Sub

    Private Sub HandlePingClick(sender As Object, e As EventArgs)
        ' The ping runs on the UI thread and can block for up to its one-second timeout, so the
        ' button stays disabled until it returns.
        btnTestConnection2.Enabled = False
        PingHost(txtRG900Address.Text)
        btnTestConnection2.Enabled = True
    End Sub

    Private Sub PingHost(ByVal host As String)
        Try
            ' An empty or unresolvable host makes Send throw, which the Catch below reports.
            Dim reply As PingReply = New Ping().Send(host.Trim(), 1000)
            If reply.Status = IPStatus.Success Then
                MessageBox.Show("", "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, 0)
            Else
                MessageBox.Show("" & reply.Status.ToString(), "", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, 0)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, 0)
        End Try
    End Sub

    Private Sub HandleEmptyEvent(sender As Object, e As EventArgs)
    End Sub

    Private Sub HandleCheckBoxChanged(sender As Object, e As EventArgs)
        ' CType throws if the sender is not a CheckBox.
        Dim chk As CheckBox = CType(sender, CheckBox)
        If chk.Checked Then
            chk.Image = My.Resources.checkmark16
        Else
            chk.Image = My.Resources.xNoCheckMark16
        End If
    End Sub

    Private Sub HandleBrowseClick(sender As Object, e As EventArgs)
        Dim ofd As OpenFileDialog = itemNumbersOpenFileDialog
        ofd.InitialDirectory = fileLocationTextBox.Text
        If ofd.ShowDialog() = DialogResult.OK Then
            fileLocationTextBox.Text = ofd.FileName
        End If
    End Sub
End Class
