' Stand-in for the maker's RenleTro library (FTDI USB devices): not the real library. No FTDI driver
' is used: GetDevices lists the devices attached, none on this machine, and an FTDIUSBConnection only
' keeps the device's serial number and port settings.
Namespace RenleTro.FTDI

    Public NotInheritable Class FTDI

        Public Enum StatusCode
            STATUS_SUCCESS = 0
        End Enum

        ''' <summary>
        ''' The port settings, named FTDI.FTDI.X where both RenleTro and RenleTro.FTDI are imported.
        ''' </summary>
        Public NotInheritable Class FTDI
            Public Enum Data_Bits As Byte
                FT_BITS_8 = 8
            End Enum

            Public Enum Parity As Byte
                FT_PARITY_NONE = 0
            End Enum

            Public Enum Stop_Bits As Byte
                FT_STOP_BITS_1 = 0
            End Enum

            Private Sub New()
            End Sub
        End Class

        ''' <summary>
        ''' An attached device: ID is the USB vendor id in the high word and the product id in
        ''' the low word (&amp;H04036001 for vendor &amp;H0403, product &amp;H6001).
        ''' </summary>
        Public Class DeviceInfo
            Public ReadOnly Property ID As UInteger
            Public ReadOnly Property SerialNumber As String

            Public Sub New(ID As UInteger, SerialNumber As String)
                Me.ID = ID
                Me.SerialNumber = SerialNumber
            End Sub
        End Class

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Fills Devices with the FTDI devices attached (none here) and returns True.
        ''' </summary>
        Public Shared Function GetDevices(ByRef Devices As List(Of DeviceInfo), ByRef Status As StatusCode) As Boolean
            Devices = New List(Of DeviceInfo)()
            Status = StatusCode.STATUS_SUCCESS
            Return True
        End Function

    End Class

    ''' <summary>
    ''' The FTDI USB device with this serial number and the port settings to open it with.
    ''' </summary>
    Public Class FTDIUSBConnection
        Public ReadOnly Property SerialNumber As String
        Public ReadOnly Property BaudRate As Integer
        Public ReadOnly Property DataBits As FTDI.FTDI.Data_Bits
        Public ReadOnly Property Parity As FTDI.FTDI.Parity
        Public ReadOnly Property StopBits As FTDI.FTDI.Stop_Bits

        Public Sub New(SerialNumber As String, BaudRate As Integer, DataBits As FTDI.FTDI.Data_Bits, Parity As FTDI.FTDI.Parity, StopBits As FTDI.FTDI.Stop_Bits)
            Me.SerialNumber = SerialNumber
            Me.BaudRate = BaudRate
            Me.DataBits = DataBits
            Me.Parity = Parity
            Me.StopBits = StopBits
        End Sub
    End Class

End Namespace
