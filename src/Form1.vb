' Connects a stethoscope library to a network peer, either by dialling out to the typed address or
' by listening for one incoming connection at a time, both on HOST_PORT. Button handlers run on
' the UI thread, while the listener loop and its accept callback run on other threads and share
' _NetClient, _Quitting and _TcpListenerWaitHandle. Each new NetClient gets its event handlers,
' and every command it receives is passed to the library. UpdateButtons marshals itself onto the
' UI thread and chooses the enabled buttons from whether a client exists, whether the serial port
' is open and whether listening has started.
Imports System.Threading
Imports System.ComponentModel
Imports SONetClient
Imports System.Net.Sockets
Imports System.Net

Public Class Form1

    ''' <summary>
    ''' Used both as the remote port for Connect and as the local listening port; as an Int16 it can
    ''' hold at most 32767.
    ''' </summary>
    Public HOST_PORT As Int16 = 5555

    ''' <summary>
    ''' Form1_Load replaces this instance with a new one and calls Initialize on it before any
    ''' button can use it.
    ''' </summary>
    Private _SoStethLib As New SoSteth.SoSteth
    ''' <summary>
    ''' Stays Nothing until a connect or an accepted socket creates it, and the Disconnected handler
    ''' sets it back to Nothing; UpdateButtons uses that null test to pick its two button layouts.
    ''' </summary>
    Private _NetClient As NetClient

    ''' <summary>
    ''' Written on the UI thread during closing and read by the listener loop and the accept
    ''' callback on other threads.
    ''' </summary>
    Private _Quitting As Boolean = False
    Private _ListenerThread As Thread
    ''' <summary>
    ''' Created inside DoListen on the listener thread, so it stays Nothing until server mode has
    ''' started.
    ''' </summary>
    Private _TcpListenerWaitHandle As AutoResetEvent

    Private Delegate Sub dlgSetStatus(ByVal [status] As String)
    Private Delegate Sub dlgUpdateButtons()

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim appConfig As SoConfigFile.ConfigFile = SoConfigFile.ConfigFile.Instance
        ' The shared config is loaded before the stethoscope library is created and initialized
        ' below.
        appConfig.LoadCommon("Second Opinion", "config.xml", True, Nothing)

        _SoStethLib = New SoSteth.SoSteth
        _SoStethLib.Initialize()
        UpdateButtons()

    End Sub

    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' The flag is set before the handle is signalled, so the listener loop wakes, sees
        ' _Quitting, leaves its loop and stops the listener.
        _Quitting = True
        If _TcpListenerWaitHandle IsNot Nothing Then
            _TcpListenerWaitHandle.Set()
        End If
        If _SoStethLib IsNot Nothing Then
            _SoStethLib.Dispose()
        End If
        If _NetClient IsNot Nothing Then
            _NetClient.Dispose()
        End If

    End Sub

    Private Sub btnOpenPort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenPort.Click
        ' CHANNEL_1 opens the transmitter. btnOpenReceiver opens the receiver on CHANNEL_2.
        _SoStethLib.OpenSerialPort(_NetClient, SoSteth.SoSteth.BluetoothStethChannelInfo.CHANNEL_1)
        UpdateButtons()
    End Sub

    Private Sub btnClosePort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClosePort.Click
        _SoStethLib.CloseSerialPort()
        UpdateButtons()
    End Sub

    Private Sub btnSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetup.Click
        _SoStethLib.ShowConfiguration()
    End Sub

    ''' <summary>
    ''' Invoke is synchronous, so a worker thread that calls this waits until the UI thread has run
    ''' it; the title shows the given text, while the label shows the library's own Status.
    ''' </summary>
    Private Sub SetStatus(ByVal [status] As String)

        'Invoke this function from the main thread
        If InvokeRequired Then
            Me.Invoke(New dlgSetStatus(AddressOf SetStatus), New Object() {[status]})
        Else
            Try
                Me.Text = status
                lblStatus.Text = _SoStethLib.Status
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Called once for each new NetClient, from btnConnect_Click when none exists and from
    ''' AcceptTcpClient, so each instance gets one set of handlers.
    ''' </summary>
    Private Sub AddEventHandlers()

        AddHandler _NetClient.Connected, AddressOf _NetClient_Connected
        AddHandler _NetClient.Disconnected, AddressOf _NetClient_Disconnected
        AddHandler _NetClient.ReceivedCommand, AddressOf _NetClient_ReceivedCommand

    End Sub

    Private Sub _NetClient_Connected(ByVal sender As NetClient, ByVal e As NetClient.ConnectedEventArgs)

        UpdateButtons()

    End Sub

    Private Sub _NetClient_Disconnected(ByVal sender As NetClient, ByVal e As NetClient.DisconnectedEventArgs)

        UpdateButtons()
        ' Clearing the field makes the next Connect click build a new client and attach new
        ' handlers.
        _NetClient = Nothing

    End Sub

    Private Sub _NetClient_ReceivedCommand(ByVal sender As SONetClient.NetClient, ByVal e As SONetClient.NetClient.ReceivedCommandEventArgs)

        ' Failures while handling a command are reported in a message box and not passed back to
        ' the NetClient that raised the event.
        Try

            Trace.WriteLine("_NetClient_ReceivedCommand: " + e.CommandName, "SOHomeUnit.mdlMain")
            If _SoStethLib IsNot Nothing Then
                _SoStethLib.Check_ReceivedCommand(sender, e)
            End If

        Catch ioEx As System.IO.IOException
            Trace.WriteLine(ioEx.ToString)
            MsgBox(ioEx.ToString)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            MsgBox(ex.ToString)

        End Try

    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click

        ' An existing client is reused here without adding handlers again.
        If _NetClient Is Nothing Then
            _NetClient = New NetClient
            AddEventHandlers()
        End If

        _NetClient.Connect(txtIPAddress.Text, HOST_PORT)
        UpdateButtons()

    End Sub

    Private Sub btnDisconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDisconnect.Click

        If _NetClient IsNot Nothing AndAlso _NetClient.IsConnected Then
            _NetClient.Disconnect()
        End If
        UpdateButtons()

    End Sub

    Private Sub UpdateButtons()

        ' BeginInvoke queues the call and returns at once, so network and listener threads don't
        ' wait for the UI.
        If InvokeRequired Then
            Dim d As New dlgUpdateButtons(AddressOf UpdateButtons)
            Me.BeginInvoke(d)
            Exit Sub
        End If

        If _NetClient IsNot Nothing Then
            ' Disable the controls
            btnConnect.Enabled = False
            btnConnectAsServer.Enabled = False
            btnDisconnect.Enabled = True
            btnOpenPort.Enabled = Not _SoStethLib.IsOpen
            btnClosePort.Enabled = _SoStethLib.IsOpen
            btnSetup.Enabled = Not _SoStethLib.IsOpen
        Else
            ' Enable the controls
            btnConnect.Enabled = _ListenerThread Is Nothing
            btnConnectAsServer.Enabled = btnConnect.Enabled
            btnDisconnect.Enabled = False
            btnOpenPort.Enabled = False
            btnClosePort.Enabled = False
            btnSetup.Enabled = True
        End If

    End Sub

    Private Sub btnConnectAsServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnectAsServer.Click

        ' Only one listener thread is ever created per form.
        If _ListenerThread Is Nothing Then
            _ListenerThread = New Thread(AddressOf DoListen)
            _ListenerThread.Name = "DoListen"
            _ListenerThread.Start()
        End If

        UpdateButtons()

    End Sub

    ''' <summary>
    ''' Each pass posts one asynchronous accept, then blocks until AcceptTcpClient or closing sets
    ''' the AutoResetEvent; that event resets after releasing the wait, so the next WaitOne blocks
    ''' until the next signal.
    ''' </summary>
    Private Sub DoListen()

        _TcpListenerWaitHandle = New AutoResetEvent(False)
        Dim t As New TcpListener(IPAddress.Any, HOST_PORT)
        t.Start()

        While _Quitting = False
            Try
                t.BeginAcceptSocket(AddressOf AcceptTcpClient, t)
                _TcpListenerWaitHandle.WaitOne()

            Catch ex As Exception
                Debug.Write("Error Source " & ex.Source & vbCrLf & ex.Message)

                ' SetStatus uses Invoke, so the listener thread is held until the UI thread has
                ' updated the status.
                SetStatus(ex.Message)

            End Try
        End While
        t.Stop()

    End Sub

    ''' <summary>
    ''' Runs as the async accept callback, not on the UI thread.
    ''' </summary>
    Private Sub AcceptTcpClient(ByVal result As IAsyncResult)

        ' Signal first so DoListen wakes and posts the next accept even if attaching this socket
        ' throws. The same handle is set on closing, so a callback can run after _Quitting is
        ' true.
        _TcpListenerWaitHandle.Set()

        ' When quitting, EndAcceptSocket is skipped and no new client is built.
        If Not _Quitting Then

            ' Get the listener that handles the client request.
            Dim t As TcpListener = CType(result.AsyncState, TcpListener)

            Dim clientSocket As New TCPClientEX
            clientSocket.Client = t.EndAcceptSocket(result)

            ' A new connection replaces and disposes any previous client, so only one peer is
            ' served at a time.
            If _NetClient IsNot Nothing Then _NetClient.Dispose()
            _NetClient = New NetClient
            AddEventHandlers()
            _NetClient.AttachAndMonitor(clientSocket)

        End If

    End Sub

    Private Sub btnOpenReceiver_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenReceiver.Click

        _SoStethLib.OpenSerialPort(_NetClient, SoSteth.SoSteth.BluetoothStethChannelInfo.CHANNEL_2)
        UpdateButtons()

    End Sub

End Class
