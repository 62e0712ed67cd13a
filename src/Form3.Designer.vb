<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form3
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
        Me.btnStartRecording = New System.Windows.Forms.Button()
        Me.btnStopRecording = New System.Windows.Forms.Button()
        Me.btnStartRecordingAndPreFilter = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cboMicrophones = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cboSpeakers = New System.Windows.Forms.ComboBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtWFChannels = New System.Windows.Forms.TextBox()
        Me.txtWFBitDepth = New System.Windows.Forms.TextBox()
        Me.txtWFSampleRate = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnStartRecording
        '
        Me.btnStartRecording.Location = New System.Drawing.Point(12, 245)
        Me.btnStartRecording.Name = "btnStartRecording"
        Me.btnStartRecording.Size = New System.Drawing.Size(118, 39)
        Me.btnStartRecording.TabIndex = 0
        Me.btnStartRecording.Text = "Start no filtering"
        Me.btnStartRecording.UseVisualStyleBackColor = True
        '
        'btnStopRecording
        '
        Me.btnStopRecording.Enabled = False
        Me.btnStopRecording.Location = New System.Drawing.Point(12, 290)
        Me.btnStopRecording.Name = "btnStopRecording"
        Me.btnStopRecording.Size = New System.Drawing.Size(260, 68)
        Me.btnStopRecording.TabIndex = 1
        Me.btnStopRecording.Text = "Stop"
        Me.btnStopRecording.UseVisualStyleBackColor = True
        '
        'btnStartRecordingAndPreFilter
        '
        Me.btnStartRecordingAndPreFilter.Location = New System.Drawing.Point(154, 245)
        Me.btnStartRecordingAndPreFilter.Name = "btnStartRecordingAndPreFilter"
        Me.btnStartRecordingAndPreFilter.Size = New System.Drawing.Size(118, 39)
        Me.btnStartRecordingAndPreFilter.TabIndex = 3
        Me.btnStartRecordingAndPreFilter.Text = "Start with filtering playback"
        Me.btnStartRecordingAndPreFilter.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cboMicrophones)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(260, 49)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Micrphone - Input"
        '
        'cboMicrophones
        '
        Me.cboMicrophones.FormattingEnabled = True
        Me.cboMicrophones.Location = New System.Drawing.Point(6, 19)
        Me.cboMicrophones.Name = "cboMicrophones"
        Me.cboMicrophones.Size = New System.Drawing.Size(248, 21)
        Me.cboMicrophones.TabIndex = 3
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cboSpeakers)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 67)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(260, 49)
        Me.GroupBox2.TabIndex = 5
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Speaker - Output"
        '
        'cboSpeakers
        '
        Me.cboSpeakers.FormattingEnabled = True
        Me.cboSpeakers.Location = New System.Drawing.Point(6, 19)
        Me.cboSpeakers.Name = "cboSpeakers"
        Me.cboSpeakers.Size = New System.Drawing.Size(248, 21)
        Me.cboSpeakers.TabIndex = 3
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.txtWFChannels)
        Me.GroupBox3.Controls.Add(Me.txtWFBitDepth)
        Me.GroupBox3.Controls.Add(Me.txtWFSampleRate)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 122)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(260, 100)
        Me.GroupBox3.TabIndex = 6
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Wave Format"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(72, 74)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(54, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Channels:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(72, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(54, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Bit Depth:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(55, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Sample Rate:"
        '
        'txtWFChannels
        '
        Me.txtWFChannels.Location = New System.Drawing.Point(132, 71)
        Me.txtWFChannels.Name = "txtWFChannels"
        Me.txtWFChannels.Size = New System.Drawing.Size(63, 20)
        Me.txtWFChannels.TabIndex = 2
        Me.txtWFChannels.Text = "1"
        '
        'txtWFBitDepth
        '
        Me.txtWFBitDepth.Location = New System.Drawing.Point(132, 45)
        Me.txtWFBitDepth.Name = "txtWFBitDepth"
        Me.txtWFBitDepth.Size = New System.Drawing.Size(63, 20)
        Me.txtWFBitDepth.TabIndex = 1
        Me.txtWFBitDepth.Text = "16"
        '
        'txtWFSampleRate
        '
        Me.txtWFSampleRate.Location = New System.Drawing.Point(132, 19)
        Me.txtWFSampleRate.Name = "txtWFSampleRate"
        Me.txtWFSampleRate.Size = New System.Drawing.Size(63, 20)
        Me.txtWFSampleRate.TabIndex = 0
        Me.txtWFSampleRate.Text = "4000"
        '
        'Form3
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(283, 370)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnStartRecordingAndPreFilter)
        Me.Controls.Add(Me.btnStopRecording)
        Me.Controls.Add(Me.btnStartRecording)
        Me.Name = "Form3"
        Me.Text = "SO Stethoscope Test"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnStartRecording As System.Windows.Forms.Button
    Friend WithEvents btnStopRecording As System.Windows.Forms.Button
    Friend WithEvents btnStartRecordingAndPreFilter As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cboMicrophones As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cboSpeakers As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents txtWFSampleRate As System.Windows.Forms.TextBox
    Friend WithEvents txtWFChannels As System.Windows.Forms.TextBox
    Friend WithEvents txtWFBitDepth As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
