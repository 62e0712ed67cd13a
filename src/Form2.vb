' Loops a recorded sound file through an adjustable filter chain to the first audio output device.
' At load the file is read into memory, a buffered provider of that size is wrapped by the filter,
' and the filter's tweak window is shown. A background worker starts playback of the filter
' output, then every 700 ms adds the whole file again once the buffer is empty.
Imports NAudio.Wave
Imports System.ComponentModel

Public Class Form2
    Private waveOut As New WaveOut()
    ''' <summary>
    ''' 4000 samples per second at 16-bit mono is 8000 bytes per second.
    ''' </summary>
    Private waveFormat As WaveFormat = New WaveFormat(4000, 16, 1)

    Private bufferedWaveProvider As BufferedWaveProvider
    Private filters As SoWavFilter.SoWavFilter
    Private soundBytes() As Byte

    Private WithEvents ContinuousPlay As New BackgroundWorker


    'TESTER FORM TO TEST VARIOUS SUBROUTINES

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim appConfig As SoConfigFile.ConfigFile = SoConfigFile.ConfigFile.Instance
        appConfig.LoadCommon("Second Opinion", "config.xml", True, Nothing)

        InitSOAudio()
        ContinuousPlay.RunWorkerAsync()
    End Sub


    Private Sub InitSOAudio()
        waveOut.DeviceNumber = 0
        bufferedWaveProvider = New BufferedWaveProvider(waveFormat)
        bufferedWaveProvider.DiscardOnBufferOverflow = True
        bufferedWaveProvider.ReadFully = False

        bufferedWaveProvider = New BufferedWaveProvider(waveFormat)

        soundBytes = System.IO.File.ReadAllBytes("C:\Users\testuser\Desktop\temp\heartSounds.bin")

        ' The buffer holds exactly one copy of the file; a 16000-byte file would be 2 seconds of
        ' audio.
        bufferedWaveProvider.BufferLength = soundBytes.Length

        filters = New SoWavFilter.SoWavFilter(bufferedWaveProvider.ToSampleProvider)
        Dim tweakWindow As Form = filters.InitFilterTweakWindow
        tweakWindow.Show()

    End Sub

    Private Sub ContinuousPlay_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles ContinuousPlay.DoWork

        ' The filter is the output's source, so changes made in the tweak window affect what is
        ' heard.
        waveOut.Init(filters, False)
        waveOut.Play()
        While True

            ' The file is added only once the buffer is empty, so copies never overlap and each
            ' loop starts from the beginning.
            If bufferedWaveProvider.BufferedBytes <= 0 Then
                bufferedWaveProvider.AddSamples(soundBytes, 0, soundBytes.Length)
            End If
            System.Threading.Thread.Sleep(700)

        End While

    End Sub


End Class
