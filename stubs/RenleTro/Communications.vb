' Stand-in for the maker's RenleTro library (byte stream connections over TCP and serial ports): not the real library.
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Threading

Namespace RenleTro.Communications

    ''' <summary>
    ''' A connection that sends and receives bytes. DataRx is raised on the connection's receive
    ''' thread for each chunk that arrives; ConnectionStatusChanged when it opens or closes.
    ''' </summary>
    Public MustInherit Class ByteStreamIO

        Public Delegate Sub ConnectionStatusChangedDelegate(sender As ByteStreamIO, IsConnected As Boolean)
        Public Delegate Sub DataRxDelegate(sender As ByteStreamIO, Data() As Byte, Size As Integer)

        Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
        Public Event DataRx As DataRxDelegate

        Public MustOverride ReadOnly Property IsOpen As Boolean

        Public MustOverride Function Open() As Boolean

        Public MustOverride Sub Close()

        Public MustOverride Function Write(Data() As Byte) As Boolean

        Protected Sub OnConnectionStatusChanged(IsConnected As Boolean)
            RaiseEvent ConnectionStatusChanged(Me, IsConnected)
        End Sub

        Protected Sub OnDataRx(Data() As Byte, Size As Integer)
            RaiseEvent DataRx(Me, Data, Size)
        End Sub

    End Class

    ''' <summary>
    ''' A TCP client connection to IPAddress:Port.
    ''' </summary>
    Public Class EthernetConnection
        Inherits ByteStreamIO

        Private Const ConnectTimeout_ms As Integer = 2000

        Private ReadOnly mIPAddress As String
        Private ReadOnly mPort As Integer
        Private ReadOnly mSync As New Object()
        Private mClient As TcpClient

        Public Sub New(IPAddress As String, Port As Integer)
            mIPAddress = IPAddress
            mPort = Port
        End Sub

        Public Overrides ReadOnly Property IsOpen As Boolean
            Get
                SyncLock mSync
                    Return mClient IsNot Nothing AndAlso mClient.Connected
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' False when no connection is made within 2 seconds.
        ''' </summary>
        Public Overrides Function Open() As Boolean
            If IsOpen Then Return True

            Dim client As New TcpClient()
            Try
                Dim pending As IAsyncResult = client.BeginConnect(mIPAddress, mPort, Nothing, Nothing)
                If Not pending.AsyncWaitHandle.WaitOne(ConnectTimeout_ms) Then
                    client.Close()
                    Return False
                End If
                client.EndConnect(pending)
            Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ArgumentException
                client.Close()
                Return False
            End Try

            SyncLock mSync
                mClient = client
            End SyncLock

            Dim receiver As New Thread(AddressOf ReceiveLoop)
            receiver.IsBackground = True
            receiver.Name = "EthernetConnection " & ToString()
            receiver.Start(client)

            OnConnectionStatusChanged(True)
            Return True
        End Function

        Public Overrides Sub Close()
            If Release(Nothing) Then OnConnectionStatusChanged(False)
        End Sub

        Public Overrides Function Write(Data() As Byte) As Boolean
            Dim client As TcpClient
            SyncLock mSync
                client = mClient
            End SyncLock
            If client Is Nothing OrElse Data Is Nothing Then Return False

            Try
                client.GetStream().Write(Data, 0, Data.Length)
                Return True
            Catch ex As Exception When TypeOf ex Is System.IO.IOException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
                Return False
            End Try
        End Function

        Public Overrides Function ToString() As String
            Return mIPAddress & ":" & mPort.ToString()
        End Function

        ''' <summary>
        ''' Closes the client that is open (or only Client, when given). True when one was closed.
        ''' </summary>
        Private Function Release(Client As TcpClient) As Boolean
            Dim closing As TcpClient
            SyncLock mSync
                If mClient Is Nothing OrElse (Client IsNot Nothing AndAlso Client IsNot mClient) Then Return False
                closing = mClient
                mClient = Nothing
            End SyncLock
            closing.Close()
            Return True
        End Function

        Private Sub ReceiveLoop(State As Object)
            Dim client As TcpClient = DirectCast(State, TcpClient)
            Dim buffer(4095) As Byte
            Do
                Dim count As Integer
                Try
                    count = client.GetStream().Read(buffer, 0, buffer.Length)
                Catch ex As Exception When TypeOf ex Is System.IO.IOException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
                    count = 0
                End Try
                If count <= 0 Then Exit Do

                Dim chunk(count - 1) As Byte
                Array.Copy(buffer, chunk, count)
                OnDataRx(chunk, count)
            Loop

            ' The peer closed the connection (a local Close has already released the client).
            If Release(client) Then OnConnectionStatusChanged(False)
        End Sub

    End Class

    ''' <summary>
    ''' A serial port connection. Received bytes are read on a background thread.
    ''' </summary>
    Public Class SerialConnection
        Inherits ByteStreamIO

        Private Const ReadTimeout_ms As Integer = 500

        Private ReadOnly mPort As SerialPort
        Private ReadOnly mSync As New Object()
        Private mOpen As Boolean

        Public Sub New(PortName As String, BaudRate As Integer, Parity As Parity, DataBits As Integer, StopBits As StopBits, Handshake As Handshake)
            mPort = New SerialPort(PortName, BaudRate, Parity, DataBits, StopBits)
            mPort.Handshake = Handshake
            mPort.ReadTimeout = ReadTimeout_ms
        End Sub

        Public Overrides ReadOnly Property IsOpen As Boolean
            Get
                SyncLock mSync
                    Return mOpen AndAlso mPort.IsOpen
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' False when the port can't be opened.
        ''' </summary>
        Public Overrides Function Open() As Boolean
            SyncLock mSync
                If mOpen Then Return True
                Try
                    mPort.Open()
                Catch ex As Exception When TypeOf ex Is System.IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is InvalidOperationException
                    Return False
                End Try
                mOpen = True
            End SyncLock

            Dim receiver As New Thread(AddressOf ReceiveLoop)
            receiver.IsBackground = True
            receiver.Name = "SerialConnection " & ToString()
            receiver.Start()

            OnConnectionStatusChanged(True)
            Return True
        End Function

        Public Overrides Sub Close()
            If Release() Then OnConnectionStatusChanged(False)
        End Sub

        Public Overrides Function Write(Data() As Byte) As Boolean
            If Not IsOpen OrElse Data Is Nothing Then Return False
            Try
                mPort.Write(Data, 0, Data.Length)
                Return True
            Catch ex As Exception When TypeOf ex Is System.IO.IOException OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is TimeoutException
                Return False
            End Try
        End Function

        Public Overrides Function ToString() As String
            Return mPort.PortName
        End Function

        Private Function Release() As Boolean
            SyncLock mSync
                If Not mOpen Then Return False
                mOpen = False
                Try
                    mPort.Close()
                Catch ex As System.IO.IOException
                End Try
                Return True
            End SyncLock
        End Function

        Private Sub ReceiveLoop()
            Dim buffer(4095) As Byte
            Do While IsOpen
                Dim count As Integer
                Try
                    count = mPort.Read(buffer, 0, buffer.Length)
                Catch ex As TimeoutException
                    Continue Do
                Catch ex As Exception When TypeOf ex Is System.IO.IOException OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is ObjectDisposedException
                    Exit Do
                End Try
                If count <= 0 Then Continue Do

                Dim chunk(count - 1) As Byte
                Array.Copy(buffer, chunk, count)
                OnDataRx(chunk, count)
            Loop

            ' The port failed while open (a local Close has already released it).
            If Release() Then OnConnectionStatusChanged(False)
        End Sub

    End Class

    Public NotInheritable Class NetworkPort

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Sends Data as ASCII bytes. False when Connector is Nothing, not open, or the write fails.
        ''' </summary>
        Public Shared Function SendData(Connector As ByteStreamIO, Data As String) As Boolean
            If Connector Is Nothing OrElse Not Connector.IsOpen Then Return False
            Return Connector.Write(System.Text.Encoding.ASCII.GetBytes(If(Data, String.Empty)))
        End Function

    End Class

End Namespace
