Imports System.IO
Imports NAudio.Wave

Public Class SoundTests

    ''' <summary>
    ''' Two seconds of a 16-bit tone at 4000 Hz, the fields' format.
    ''' </summary>
    Private Shared Function Tone(ByVal frequency As Double) As Short()
        ' 8000 samples at 4000 Hz last two seconds, and amplitude 8000 is about 0.244 of full
        ' scale once read as floats divided by 32768.
        Return Enumerable.Range(0, 8000).Select(Function(n) CShort(8000 * Math.Sin(2 * Math.PI * frequency * n / 4000))).ToArray()
    End Function

    Private Shared Sub WriteSamples(ByVal fileName As String, ByVal samples As Short())
        ' BitConverter gives each Short's two bytes in the machine's byte order, one after
        ' another, as raw 16-bit PCM.
        File.WriteAllBytes(fileName, samples.SelectMany(Function(s) BitConverter.GetBytes(s)).ToArray())
    End Sub

    Private Shared Function SpeakerSamples() As Single()
        ' The wav is read into memory first, since the speaker thread opens the file with
        ' FileShare.ReadWrite and may still be writing it.
        Using reader As New WaveFileReader(New MemoryStream(ReadShared("speaker.wav")))
            Dim samples As New List(Of Single)
            Dim provider As ISampleProvider = reader.ToSampleProvider()
            Dim buffer(4095) As Single
            Dim count As Integer = provider.Read(buffer, 0, buffer.Length)
            While count > 0
                samples.AddRange(buffer.Take(count))
                count = provider.Read(buffer, 0, buffer.Length)
            End While
            Return samples.ToArray()
        End Using
    End Function

    Private Shared Function Rms(ByVal samples As Single()) As Double
        ' Root mean square: the mean of the squared samples, then its square root; a sine of
        ' amplitude A gives about A divided by the square root of 2.
        Return Math.Sqrt(samples.Average(Function(s) CDbl(s) * s))
    End Function

    <Fact>
    Sub Form3ListsTheDevices()
        Using form As New Form3
            form.Show()
            Assert.Equal(WaveOut.GetCapabilities(0).ProductName, form.cboSpeakers.Text)
            Assert.Equal(WaveIn.GetCapabilities(0).ProductName, form.cboMicrophones.Text)
        End Using
    End Sub

    <Fact>
    Sub Form3PlaysTheMicrophoneUnfilteredThenStopUnlocksTheFields()
        NewWorkFolder()
        ' Values 1 to 2000 contain no zero, so the zeros dropped below can't come from the
        ' recording; 2000 samples at 4000 Hz last half a second, less than the 900 ms pumped.
        Dim recorded As Short() = Enumerable.Range(1, 2000).Select(Function(n) CShort(n)).ToArray()
        WriteSamples(WaveInEvent.MICROPHONE_FILE, recorded)
        Using form As New Form3
            form.Show()
            form.btnStartRecording.PerformClick()
            Assert.False(form.txtWFSampleRate.Enabled)
            PumpFor(900)
            form.btnStopRecording.PerformClick()

            Assert.True(form.txtWFSampleRate.Enabled)
            Assert.True(form.btnStartRecording.Enabled)
            Assert.False(form.btnStopRecording.Enabled)
        End Using
        Using reader As New WaveFileReader("speaker.wav")
            Assert.Equal(New WaveFormat(4000, 16, 1), reader.WaveFormat)
        End Using
        ' Each float sample is a 16-bit value divided by 32768, so multiplying by 32768 and
        ' rounding recovers the value exactly.
        Dim played As Short() = SpeakerSamples().Select(Function(s) CShort(Math.Round(s * 32768))).Where(Function(s) s <> 0).ToArray()
        Assert.True(played.Length >= recorded.Length)
        Assert.Equal(recorded, played.Take(recorded.Length))
    End Sub

    <Fact>
    Sub Form3FilteredPlaybackKeepsTheHeartSoundBandAndStopClosesTheTweakWindow()
        NewWorkFolder()
        Dim output As New Dictionary(Of Double, Double)
        ' 50 Hz lies below the filter's 200 Hz default cutoff and 1500 Hz well above it; each tone
        ' is played through a fresh form.
        For Each frequency As Double In {50.0, 1500.0}
            WriteSamples(WaveInEvent.MICROPHONE_FILE, Tone(frequency))
            Using form As New Form3
                form.Show()
                Dim formsBefore As Integer = Application.OpenForms.Count
                form.btnStartRecordingAndPreFilter.PerformClick()
                ' Filtered playback must open exactly one extra form, the tweak window, and Stop
                ' must close it again.
                Assert.Equal(formsBefore + 1, Application.OpenForms.Count)
                PumpFor(1200)
                form.btnStopRecording.PerformClick()
                Assert.Equal(formsBefore, Application.OpenForms.Count)
            End Using
            output(frequency) = Rms(SpeakerSamples())
        Next
        ' A passed tone of amplitude 0.244 gives an RMS near 0.17, so 0.05 leaves room for silence
        ' and settling, while 1500 Hz must fall under a tenth of the 50 Hz result.
        Assert.True(output(50.0) > 0.05)
        Assert.True(output(1500.0) < output(50.0) / 10)
    End Sub

    <Fact>
    Sub Form3FieldThatIsNotANumberShowsAnErrorAndStartsNothing()
        NewWorkFolder()
        Using form As New Form3
            form.Show()
            ' A field that isn't a number must show a message box and leave the start and stop
            ' buttons as they were.
            form.txtWFBitDepth.Text = "sixteen"
            Dim dialogShown As Boolean = AnswerDialog(Sub() form.btnStartRecording.PerformClick(),
                                                      Function(open) open.GetType().DeclaringType Is GetType(MessageBox),
                                                      Sub(dialog) dialog.Close())

            Assert.True(dialogShown)
            Assert.True(form.btnStartRecording.Enabled)
            Assert.False(form.btnStopRecording.Enabled)
        End Using
        ' Nothing was played, so the fresh work folder holds no speaker.wav.
        Assert.False(File.Exists("speaker.wav"))
    End Sub

    <Fact>
    Sub Form2PlaysTheFilteredRecordingOnDeviceZero()
        NewWorkFolder()
        ' The test expects Form2 to play from this file; the 50 Hz tone lies inside the filter's
        ' pass band.
        WriteSamples("C:\Users\testuser\Desktop\temp\heartSounds.bin", Tone(50.0))
        Dim form As New Form2
        form.Show()
        Assert.True(Pump(Function() File.Exists("speaker.wav") AndAlso SpeakerSamples().Length >= 4000))
        Using reader As New WaveFileReader(New MemoryStream(ReadShared("speaker.wav")))
            Assert.Equal(4000, reader.WaveFormat.SampleRate)
        End Using
        ' The first 4000 samples, one second at 4000 Hz, must peak near the tone's 0.244
        ' amplitude; the range allows for the filter's gain and settling.
        Assert.InRange(SpeakerSamples().Take(4000).Max(), 0.15, 0.35)
        form.Close()
    End Sub

End Class
