''' <summary>
''' One row of the item file: ELDENIA (RSI) item number, CALVENEX (AWC) item number, width, length
''' and grain direction, tab separated.
''' </summary>
Public Class ItemRecord
    Public Property ELDENIAItemNumber As String
    Public Property CALVENEXItemNumber As String
    Public Property Width As String
    Public Property Length As String
    Public Property GrainDirection As String

    ''' <summary>
    ''' The item's size and grain, e.g. "12.5 x 30, grain L".
    ''' </summary>
    Public ReadOnly Property Description As String
        Get
            Return String.Format("{0} x {1}, grain {2}", Width, Length, GrainDirection)
        End Get
    End Property
End Class

Public Enum RunModes
    ''' <summary>
    ''' No reader run: scans fill the print tab as in tag mode.
    ''' </summary>
    None
    TAG = None
    ASSISTED
    GatheringInfo
    Printing
    Batch
    Inventory
End Enum

''' <summary>
''' What the next label prints: every field, or only the quantity (the run pauses); then the
''' states of the message panel.
''' </summary>
Public Enum PrintingLevel
    AllFields
    QuantityOnly
    Printing
    Start
    WriteOff
End Enum

''' <summary>
''' One entry of the printer's RFID data log, in its long (six field) or short (three field) form.
''' </summary>
Public Class RFIDPrintLogRecord
    Public LogDate As String
    Public LogTime As String
    Public Operation As String
    Public Antenna As String
    Public RFIDStatus As String
    Public Data As String

    Public Sub New()
    End Sub

    Public Sub New(LogDate As String, LogTime As String, Operation As String, Antenna As String, RFIDStatus As String, Data As String)
        Me.New(Operation, RFIDStatus, Data)
        Me.LogDate = LogDate
        Me.LogTime = LogTime
        Me.Antenna = Antenna
    End Sub

    Public Sub New(Operation As String, RFIDStatus As String, Data As String)
        Me.Operation = Operation
        Me.RFIDStatus = RFIDStatus
        Me.Data = Data
    End Sub

    Public Overrides Function ToString() As String
        Return String.Join(",", LogDate, LogTime, Operation, Antenna, RFIDStatus, Data)
    End Function
End Class
