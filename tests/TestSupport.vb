Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module TestSupport

    Private _NextPort As Integer = 20000 + New Random().Next(10000)

    ''' <summary>
    ''' Pumps the message loop until condition holds or timeoutMs passes; returns condition.
    ''' </summary>
    Function Pump(ByVal condition As Func(Of Boolean), Optional ByVal timeoutMs As Integer = 5000) As Boolean
        Dim clock As Stopwatch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            If condition() Then Return True
            Thread.Sleep(10)
        Loop While clock.ElapsedMilliseconds < timeoutMs
        Return condition()
    End Function

    Sub PumpFor(ByVal milliseconds As Integer)
        Pump(Function() False, milliseconds)
    End Sub

    ''' <summary>
    ''' A new empty working folder, made current.
    ''' </summary>
    Function NewWorkFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "SoStethTest-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
        Return folder
    End Function

    ''' <summary>
    ''' A free port that fits Form1's Int16 HOST_PORT.
    ''' </summary>
    Function FreePort() As Short
        Do
            _NextPort += 1
            Dim probe As New TcpListener(IPAddress.Loopback, _NextPort)
            Try
                probe.Start()
                probe.Stop()
                Return CShort(_NextPort)
            Catch ex As SocketException
            End Try
        Loop
    End Function

    ''' <summary>
    ''' Two shown Form1s on one free port: the first waits, the second connects to 127.0.0.1.
    ''' </summary>
    Function LinkedForms() As Form1()
        Dim port As Short = FreePort()
        Dim server As New Form1 With {.HOST_PORT = port}
        Dim client As New Form1 With {.HOST_PORT = port}
        server.Show()
        client.Show()
        server.btnConnectAsServer.PerformClick()
        client.txtIPAddress.Text = "127.0.0.1"
        ' The listener starts on its own thread; a refused Connect is clicked again.
        Assert.True(Pump(Function()
                             Try
                                 client.btnConnect.PerformClick()
                                 Return True
                             Catch ex As SocketException
                                 Return False
                             End Try
                         End Function))
        Assert.True(Pump(Function() server.btnDisconnect.Enabled AndAlso client.btnDisconnect.Enabled))
        Return {server, client}
    End Function

    ''' <summary>
    ''' Runs opensDialog; while it blocks in a modal dialog, answer is given the first open form
    ''' that isDialog picks and must close it. Returns whether such a dialog was answered.
    ''' </summary>
    Function AnswerDialog(ByVal opensDialog As Action, ByVal isDialog As Func(Of Form, Boolean), ByVal answer As Action(Of Form)) As Boolean
        Dim answered As Boolean = False
        Using poll As New System.Windows.Forms.Timer With {.Interval = 100}
            AddHandler poll.Tick, Sub()
                                      Dim dialog As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(isDialog)
                                      If dialog IsNot Nothing Then
                                          answered = True
                                          answer(dialog)
                                      End If
                                  End Sub
            poll.Start()
            opensDialog()
        End Using
        Return answered
    End Function

    Function ReadShared(ByVal filePath As String) As Byte()
        Using stream As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Dim data(CInt(stream.Length) - 1) As Byte
            stream.Read(data, 0, data.Length)
            Return data
        End Using
    End Function

End Module
