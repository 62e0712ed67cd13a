' Stand-in for the SoSteth library, which is not to be had: a Bluetooth stethoscope seen through
' two serial channels. A channel's port is opened as a file (a tty, a pty or a FIFO path), since
' Mono's SerialPort refuses ptys; any path the config names stands in for the stethoscope.
Imports System.Drawing
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports SONetClient
Imports SoConfigFile

Namespace SoSteth

    Public Class SoSteth
        Implements IDisposable

        Public Enum BluetoothStethChannelInfo
            ''' <summary>The transmitter, whose sound is sent to the peer.</summary>
            CHANNEL_1
            ''' <summary>The receiver, to which the peer's sound is written.</summary>
            CHANNEL_2
        End Enum

        Private Const STETH_DATA_COMMAND As String = "StethData"

        Private ReadOnly _PortPaths() As String = {"", ""}
        Private _Transmitter As FileStream
        Private _Receiver As FileStream
        Private _BytesSent As Long
        Private _BytesWritten As Long

        Public Shared Function PortSettingKey(ByVal channel As BluetoothStethChannelInfo) As String
            Return "SoSteth." & channel.ToString() & ".Port"
        End Function

        ''' <summary>
        ''' Reads each channel's port path from the config file.
        ''' </summary>
        Public Sub Initialize()
            For Each channel As BluetoothStethChannelInfo In [Enum].GetValues(GetType(BluetoothStethChannelInfo))
                _PortPaths(channel) = ConfigFile.Instance.GetValue(PortSettingKey(channel))
            Next
        End Sub

        ''' <summary>
        ''' A modal dialog to edit the two port paths; OK saves them to the config file.
        ''' </summary>
        Public Sub ShowConfiguration()
            Using dialog As New Form With {.Text = "Stethoscope Setup", .FormBorderStyle = FormBorderStyle.FixedDialog,
                                           .MinimizeBox = False, .MaximizeBox = False, .ClientSize = New Size(360, 100)}
                Dim boxes As New List(Of TextBox)
                For Each channel As BluetoothStethChannelInfo In [Enum].GetValues(GetType(BluetoothStethChannelInfo))
                    Dim y As Integer = 12 + 28 * channel
                    dialog.Controls.Add(New Label With {.Text = channel.ToString() & " port:", .Location = New Point(12, y + 3), .AutoSize = True})
                    boxes.Add(New TextBox With {.Name = channel.ToString(), .Text = _PortPaths(channel), .Location = New Point(100, y), .Width = 248})
                Next
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(192, 68)}
                Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(273, 68)}
                dialog.Controls.AddRange(boxes.ToArray())
                dialog.Controls.AddRange({ok, cancel})
                dialog.AcceptButton = ok
                dialog.CancelButton = cancel
                If dialog.ShowDialog() = DialogResult.OK Then
                    For channel As Integer = 0 To boxes.Count - 1
                        _PortPaths(channel) = boxes(channel).Text
                        ConfigFile.Instance.SetValue(PortSettingKey(channel), boxes(channel).Text)
                    Next
                    ConfigFile.Instance.Save()
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Opens the channel's port: CHANNEL_1 is read and each chunk is sent to the peer through
        ''' netClient; CHANNEL_2 is written by Check_ReceivedCommand, and netClient may be Nothing.
        ''' A port that can't be opened throws.
        ''' </summary>
        Public Sub OpenSerialPort(ByVal netClient As NetClient, ByVal channel As BluetoothStethChannelInfo)
            If channel = BluetoothStethChannelInfo.CHANNEL_1 Then
                _Transmitter = New FileStream(_PortPaths(channel), FileMode.Open, FileAccess.Read)
                _BytesSent = 0
                Dim reader As New Thread(AddressOf ReadTransmitter) With {.IsBackground = True, .Name = "SoSteth transmitter"}
                reader.Start(New Object() {_Transmitter, netClient})
            Else
                _Receiver = New FileStream(_PortPaths(channel), FileMode.Open, FileAccess.Write)
                _BytesWritten = 0
            End If
        End Sub

        Private Sub ReadTransmitter(ByVal state As Object)
            Dim port As FileStream = CType(state(0), FileStream)
            Dim client As NetClient = CType(state(1), NetClient)
            Dim buffer(4095) As Byte
            Try
                Do
                    Dim count As Integer = port.Read(buffer, 0, buffer.Length)
                    If count = 0 Then Exit Do
                    Dim chunk(count - 1) As Byte
                    Array.Copy(buffer, chunk, count)
                    client.SendCommand(STETH_DATA_COMMAND, chunk)
                    _BytesSent += count
                Loop
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
                ' The port or the link was closed.
            End Try
        End Sub

        ''' <summary>
        ''' Writes the stethoscope data that arrives from the peer to the open receiver port.
        ''' </summary>
        Public Sub Check_ReceivedCommand(ByVal sender As NetClient, ByVal e As NetClient.ReceivedCommandEventArgs)
            Dim port As FileStream = _Receiver
            If e.CommandName = STETH_DATA_COMMAND AndAlso port IsNot Nothing Then
                port.Write(e.Data, 0, e.Data.Length)
                port.Flush()
                _BytesWritten += e.Data.Length
            End If
        End Sub

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return _Transmitter IsNot Nothing OrElse _Receiver IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property Status As String
            Get
                Dim parts As New List(Of String)
                If _Transmitter IsNot Nothing Then parts.Add(String.Format("CHANNEL_1 open on {0}, {1} bytes sent", _PortPaths(0), _BytesSent))
                If _Receiver IsNot Nothing Then parts.Add(String.Format("CHANNEL_2 open on {0}, {1} bytes written", _PortPaths(1), _BytesWritten))
                Return If(parts.Count = 0, "No port open", String.Join("; ", parts))
            End Get
        End Property

        ''' <summary>
        ''' Closes the open ports; a transmitter reader ends at its next read.
        ''' </summary>
        Public Sub CloseSerialPort()
            If _Transmitter IsNot Nothing Then
                _Transmitter.Dispose()
                _Transmitter = Nothing
            End If
            If _Receiver IsNot Nothing Then
                _Receiver.Dispose()
                _Receiver = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            CloseSerialPort()
        End Sub

    End Class

End Namespace
