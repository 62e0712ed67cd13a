<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnOpenPort = New System.Windows.Forms.Button
        Me.btnClosePort = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtIPAddress = New System.Windows.Forms.TextBox
        Me.btnSetup = New System.Windows.Forms.Button
        Me.lblStatus = New System.Windows.Forms.Label
        Me.btnConnect = New System.Windows.Forms.Button
        Me.btnDisconnect = New System.Windows.Forms.Button
        Me.btnConnectAsServer = New System.Windows.Forms.Button
        Me.btnOpenReceiver = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'btnOpenPort
        '
        Me.btnOpenPort.Location = New System.Drawing.Point(17, 112)
        Me.btnOpenPort.Name = "btnOpenPort"
        Me.btnOpenPort.Size = New System.Drawing.Size(112, 23)
        Me.btnOpenPort.TabIndex = 1
        Me.btnOpenPort.Text = "Open Transmitter"
        Me.btnOpenPort.UseVisualStyleBackColor = True
        '
        'btnClosePort
        '
        Me.btnClosePort.Location = New System.Drawing.Point(135, 112)
        Me.btnClosePort.Name = "btnClosePort"
        Me.btnClosePort.Size = New System.Drawing.Size(112, 23)
        Me.btnClosePort.TabIndex = 2
        Me.btnClosePort.Text = "Close Serial Port"
        Me.btnClosePort.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 51)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(94, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Server IP address:"
        '
        'txtIPAddress
        '
        Me.txtIPAddress.Location = New System.Drawing.Point(126, 49)
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.txtIPAddress.Size = New System.Drawing.Size(112, 20)
        Me.txtIPAddress.TabIndex = 7
        Me.txtIPAddress.Text = "192.168.50.106"
        '
        'btnSetup
        '
        Me.btnSetup.Location = New System.Drawing.Point(12, 12)
        Me.btnSetup.Name = "btnSetup"
        Me.btnSetup.Size = New System.Drawing.Size(112, 23)
        Me.btnSetup.TabIndex = 9
        Me.btnSetup.Text = "Setup"
        Me.btnSetup.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(13, 260)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(380, 58)
        Me.lblStatus.TabIndex = 10
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(244, 47)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(124, 23)
        Me.btnConnect.TabIndex = 11
        Me.btnConnect.Text = "Connect"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'btnDisconnect
        '
        Me.btnDisconnect.Location = New System.Drawing.Point(244, 76)
        Me.btnDisconnect.Name = "btnDisconnect"
        Me.btnDisconnect.Size = New System.Drawing.Size(124, 23)
        Me.btnDisconnect.TabIndex = 12
        Me.btnDisconnect.Text = "Disconnect"
        Me.btnDisconnect.UseVisualStyleBackColor = True
        '
        'btnConnectAsServer
        '
        Me.btnConnectAsServer.Location = New System.Drawing.Point(244, 12)
        Me.btnConnectAsServer.Name = "btnConnectAsServer"
        Me.btnConnectAsServer.Size = New System.Drawing.Size(124, 23)
        Me.btnConnectAsServer.TabIndex = 13
        Me.btnConnectAsServer.Text = "Wait for Connection"
        Me.btnConnectAsServer.UseVisualStyleBackColor = True
        '
        'btnOpenReceiver
        '
        Me.btnOpenReceiver.Location = New System.Drawing.Point(17, 150)
        Me.btnOpenReceiver.Name = "btnOpenReceiver"
        Me.btnOpenReceiver.Size = New System.Drawing.Size(112, 23)
        Me.btnOpenReceiver.TabIndex = 14
        Me.btnOpenReceiver.Text = "Open Receiver"
        Me.btnOpenReceiver.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(760, 607)
        Me.Controls.Add(Me.btnOpenReceiver)
        Me.Controls.Add(Me.btnConnectAsServer)
        Me.Controls.Add(Me.btnDisconnect)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnSetup)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtIPAddress)
        Me.Controls.Add(Me.btnClosePort)
        Me.Controls.Add(Me.btnOpenPort)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.Text = "Stethoscope Test"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOpenPort As System.Windows.Forms.Button
    Friend WithEvents btnClosePort As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtIPAddress As System.Windows.Forms.TextBox
    Friend WithEvents btnSetup As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents btnDisconnect As System.Windows.Forms.Button
    Friend WithEvents btnConnectAsServer As System.Windows.Forms.Button
    Friend WithEvents btnOpenReceiver As System.Windows.Forms.Button

End Class
