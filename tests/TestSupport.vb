Imports System.Runtime.ExceptionServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Helpers for the tests: temporary stand-in files, the main window as the program opens it,
''' message pumping, private members and the dialogs that open on the way.
''' </summary>
Public Module TestSupport

    Public ReadOnly Work As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "cabinetrack-tests")).FullName

    Public Const Items As String = "R1001-A" & vbTab & "77311-4413" & vbTab & "12.5" & vbTab & "30" & vbTab & "L"

    Public Function TempFile(Name As String, ParamArray Lines() As String) As String
        Dim filePath As String = Path.Combine(Work, Name)
        File.WriteAllLines(filePath, Lines)
        Return filePath
    End Function

    Public Function WaitFor(Condition As Func(Of Boolean), Optional Seconds As Double = 10) As Boolean
        Dim stopAt As Date = Date.Now.AddSeconds(Seconds)
        While Not Condition()
            If Date.Now > stopAt Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return True
    End Function

    Private Const Any As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    Public Function GetField(Target As Object, Name As String) As Object
        Return Target.GetType().GetField(Name, Any).GetValue(Target)
    End Function

    Public Sub SetField(Target As Object, Name As String, Value As Object)
        Target.GetType().GetField(Name, Any).SetValue(Target, Value)
    End Sub

    Public Function CallPrivate(Target As Object, Name As String, ParamArray Args() As Object) As Object
        Try
            Return Target.GetType().GetMethod(Name, Any).Invoke(Target, Args)
        Catch ex As TargetInvocationException
            ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Opens the main window as the program does, on a reader field file, a scanner file and an
    ''' item file of the test's own.
    ''' </summary>
    Public Function OpenMain(Optional FieldLines() As String = Nothing) As frmMain
        App.Configuration.RFIDReaderPort = TempFile("field.txt", If(FieldLines, {}))
        App.Configuration.SavedItemsPath = TempFile("items.txt", Items)
        App.Configuration.LabelTemplatePath = ""
        Environment.SetEnvironmentVariable("CABINETRACK_SCANNER_FILE", TempFile("scanner.txt"))
        Dim main As New frmMain()
        main.Show()
        WaitFor(Function() main.Enabled AndAlso Not main.ppLoading.Visible)
        Return main
    End Function

    ''' <summary>
    ''' Lets the main window's devices go and disposes it.
    ''' </summary>
    Public Sub CloseMain(Main As frmMain)
        DirectCast(GetField(Main, "_printerControl"), PrinterControl).Stop(2000)
        DirectCast(GetField(Main, "ReaderControl"), MXeControl).Stop(2000)
        CallPrivate(Main, "DisconnectScanners")
        Main.Dispose()
    End Sub

    ''' <summary>
    ''' Runs Body and answers the modal windows it opens: a message box is closed and its text
    ''' kept in Dialogs, any other window is handed to Answer.
    ''' </summary>
    Public ReadOnly Dialogs As New List(Of String)

    Public Function WithDialogs(Body As Action, Optional Answer As Action(Of Form) = Nothing) As List(Of String)
        Dialogs.Clear()
        Watch(Body, Answer, New HashSet(Of Form))
        Return Dialogs
    End Function

    ''' <summary>
    ''' A timer does not tick again while its own Tick runs, so each answer gets a watch of its own
    ''' for the dialogs that it opens.
    ''' </summary>
    Private Sub Watch(Body As Action, Answer As Action(Of Form), Seen As HashSet(Of Form))
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each dialog As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If Not dialog.Visible OrElse Not dialog.Modal OrElse Not Seen.Add(dialog) Then Continue For
                    If dialog.GetType().Name = "MessageBoxForm" Then
                        Dialogs.Add(CStr(dialog.GetType().GetField("msgbox_text", Any).GetValue(dialog)))
                        dialog.DialogResult = DialogResult.Cancel
                    ElseIf Answer IsNot Nothing Then
                        Watch(Sub() Answer(dialog), Answer, Seen)
                    End If
                Next
            End Sub
        timer.Start()
        Try
            Body()
        Finally
            timer.Dispose()
        End Try
    End Sub

End Module

Public Module PrinterStandIn

    ''' <summary>
    ''' Starts the printer stand-in on 127.0.0.1 and waits until it listens.
    ''' </summary>
    Public Function StartPrinter(Port As Integer, Folder As String) As Process
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ZebraPrinter.exe")
        Dim printer As Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}""", exe, Port, Folder)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        printer.StandardOutput.ReadLine()
        Return printer
    End Function

End Module
