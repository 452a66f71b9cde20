''' <summary>
''' Fills a label-printer template with a tag ID and print-run fields, replacing every ^ and ~ in
''' each value with a space so inserted text cannot begin a printer command. The template is read
''' from the shared LabelFormat, not DEFAULT_TEMPLATE, so it must be assigned first; failures are
''' appended to Log.txt.
''' </summary>
Public Class RTFLabel

    Public Shared Property LabelFormat As String

    Public Const DEFAULT_TEMPLATE As String =
"^XA
      ^PW812
      ^RS8,,206,1,,,,3
      ^RFW,H,1,14,1^FD{0}^FS

^BY43,43^FT35,80^BXN,4,200,0,0,1,~
^FD{1}^FS

^FT700,70^A0N,22,22^FB24,1,0,R^FDW:^FS
^FT724,70^A0N,22,22^FB60,1,0,R^FD{2}^FS
^FT700,82^A0N,22,22^FB24,1,0,R^FDL:^FS
^FT724,82^A0N,22,22^FB60,1,0,R^FD{3}^FS

^FT270,60^A0N,30,30^FDPART #:^FS
^FT380,60^A0N,30,30^FB300,1,0,L^FD{1}^FS

^FT270,80^A0N,30,30^FD510 SO#:^FS
^FT380,80^A0N,30,30^FB130,1,0,L^FD{4}^FS

^FT520,80^A0N,22,22^FDAW#:^FS
^FT570,80^A0N,22,22^FB138,1,0,L^FD{5}^FS
^FT700,52^A0N,20,19^FD{6}^FS

      ^HL
      ^XZ"

    Public Shared Function BuildLabelFormatAsString(TagID As String, LblInfo As PrintRun) As String
        Try
            ' Placeholders map as {0} tag ID written to the tag, {1} part number (barcode and
            ' text), {2} width, {3} length, {4} SO number, {5} CALVENEX number, {6} pick date; a
            ' null field throws and is caught below.
            Return String.Format(LabelFormat, TagID.Replace("^"c, " "c).Replace("~"c, " "c), LblInfo.RSIPartNumber.Replace("^"c, " "c).Replace("~"c, " "c), LblInfo.FormattedWidth().Replace("^"c, " "c).Replace("~"c, " "c), LblInfo.FormattedLength().Replace("^"c, " "c).Replace("~"c, " "c), LblInfo.SONumber.Replace("^"c, " "c).Replace("~"c, " "c), LblInfo.CALVENEXNumber.Replace("^"c, " "c).Replace("~"c, " "c), LblInfo.FormattedPickDate().Replace("^"c, " "c).Replace("~"c, " "c))
        Catch ex As Exception
            Dim LogWriter As IO.StreamWriter = IO.File.AppendText(IO.Path.Combine(ELDENIA.AppDir, "Log.txt"))
            LogWriter.WriteLine(String.Format("{0}: Building Label Format String For Printing: {1}", Now.ToString(), ex.StackTrace))
            LogWriter.Flush()
            LogWriter.Close()
        End Try

        ' Reached only after an exception, so callers receive Nothing instead of a label string.
        Return Nothing
    End Function

End Class
