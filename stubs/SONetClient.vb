' Stand-in for the SONetClient library, which is not to be had: a link that carries named
' commands, each a name and a payload of bytes, over one TCP connection.
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading

Namespace SONetClient

    ''' <summary>
    ''' A TcpClient whose Client socket a listener can set to an accepted socket.
    ''' </summary>
    Public Class TCPClientEX
        Inherits TcpClient
    End Class

    Public Class NetClient
        Implements IDisposable

        Public Class ConnectedEventArgs
            Inherits EventArgs
        End Class

        Public Class DisconnectedEventArgs
            Inherits EventArgs
        End Class

        Public Class ReceivedCommandEventArgs
            Inherits EventArgs

            Public ReadOnly CommandName As String
            Public ReadOnly Data As Byte()

            Public Sub New(ByVal commandName As String, ByVal data As Byte())
                Me.CommandName = commandName
                Me.Data = data
            End Sub
        End Class

        Public Event Connected(ByVal sender As NetClient, ByVal e As ConnectedEventArgs)
        Public Event Disconnected(ByVal sender As NetClient, ByVal e As DisconnectedEventArgs)
        Public Event ReceivedCommand(ByVal sender As NetClient, ByVal e As ReceivedCommandEventArgs)

        Private _Client As TcpClient
        Private _Writer As BinaryWriter
        ''' <summary>
        ''' 1 once the link is closed, so Disconnected is raised once.
        ''' </summary>
        Private _Closed As Integer = 1

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return _Closed = 0
            End Get
        End Property

        ''' <summary>
        ''' Throws when the peer can't be reached, and the client stays unconnected.
        ''' </summary>
        Public Sub Connect(ByVal host As String, ByVal port As Integer)
            Dim client As New TCPClientEX
            Try
                client.Connect(host, port)
            Catch
                client.Close()
                Throw
            End Try
            AttachAndMonitor(client)
        End Sub

        ''' <summary>
        ''' Takes a connected client, raises Connected and reads its commands on a background thread.
        ''' </summary>
        Public Sub AttachAndMonitor(ByVal client As TcpClient)
            _Client = client
            _Writer = New BinaryWriter(client.GetStream())
            _Closed = 0
            Dim monitor As New Thread(AddressOf MonitorLoop) With {.IsBackground = True, .Name = "NetClient"}
            monitor.Start(client)
            RaiseEvent Connected(Me, New ConnectedEventArgs)
        End Sub

        Public Sub SendCommand(ByVal commandName As String, ByVal data As Byte())
            SyncLock _Writer
                _Writer.Write(commandName)
                _Writer.Write(data.Length)
                _Writer.Write(data)
                _Writer.Flush()
            End SyncLock
        End Sub

        Private Sub MonitorLoop(ByVal client As Object)
            Try
                Dim reader As New BinaryReader(CType(client, TcpClient).GetStream())
                Do
                    Dim commandName As String = reader.ReadString()
                    Dim length As Integer = reader.ReadInt32()
                    Dim data As Byte() = reader.ReadBytes(length)
                    If data.Length < length Then Exit Do
                    RaiseEvent ReceivedCommand(Me, New ReceivedCommandEventArgs(commandName, data))
                Loop
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
            End Try
            Close(True)
        End Sub

        Public Sub Disconnect()
            Close(True)
        End Sub

        Private Sub Close(ByVal raiseDisconnected As Boolean)
            If Interlocked.Exchange(_Closed, 1) = 1 Then Exit Sub
            _Client.Close()
            If raiseDisconnected Then
                RaiseEvent Disconnected(Me, New DisconnectedEventArgs)
            End If
        End Sub

        ''' <summary>
        ''' Closes the link without raising Disconnected.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Close(False)
        End Sub

    End Class

End Namespace
