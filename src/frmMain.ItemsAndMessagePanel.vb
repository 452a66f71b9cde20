Imports System.Windows.Forms.MessageBoxButtons
Imports System.Windows.Forms.MessageBoxIcon
Imports System.Windows.Forms.MessageBoxDefaultButton
Imports System.Windows.Forms.MessageBoxOptions

Imports RenleTro.ApplicationControls
Imports RenleTro.Logger

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Loads the saved items from the file.
    ''' </summary>
    Private Sub LoadItemsFromFile()
        ' Clearing first makes a reload replace the collection instead of merging into it.
        _itemRecords.Clear()

        ' Determine what the path to the saved records is.
        Dim savedRecordsPath As String = App.Configuration.SavedItemsPath

        ' The delimiter used in the saved item file.
        Dim delim As String = ControlChars.Tab

        ' Make sure the saved item file exists.
        If IO.File.Exists(savedRecordsPath) Then
            ' Process the file to load the items.
            Using parser As Microsoft.VisualBasic.FileIO.TextFieldParser = New FileIO.TextFieldParser(savedRecordsPath)
                With parser
                    .SetDelimiters(delim)
                    ' With quoting off, quote characters stay in the field text and only tabs
                    ' split fields.
                    .HasFieldsEnclosedInQuotes = False

                    While Not .EndOfData
                        ' A line that fails to read or load is logged and skipped, and loading
                        ' goes on with the next line.
                        Try
                            ' Load the part from the file.
                            Dim toLoad As String() = .ReadFields()

                            ' Create a new part record.
                            Dim partRec As New ItemRecord

                            ' Load the item record.
                            If toLoad.Length >= 5 Then
                                ' Rows with fewer than five fields are skipped without a log
                                ' entry, and fields after the fifth are ignored.
                                partRec.ELDENIAItemNumber = toLoad(0)
                                partRec.CALVENEXItemNumber = toLoad(1)
                                partRec.Width = toLoad(2)
                                partRec.Length = toLoad(3)
                                partRec.GrainDirection = toLoad(4)

                                ' Check to see if CALVENEX item is loaded.
                                If IsNumeric(NormalizeItemNumber(partRec.CALVENEXItemNumber)) Then
                                    ' Add the record to the collection.
                                    If Not _itemRecords.ContainsKey(partRec.ELDENIAItemNumber) Then
                                        ' On a duplicate ELDENIA item number the first row wins,
                                        ' and later rows are dropped without a log entry.
                                        _itemRecords.Add(partRec.ELDENIAItemNumber, partRec)
                                    End If
                                Else
                                    ' The rejected row is rejoined with tabs so the log shows it
                                    ' as it appears in the file.
                                    WriteToLog(LogLevel.Information, "Record not added to list: {0}", String.Join(ControlChars.Tab, toLoad))
                                End If
                            End If
                        Catch ex As Exception
                            WriteToLog(LogLevel.Exception, "Unable to load item from file. Current Line: {0}  Error Line: {1}", parser.LineNumber, parser.ErrorLineNumber)
                        End Try
                    End While
                End With
            End Using

            ' The count is records kept, not lines read, so skipped and duplicate rows are not
            ' included.
            WriteToLog(LogLevel.Information, "Load of {0} from file completed.", _itemRecords.Count)

            If _itemRecords.Count = 0 Then
                MessageBox.Show("No records were loaded from the file.", "No Items", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Return
            End If
        Else
            MessageBox.Show("The saved item file could not be found.", "No Items", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Attempts to locate a record in the saved record collection that matches the item number.
    ''' </summary>
    Private Overloads Function TryGetItem(itemNumber As String, ByRef foundRecord As ItemRecord) As Boolean
        ' Keys use the list's default string comparer, so lookups are case-sensitive. A Nothing
        ' item number makes ContainsKey throw.
        If _itemRecords.ContainsKey(itemNumber) Then foundRecord = _itemRecords(itemNumber) Else foundRecord = Nothing
        Return foundRecord IsNot Nothing
    End Function

    ''' <summary>
    ''' Loads the saved items in the background.
    ''' </summary>
    Private Sub OnWorkerDoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim worker = DirectCast(sender, System.ComponentModel.BackgroundWorker)

        ' Result becomes 1 only when the print log opens and the load returns without throwing.
        e.Result = 0

        ' Start a timer for the loading process to track the performance.
        Dim startTimer As New Stopwatch
        startTimer.Start()

        ' Open the print log.
        OpenPrintLog()

        ' Reads saved items from the file.
        LoadItemsFromFile()

        startTimer.Stop()

        WriteToLog(LogLevel.Information, "Load of {0} items from file in {1} completed.", _itemRecords.Count, startTimer.Elapsed)

        e.Result = 1
    End Sub

    Private Sub OnWorkerProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)

    End Sub

    ''' <summary>
    ''' Returns the form to the user once the loading is completed.
    ''' </summary>
    Private Sub OnWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' Display the Main Form.
        Me.Enabled = True
        ppLoading.Visible = False

        If Not e.Cancelled Then
            ' Error and Cancelled are checked before Result, because reading Result on a failed or
            ' cancelled run throws.
            If e.Error IsNot Nothing Then
                WriteToLog(LogLevel.Exception, "Load Failed: {0}", e.Error)
                Return
            End If

            ' Notify user of the failure.
            If CInt(e.Result) = 0 Then
                MessageBox.Show("An exception has occured while loading the application.", "Load Failure", Windows.Forms.MessageBoxButtons.RetryCancel, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxOptions.DefaultDesktopOnly)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Displays a message to respond to
    ''' </summary>
    ''' <param name="text">The text of the message to display.</param>
    ''' <param name="buttons">Determines the buttons that will be avaliable to respond to the message.</param>
    ''' <param name="icon">The icon to display as a status image.</param>
    ''' <param name="defaultButton">Determines the default button.</param>
    ''' <param name="options">Provides additional options.</param>
    Private Sub SetMessageBox(text As String, buttons As MessageBoxButtons, icon As MessageBoxIcon, defaultButton As MessageBoxDefaultButton, options As MessageBoxOptions)
        _lastMessage = text
        _messageButtons = buttons
        _messageIcon = icon
        _messageDefaultButton = defaultButton
        _messageOptions = options

        ' The fields must be set before this call, because LoadPanel reads them rather than the
        ' arguments.
        LoadPanel()
        ' BringToFront keeps the panel above the form's other controls while it is shown.
        pnlPrintStatusNotification.BringToFront()
        pnlPrintStatusNotification.Visible = True
    End Sub

    ''' <summary>
    ''' Hides the message panel.
    ''' </summary>
    Private Sub HideMessagePanel()
        pnlPrintStatusNotification.Visible = False
    End Sub

    ''' <summary>
    ''' Loads the current message into the message panel.
    ''' </summary>
    Protected Sub LoadPanel()
        lblIcon.ImageIndex = GetIconImageIndex(_messageIcon)
        lblPrintStatus.Text = _lastMessage
        lblPrintStatus.TextAlign = GetAlignmentForOptions(_messageOptions)
        ConfigureButtons(_messageButtons, _messageDefaultButton)
    End Sub

    Private Sub OnPrintButtonClick(sender As Object, e As EventArgs)
        ' Determine which button was clicked.
        Dim result As DialogResult = DirectCast(sender, DevExpress.XtraEditors.SimpleButton).DialogResult

        ' OK moves Start to WriteOff and WriteOff back to Start. In those two levels, any result
        ' other than OK or Cancel leaves the panel showing. In Printing, any button hides it and
        ' leaves print mode.
        Select Case _printingLevel

            Case PrintingLevel.Printing
                HideMessagePanel()
                ApplyPrintMode(False)

            Case PrintingLevel.Start
                If result = Windows.Forms.DialogResult.Cancel Then
                    ApplyPrintMode(False)
                    HideMessagePanel()
                ElseIf result = Windows.Forms.DialogResult.OK Then
                    ' Set the program into "WriteOff" mode.
                    _printingLevel = PrintingLevel.WriteOff
                    grpOptions.Enabled = True
                    grpReview.Enabled = True

                    PrintNextLabel()
                    HideMessagePanel()
                End If

            Case PrintingLevel.WriteOff
                If result = Windows.Forms.DialogResult.Cancel Then
                    ApplyPrintMode(False)
                    HideMessagePanel()
                ElseIf result = Windows.Forms.DialogResult.OK Then
                    ' Return the program to the start level.
                    _printingLevel = PrintingLevel.Start
                    grpOptions.Enabled = True
                    grpReview.Enabled = True

                    PrintNextLabel()
                    HideMessagePanel()
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Shows the buttons needed for the current message.
    ''' </summary>
    Private Sub ConfigureButtons(buttons As MessageBoxButtons, defaultButton As MessageBoxDefaultButton)
        Dim messageButtons As DevExpress.XtraEditors.SimpleButton() = {btnPrintStatusOK, btnPrintStatusCancel, btnPrintStatusResume}
        Dim results As List(Of DialogResult)
        Dim defaultIndex, offset As Integer

        For Each btn As DevExpress.XtraEditors.SimpleButton In messageButtons
            ' Every button is hidden first so buttons from an earlier message do not stay visible.
            btn.Visible = False
        Next

        results = BuildDialogResults(_messageButtons)
        ' The raw values are 0, 256 and 512 for Button1 to Button3. The mapped value is compared
        ' with the 0-based position among shown buttons, so any other value focuses no button.
        defaultIndex = GetDefaultButtonIndex(CInt(_messageDefaultButton))
        ' Buttons fill from the right. For example, OKCancel gives two results, so offset is 1 and
        ' btnPrintStatusCancel and btnPrintStatusResume are used while btnPrintStatusOK stays hidden. More than
        ' three results would give a negative offset.
        offset = messageButtons.Length - results.Count

        For i As Integer = 0 To results.Count - 1
            Dim btn As DevExpress.XtraEditors.SimpleButton = messageButtons(offset + i)
            btn.Text = GetDialogResultText(results(i))
            btn.DialogResult = results(i)
            btn.Visible = True
            If i = defaultIndex Then
                btn.Focus()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Determines the image to display for a message icon.
    ''' </summary>
    Private Shared Function GetIconImageIndex(icon As MessageBoxIcon) As Integer
        Dim imageIndex As Integer

        ' Asterisk, Hand, Stop and Exclamation share values with Information, Error and Warning,
        ' so they take the same images. An index of -1 shows no image.
        Select Case icon
            Case Windows.Forms.MessageBoxIcon.Information
                imageIndex = 0
            Case Windows.Forms.MessageBoxIcon.Error
                imageIndex = 1
            Case Windows.Forms.MessageBoxIcon.Warning
                imageIndex = 2
            Case Windows.Forms.MessageBoxIcon.None
                imageIndex = -1
            Case Windows.Forms.MessageBoxIcon.Question
                imageIndex = 3
            Case Else
                imageIndex = -1
        End Select

        Return imageIndex
    End Function
End Class
