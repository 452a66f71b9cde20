' Stand-in for the Zebra RFID label printer's raw port: not the real printer.
' Serves 127.0.0.1, answers the host queries in STX...ETX frames and writes each label format to
' a numbered file (label-0001.zpl, ...) in the label folder.
' Usage: ZebraPrinter.exe [port (9100)] [label folder ("printed" under the current directory)]
Module Program

    Private Const STX As Char = ChrW(2)
    Private Const ETX As Char = ChrW(3)

    ' One byte is one character, both ways.
    Private ReadOnly Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)

    Private mPort As Integer
    Private mOutputFolder As String
    Private mLabelsPrinted As Integer
    Private mPrintWidth As Integer
    Private mLabelLength As Integer

    Sub Main(args As String())
        mPort = If(args.Length > 0, Integer.Parse(args(0)), 9100)
        mOutputFolder = IO.Path.GetFullPath(If(args.Length > 1, args(1), "printed"))
        IO.Directory.CreateDirectory(mOutputFolder)

        Dim Listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, mPort)
        Listener.Start()
        Console.WriteLine("Printer stand-in on 127.0.0.1:{0}, labels go to {1}", mPort, mOutputFolder)

        ' One client at a time: the next is accepted when this one leaves.
        Do
            Using Client As Net.Sockets.TcpClient = Listener.AcceptTcpClient()
                Console.WriteLine("Client {0} connected", Client.Client.RemoteEndPoint)
                Serve(Client.GetStream())
                Console.WriteLine("Client left")
            End Using
        Loop
    End Sub

    Private Sub Serve(Stream As Net.Sockets.NetworkStream)
        Dim Pending As New Text.StringBuilder()
        Dim Buffer(4095) As Byte

        Try
            Do
                Dim Count As Integer = Stream.Read(Buffer, 0, Buffer.Length)
                If Count = 0 Then Exit Do

                Pending.Append(Latin1.GetString(Buffer, 0, Count))
                Dim Reply As Byte() = Latin1.GetBytes(ProcessCommands(Pending))
                Stream.Write(Reply, 0, Reply.Length)
            Loop
        Catch ex As IO.IOException
            Console.WriteLine("Connection lost: {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Takes every whole command off the front of Pending and returns the replies; a command not
    ''' yet whole stays for the next read.
    ''' </summary>
    Private Function ProcessCommands(Pending As Text.StringBuilder) As String
        Dim Replies As New Text.StringBuilder()

        Do
            Dim Data As String = Pending.ToString()
            Dim Start As Integer = Data.IndexOfAny(New Char() {"^"c, "~"c})
            If Start < 0 Then
                Pending.Clear()
                Exit Do
            End If

            Pending.Remove(0, Start)
            Data = Data.Substring(Start)
            If Data.Length < 3 Then Exit Do

            Dim Used As Integer = 3
            Select Case Data.Substring(0, 3).ToUpperInvariant()
                Case "^XA"
                    Dim LabelEnd As Integer = Data.IndexOf("^XZ", 3, StringComparison.OrdinalIgnoreCase)
                    If LabelEnd < 0 Then Exit Do
                    Used = LabelEnd + 3
                    Replies.Append(PrintLabel(Data.Substring(0, Used)))

                Case "~HI"
                    Console.WriteLine("~HI host identification")
                    Replies.Append(Frame("ZPRINTER,V1.0,8,8192KB"))

                Case "~HS"
                    Console.WriteLine("~HS host status")
                    Replies.Append(HostStatus(Data.Substring(3)))

                Case "~HQ"
                    If Data.Length < 5 Then Exit Do
                    If Data.Substring(3, 2).ToUpperInvariant() = "ES" Then
                        Used = 5
                        Console.WriteLine("~HQES error status")
                        Replies.Append(Frame(String.Concat(vbCrLf, " PRINTER STATUS", vbCrLf, " ERRORS: 0 00000000 00000000", vbCrLf, " WARNINGS: 0 00000000 00000000", vbCrLf)))
                    Else
                        Console.WriteLine("~HQ{0} ignored", Data.Substring(3, 2))
                    End If

                Case "~JG"
                    Console.WriteLine("~JG configuration")
                    Replies.Append(Frame(String.Format("RAW PORT {0},PRINT WIDTH {1},LABEL LENGTH {2},LABELS PRINTED {3}", mPort, mPrintWidth, mLabelLength, mLabelsPrinted)))

                Case Else
                    Used = 1
                    Console.WriteLine("{0} ignored", Data.Substring(0, 3))
            End Select

            Pending.Remove(0, Used)
        Loop

        Return Replies.ToString()
    End Function

    ''' <summary>
    ''' Writes the label format to the next numbered file; a label with ^HL is answered with the
    ''' RFID write it asked for (the data of its ^RFW field), or an empty frame when it asked none.
    ''' </summary>
    Private Function PrintLabel(Format As String) As String
        Dim FileName As String = IO.Path.Combine(mOutputFolder, String.Format("label-{0:0000}.zpl", NextLabelNumber()))
        IO.File.WriteAllText(FileName, Format, Latin1)
        mLabelsPrinted += 1

        Dim Width As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Format, "\^PW(\d+)", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If Width.Success Then mPrintWidth = Integer.Parse(Width.Groups(1).Value)
        Dim Length As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Format, "\^LL(\d+)", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If Length.Success Then mLabelLength = Integer.Parse(Length.Groups(1).Value)

        Console.WriteLine("^XA...^XZ label format, {0} bytes, written to {1}", Format.Length, FileName)

        If Format.IndexOf("^HL", StringComparison.OrdinalIgnoreCase) < 0 Then Return String.Empty

        Dim Write As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Format, "\^RFW[^\^~]*\^FD([^\^~]*)", Text.RegularExpressions.RegexOptions.IgnoreCase)
        Dim Log As String = If(Write.Success, "W,0," & Write.Groups(1).Value.Trim(), String.Empty)
        Console.WriteLine("^HL RFID log: {0}", If(Log.Length > 0, Log, "(no RFID write)"))
        Return Frame(Log)
    End Function

    ''' <summary>
    ''' One past the highest label-NNNN.zpl already in the output folder.
    ''' </summary>
    Private Function NextLabelNumber() As Integer
        Dim Highest As Integer = 0
        For Each Existing As String In IO.Directory.GetFiles(mOutputFolder, "label-*.zpl")
            Dim Number As Integer
            If Integer.TryParse(IO.Path.GetFileNameWithoutExtension(Existing).Substring(6), Number) Then Highest = Math.Max(Highest, Number)
        Next
        Return Highest + 1
    End Function

    ''' <summary>
    ''' The three host status strings, each a frame followed by CR LF. The formats in the receive
    ''' buffer and the partial format flag come from what is received but not yet handled.
    ''' </summary>
    Private Function HostStatus(Received As String) As String
        Received = Received.ToUpperInvariant()
        Dim Formats As Integer = Text.RegularExpressions.Regex.Matches(Received, "\^XA").Count
        Dim PartialFormat As Integer = If(Received.LastIndexOf("^XA") > Received.LastIndexOf("^XZ"), 1, 0)

        Return Frame(String.Format("030,0,0,{0:0000},{1:000},0,0,{2},000,0,0,0", mLabelLength, Formats, PartialFormat)) & vbCrLf &
               Frame("000,0,0,0,0,2,0,0,00000000,1,000") & vbCrLf &
               Frame("0000,0") & vbCrLf
    End Function

    Private Function Frame(Content As String) As String
        Return STX & Content & ETX
    End Function

End Module
