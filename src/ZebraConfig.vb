''' <summary>
''' Where the printer is: an IP address (raw port 9100) or a serial port, and the format sent to
''' set it up.
''' </summary>
Public Class ZebraConfig
    Public IPAddress As String
    Public PortName As String
    Public BaudRate As Integer = 9600
    Public PrintHead As String = String.Empty

    Public Sub New(ByVal Address As String, ByVal IsEthernet As Boolean)
        If IsEthernet Then IPAddress = Address Else PortName = Address
    End Sub
End Class

Public Class Std
    ''' <summary>
    ''' The host commands the printer control sends.
    ''' </summary>
    Public Class ZebraSupported
        Public Const PING As String = "~HI"
        Public Const LABEL_STATUS As String = "~HS"
        Public Const SYSTEM_STATUS As String = "~HQES"
    End Class
End Class
