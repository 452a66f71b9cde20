''' <summary>
''' Holds one print job's part and order identifiers, its width and length, the time it was picked
''' and how many labels are wanted versus already printed. The constructor stamps the current time
''' as the pick date and starts the printed count at zero, and IsDone compares the two counts.
''' </summary>
Public Class PrintRun
    Public RSIPartNumber As String
    Public SONumber As String
    Public Width As Double
    Public Length As Double
    Public CALVENEXNumber As String
    Public PickDate As Date
    Public PrintQuantity As Integer
    Public PrintedQty As Integer

    Public Sub New(ByVal RSIPartNumber As String, ByVal SONumber As String, ByVal Width As Double, ByVal Length As Double, ByVal CALVENEXNumber As String, ByVal Qty As Integer)
		Me.RSIPartNumber = RSIPartNumber
		Me.SONumber = SONumber
		Me.Width = Width
		Me.Length = Length
		Me.CALVENEXNumber = CALVENEXNumber
        PickDate = DateTime.Now
        PrintQuantity = Qty
        PrintedQty = 0
    End Sub

    Public Function FormattedWidth() As String
        ' "F8" always gives eight decimal places, so a width of 1.5 becomes "1.50000000" in the
        ' current culture.
        Return Width.ToString("F8")
    End Function

    Public Function FormattedLength() As String
        Return Length.ToString("F8")
    End Function

    Public Function FormattedPickDate() As String
        Return PickDate.ToString("d")
    End Function

    Public Function IsDone() As Boolean
        ' Done once PrintedQty reaches or passes PrintQuantity, so a run created with a quantity
        ' of zero or less is done at once.
        Return (PrintedQty < PrintQuantity) = False
    End Function
End Class
