' Stand-in for the maker's RenleTro library (reader helpers for FTDI devices): not the real library.
Namespace RenleTro.CabineTRACK.AWC

    Public Module MercuryCommExtensions

        ''' <summary>
        ''' Whether the FTDI device list holds a device with this serial number.
        ''' </summary>
        Public Function IsAvailable(SerialNumber As String) As Boolean
            Dim Devices As List(Of Global.RenleTro.FTDI.FTDI.DeviceInfo) = Nothing
            Dim Status As Global.RenleTro.FTDI.FTDI.StatusCode

            If Not Global.RenleTro.FTDI.FTDI.GetDevices(Devices, Status) Then Return False

            Return Devices.Any(Function(Device) Device.SerialNumber = SerialNumber)
        End Function

    End Module

End Namespace
