' Toggles a red-to-yellow highlight on one tab header per call. With no serial product filters
' bound it highlights the serial product filters tab, otherwise the tag AWC settings tab. The
' tab-change handler uses the same count test to clear that tab's colours. Dispose releases the
' form's components before the base form disposes.
Imports System.ComponentModel

Imports RenleTro
Imports Westwind

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Export is enabled only while the tab at index 1 is selected. The header colour reset below
    ''' clears the tab that BlinkTabHeader highlights for the current filter count.
    ''' </summary>
    Private Sub HandleTabPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs)
        Me.btnExportTagAWCSettings.Enabled = (Me.tbctlMain.SelectedTabPageIndex = 1)

        ' This mirrors BlinkTabHeader's count test, so the cleared tab is the one that method is
        ' highlighting at this moment.
        If (Me.bsSerialProductFilters.Count = 0) Then
            Me.tpSerialProductFilters.Appearance.Header.BackColor = Nothing
            Me.tpSerialProductFilters.Appearance.Header.BackColor2 = Nothing
        Else
            Me.tpTagAwcSettings.Appearance.Header.BackColor = Nothing
            Me.tpTagAwcSettings.Appearance.Header.BackColor2 = Nothing
        End If
    End Sub

    Private Sub BlinkTabHeader(sender As Object, e As EventArgs)
        If (Me.bsSerialProductFilters.Count = 0) Then
            ' Red is the "on" state. A second call assigns Nothing, which is Color.Empty, and
            ' restores the default header look.
            If (Me.tpSerialProductFilters.Appearance.Header.BackColor = Color.Red) Then
                Me.tpSerialProductFilters.Appearance.Header.BackColor = Nothing
                Me.tpSerialProductFilters.Appearance.Header.BackColor2 = Nothing
                Return
            End If
            Me.tpSerialProductFilters.Appearance.Header.BackColor = Color.Red
            Me.tpSerialProductFilters.Appearance.Header.BackColor2 = Color.Yellow
            Return
        End If

        ' Reached only when one or more filters exist. With a count of 3, the first call paints
        ' this tab red and yellow, and the next call clears it.
        If (Me.tpTagAwcSettings.Appearance.Header.BackColor = Color.Red) Then
            Me.tpTagAwcSettings.Appearance.Header.BackColor = Nothing
            Me.tpTagAwcSettings.Appearance.Header.BackColor2 = Nothing
            Return
        End If
        Me.tpTagAwcSettings.Appearance.Header.BackColor = Color.Red
        Me.tpTagAwcSettings.Appearance.Header.BackColor2 = Color.Yellow
    End Sub


#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(disposing As Boolean)
        ' Finally makes the base Dispose run even if disposing the components throws.
        Try
            If disposing Then
                If Not _components Is Nothing Then
                    _components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#End Region


End Class
