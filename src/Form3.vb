' Plays live microphone audio through a chosen speaker using NAudio, either directly or through
' SoWavFilter. Device lists are filled at load. Each start handler builds a WaveInEvent in the
' format typed into the three text boxes and appends captured bytes to a BufferedWaveProvider. A
' WaveOutEvent reads from that buffer. The filtered path reads bufferedWaveProvider2 through the
' filter and starts playback only once enough audio is buffered. Stopping ends capture first, then
' disposes playback under waveOutDeviceLock; Started and Stopped toggle the controls so only one
' session runs at a time.
Imports NAudio.Wave
Imports SoWavFilter

Public Class Form3

#Region "Declarations"

    Private waveInDevice As WaveInEvent
    Private waveOutDevice As WaveOutEvent
    ''' <summary>
    ''' Held while the capture callback uses waveOutDevice and while Stop clears it, since stopping
    ''' the recording does not wait for a callback that is already running.
    ''' </summary>
    Private ReadOnly waveOutDeviceLock As New Object
    Private bufferedWaveProvider As BufferedWaveProvider

    ''' <summary>
    ''' Capture buffer for the filtered path: SoWavFilter reads it as samples, and playback waits
    ''' until it holds enough bytes.
    ''' </summary>
    Private bufferedWaveProvider2 As BufferedWaveProvider
    ''' <summary>
    ''' Tweak window returned by the filter; Stopped closes it and clears the reference.
    ''' </summary>
    Private frmSOFilterTweak As Form

#End Region

#Region "Form Events"

    Private Sub Form3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FillSpeakers()
        FillMicrophones()
    End Sub

#End Region

#Region "Device fills"

    Public Sub FillSpeakers()
        ' Item n matches device n, so SelectedIndex can later be used directly as DeviceNumber;
        ' the list must stay in device order.
        For n As Integer = 0 To WaveOut.DeviceCount - 1
            Dim cap As WaveOutCapabilities = WaveOut.GetCapabilities(n)
            cboSpeakers.Items.Add(cap.ProductName)
        Next
        If (cboSpeakers.Items.Count > 0) Then
            cboSpeakers.SelectedIndex = 0
        Else
            MessageBox.Show("There are no audio output devices found.")
        End If
    End Sub

    Private Sub FillMicrophones()
        ' Same index-to-device mapping as the speaker list, relied on when capture starts.
        For n As Integer = 0 To WaveIn.DeviceCount - 1
            Dim cap As WaveInCapabilities = WaveIn.GetCapabilities(n)
            cboMicrophones.Items.Add(cap.ProductName)
        Next
        If (cboMicrophones.Items.Count > 0) Then
            cboMicrophones.SelectedIndex = 0
        Else
            MessageBox.Show("There are no audio input devices found.")
        End If
    End Sub

#End Region

#Region "Start / stop recording"

    ''' <summary>
    ''' Capture callback for the plain path; only the first BytesRecorded bytes of e.Buffer hold new
    ''' audio, so only those are appended.
    ''' </summary>
    Private Sub OnDataAvailable(ByVal sender As Object, ByVal e As WaveInEventArgs)
        If (bufferedWaveProvider IsNot Nothing) Then
            bufferedWaveProvider.AddSamples(e.Buffer, 0, e.BytesRecorded)
        End If
    End Sub

    Private Sub btnStartRecording_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartRecording.Click
        Try
            If cboMicrophones.SelectedIndex = -1 Then
                MessageBox.Show("Please select a microphone.")
            Else
                waveInDevice = New WaveInEvent()
                waveInDevice.DeviceNumber = cboMicrophones.SelectedIndex
                ' Integer.Parse throws on text that is not a number, which lands in the Catch
                ' below. For example, 44100, 16 and 1 give 16-bit mono at 44.1 kHz.
                waveInDevice.WaveFormat = New WaveFormat(Integer.Parse(txtWFSampleRate.Text), Integer.Parse(txtWFBitDepth.Text), Integer.Parse(txtWFChannels.Text))

                bufferedWaveProvider = New BufferedWaveProvider(waveInDevice.WaveFormat)
                ' When playback falls behind, incoming bytes are dropped instead of AddSamples
                ' throwing on a full buffer.
                bufferedWaveProvider.DiscardOnBufferOverflow = True

                waveOutDevice = New WaveOutEvent()
                waveOutDevice.DeviceNumber = cboSpeakers.SelectedIndex
                ' Playback starts before capture, so it reads silence from the empty buffer until
                ' the first block arrives.
                waveOutDevice.Init(bufferedWaveProvider)
                waveOutDevice.Play()

                ' The handler is attached before StartRecording so that no early block is missed.
                AddHandler waveInDevice.DataAvailable, AddressOf OnDataAvailable
                waveInDevice.StartRecording()
                Started()
            End If
        Catch ex As Exception
            ' Reuses the stop handler to dispose whatever was already created and re-enable the
            ' controls before the error is shown.
            btnStopRecording_Click(sender, e)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Locks the format fields and both start buttons while devices exist, so a second session
    ''' cannot overwrite waveInDevice or waveOutDevice.
    ''' </summary>
    Private Sub Started()
        cboMicrophones.Enabled = False
        cboSpeakers.Enabled = False
        txtWFBitDepth.Enabled = False
        txtWFChannels.Enabled = False
        txtWFSampleRate.Enabled = False
        btnStartRecording.Enabled = False
        btnStartRecordingAndPreFilter.Enabled = False
        btnStopRecording.Enabled = True
    End Sub

    Private Sub Stopped()
        cboMicrophones.Enabled = True
        cboSpeakers.Enabled = True
        txtWFBitDepth.Enabled = True
        txtWFChannels.Enabled = True
        txtWFSampleRate.Enabled = True
        btnStartRecording.Enabled = True
        btnStartRecordingAndPreFilter.Enabled = True
        btnStopRecording.Enabled = False

        If frmSOFilterTweak IsNot Nothing Then
            frmSOFilterTweak.Close()
            frmSOFilterTweak = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Capture is stopped first so no new blocks arrive while the output device is being torn down.
    ''' </summary>
    Private Sub btnStopRecording_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStopRecording.Click
        If waveInDevice IsNot Nothing Then
            waveInDevice.StopRecording()
            waveInDevice.Dispose()
            waveInDevice = Nothing
        End If

        SyncLock waveOutDeviceLock
            If waveOutDevice IsNot Nothing Then
                waveOutDevice.Stop()
                waveOutDevice.Dispose()
                waveOutDevice = Nothing
            End If
        End SyncLock

        Stopped()
    End Sub


    Private Sub OnDataAvailableWithFilter(ByVal sender As Object, ByVal e As WaveInEventArgs)

        If (bufferedWaveProvider2 IsNot Nothing) Then
            bufferedWaveProvider2.AddSamples(e.Buffer, 0, e.BytesRecorded)

            ' The threshold is half the sample-rate number, in bytes. At 44100 this is 22050
            ' bytes, which is 11025 16-bit mono samples, or a quarter second.
            If (bufferedWaveProvider2.BufferedBytes >= Integer.Parse(txtWFSampleRate.Text) / 2) Then
                ' Later callbacks find it already playing and do not call Play again. A callback
                ' still running after Stop finds the device cleared.
                SyncLock waveOutDeviceLock
                    If waveOutDevice IsNot Nothing AndAlso waveOutDevice.PlaybackState <> PlaybackState.Playing Then
                        waveOutDevice.Play()
                    End If
                End SyncLock
            End If
        End If

    End Sub


    Private Sub btnStartRecordingAndPreFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartRecordingAndPreFilter.Click
        Try
            If cboMicrophones.SelectedIndex = -1 Then
                MessageBox.Show("Please select a microphone.")
            Else
                waveInDevice = New WaveInEvent()
                waveInDevice.DeviceNumber = cboMicrophones.SelectedIndex
                waveInDevice.WaveFormat = New WaveFormat(Integer.Parse(txtWFSampleRate.Text), Integer.Parse(txtWFBitDepth.Text), Integer.Parse(txtWFChannels.Text))

                bufferedWaveProvider = New BufferedWaveProvider(waveInDevice.WaveFormat)
                bufferedWaveProvider.DiscardOnBufferOverflow = True

                ' If an output device is still present, the existing playback chain is kept and
                ' only the capture side is rebuilt.
                If (waveOutDevice Is Nothing) Then
                    bufferedWaveProvider2 = New BufferedWaveProvider(waveInDevice.WaveFormat)
                    bufferedWaveProvider2.DiscardOnBufferOverflow = True

                    waveOutDevice = New WaveOutEvent()
                    waveOutDevice.DeviceNumber = cboSpeakers.SelectedIndex

                    ' ToSampleProvider exposes the buffered bytes as samples so the filter can
                    ' process them before output.
                    Dim so_filter As SoWavFilter.SoWavFilter = New SoWavFilter.SoWavFilter(bufferedWaveProvider2.ToSampleProvider())
                    frmSOFilterTweak = so_filter.InitFilterTweakWindow()
                    frmSOFilterTweak.Show()

                    ' Init without Play: OnDataAvailableWithFilter starts playback once the buffer
                    ' reaches its threshold.
                    waveOutDevice.Init(so_filter)

                End If

                AddHandler waveInDevice.DataAvailable, AddressOf OnDataAvailableWithFilter
                waveInDevice.StartRecording()
                Started()
            End If
        Catch ex As Exception
            ' As in the plain start handler, failures are cleaned up through the stop handler
            ' before the message is shown.
            btnStopRecording_Click(sender, e)
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

#End Region

End Class
