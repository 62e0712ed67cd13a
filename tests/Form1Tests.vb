Imports System.IO
Imports System.Net.Sockets
Imports SoConfigFile

''' <summary>
''' Each test drives Form1 only through its buttons and judges the link and port states by which
''' buttons are enabled.
''' </summary>
Public Class Form1Tests

    <Fact>
    Sub WaitAndConnectLinkBothSidesAndDisconnectUnlinksBoth()
        ' The first form is treated as the side that waited and the second as the side that
        ' connected; once linked, the client's Connect is off and the server may open its port.
        Dim forms As Form1() = LinkedForms()
        Dim server As Form1 = forms(0), client As Form1 = forms(1)
        Assert.False(client.btnConnect.Enabled)
        Assert.True(server.btnOpenPort.Enabled)

        ' Only the client disconnects, yet both sides must drop the link, so the condition is
        ' re-checked through Pump rather than asserted once.
        client.btnDisconnect.PerformClick()

        Assert.True(Pump(Function() Not server.btnDisconnect.Enabled AndAlso Not client.btnDisconnect.Enabled))
        Assert.True(client.btnConnect.Enabled)
        Assert.False(server.btnOpenPort.Enabled)
        Assert.False(client.btnOpenPort.Enabled)
        server.Close()
        client.Close()
    End Sub

    <Fact>
    Sub ConnectToAPortNobodyWaitsOnThrowsAndStaysUnconnected()
        ' FreePort leaves nothing listening on HOST_PORT, so NetClient.Connect throws after
        ' closing its socket, and the form must keep Connect enabled and Disconnect off.
        Dim form As New Form1 With {.HOST_PORT = FreePort()}
        form.Show()
        form.txtIPAddress.Text = "127.0.0.1"

        Assert.ThrowsAny(Of SocketException)(Sub() form.btnConnect.PerformClick())

        Assert.True(form.btnConnect.Enabled)
        Assert.False(form.btnDisconnect.Enabled)
        form.Close()
    End Sub

    <Fact>
    Sub SetupSavesThePortOfEachChannel()
        ' ConfigFile.Instance is shared with the form, so the LoadCommon below rereads the file
        ' and proves that OK saved the ports to disk, not only in memory.
        Dim config As ConfigFile = ConfigFile.Instance
        Dim form As New Form1
        form.Show()

        ' The click blocks in the modal dialog, so AnswerDialog gets the click, a test that picks
        ' the dialog by its AcceptButton, and the actions, which find the text boxes by their
        ' names CHANNEL_1 and CHANNEL_2.
        Assert.True(AnswerDialog(Sub() form.btnSetup.PerformClick(),
                                 Function(open) open.AcceptButton IsNot Nothing,
                                 Sub(dialog)
                                     dialog.Controls("CHANNEL_1").Text = "/dev/ttyS1"
                                     dialog.Controls("CHANNEL_2").Text = "/dev/ttyS2"
                                     dialog.AcceptButton.PerformClick()
                                 End Sub))

        config.LoadCommon("Second Opinion", "config.xml", True, Nothing)
        Assert.Equal("/dev/ttyS1", config.GetValue(SoSteth.SoSteth.PortSettingKey(SoSteth.SoSteth.BluetoothStethChannelInfo.CHANNEL_1)))
        Assert.Equal("/dev/ttyS2", config.GetValue(SoSteth.SoSteth.PortSettingKey(SoSteth.SoSteth.BluetoothStethChannelInfo.CHANNEL_2)))
        form.Close()
    End Sub

    <Fact>
    Sub TransmitterBytesReachThePeersReceiverInOrder()
        Dim folder As String = NewWorkFolder()
        Dim transmitterPort As String = Path.Combine(folder, "transmitter")
        Dim receiverPort As String = Path.Combine(folder, "receiver")
        ' The array holds 20001 bytes, so the 4096-byte transmitter buffer sends them as five
        ' chunks, four of 4096 and one of 3617, and their order must survive the link.
        Dim sent(20000) As Byte
        Call New Random(7).NextBytes(sent)
        File.WriteAllBytes(transmitterPort, sent)
        ' The receiver starts empty, and its port is opened for writing at position 0, so its
        ' final content can be compared with sent byte for byte.
        File.WriteAllBytes(receiverPort, New Byte() {})
        Dim config As ConfigFile = ConfigFile.Instance
        ' SoSteth takes its port paths from this config, so they are saved before the forms are
        ' linked.
        config.LoadCommon("Second Opinion", "config.xml", True, Nothing)
        config.SetValue(SoSteth.SoSteth.PortSettingKey(SoSteth.SoSteth.BluetoothStethChannelInfo.CHANNEL_1), transmitterPort)
        config.SetValue(SoSteth.SoSteth.PortSettingKey(SoSteth.SoSteth.BluetoothStethChannelInfo.CHANNEL_2), receiverPort)
        config.Save()
        Dim forms As Form1() = LinkedForms()
        Dim server As Form1 = forms(0), client As Form1 = forms(1)

        ' The receiver opens before the transmitter starts, because Check_ReceivedCommand drops
        ' StethData that arrives while no receiver port is open.
        client.btnOpenReceiver.PerformClick()
        Assert.True(client.btnClosePort.Enabled)
        Assert.False(client.btnSetup.Enabled)
        server.btnOpenPort.PerformClick()

        Assert.True(Pump(Function() New FileInfo(receiverPort).Length >= sent.Length))
        server.btnClosePort.PerformClick()
        client.btnClosePort.PerformClick()
        Assert.Equal(sent, File.ReadAllBytes(receiverPort))
        Assert.True(server.btnSetup.Enabled)
        Assert.True(server.btnOpenPort.Enabled)
        Assert.False(server.btnClosePort.Enabled)
        Assert.True(client.btnSetup.Enabled)

        ' Closing a form frees the link: the peer returns to the unconnected state.
        server.Close()
        Assert.True(Pump(Function() Not client.btnDisconnect.Enabled))
        client.Close()
    End Sub

End Class
