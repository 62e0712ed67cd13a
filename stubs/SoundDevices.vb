' Stand-in for NAudio.WinMM's WaveOut, WaveOutEvent, WaveIn and WaveInEvent, which wrap winmm.dll,
' a Windows DLL. The sound card is a device: its one speaker appends what it plays to speaker.wav
' and its one microphone records microphone.raw, both in the working folder.
Imports System.IO
Imports System.Threading

Namespace NAudio.Wave

    Public Structure WaveOutCapabilities
        Public ProductName As String
    End Structure

    Public Structure WaveInCapabilities
        Public ProductName As String
    End Structure

    ''' <summary>
    ''' Plays in real time: about every 100 ms one 100 ms buffer is taken from the provider and
    ''' written to speaker.wav, until the provider returns 0 or Stop is called.
    ''' </summary>
    Public Class WaveOutEvent
        Implements IWavePlayer

        Public Const SPEAKER_FILE As String = "speaker.wav"

        Private _Provider As IWaveProvider
        Private _Thread As Thread
        Private _State As PlaybackState = PlaybackState.Stopped

        ''' <summary>
        ''' DeviceNumber is stored but never used here; every instance writes the same speaker.wav.
        ''' </summary>
        Public Property DeviceNumber As Integer

        ''' <summary>
        ''' Volume is stored but never applied to the samples written, unlike NAudio, where it sets
        ''' the output level.
        ''' </summary>
        Public Property Volume As Single = 1.0F Implements IWavePlayer.Volume

        ''' <summary>
        ''' This stub never raises PlaybackStopped, not when the provider returns 0 and not on Stop,
        ''' while NAudio raises it when playback ends.
        ''' </summary>
        Public Event PlaybackStopped As EventHandler(Of StoppedEventArgs) Implements IWavePlayer.PlaybackStopped

        Public Sub Init(ByVal waveProvider As IWaveProvider) Implements IWavePlayer.Init
            _Provider = waveProvider
        End Sub

        Public ReadOnly Property OutputWaveFormat As WaveFormat Implements IWavePlayer.OutputWaveFormat
            Get
                Return _Provider.WaveFormat
            End Get
        End Property

        Public ReadOnly Property PlaybackState As PlaybackState Implements IWavePlayer.PlaybackState
            Get
                Return _State
            End Get
        End Property

        Public Sub Play() Implements IWavePlayer.Play
            _State = PlaybackState.Playing
            If _Thread Is Nothing OrElse Not _Thread.IsAlive Then
                _Thread = New Thread(AddressOf PlayLoop) With {.IsBackground = True, .Name = "Speaker"}
                _Thread.Start()
            End If
        End Sub

        Public Sub Pause() Implements IWavePlayer.Pause
            If _State = PlaybackState.Playing Then _State = PlaybackState.Paused
        End Sub

        Public Sub [Stop]() Implements IWavePlayer.Stop
            _State = PlaybackState.Stopped
            Dim t As Thread = _Thread
            If t IsNot Nothing AndAlso t IsNot Thread.CurrentThread Then t.Join()
            _Thread = Nothing
        End Sub

        Private Sub PlayLoop()
            Dim format As WaveFormat = _Provider.WaveFormat
            Dim buffer(format.ConvertLatencyToByteSize(100) - 1) As Byte
            Dim clock As Stopwatch = Stopwatch.StartNew()
            Dim ticks As Long = 0
            Using writer As New WaveFileWriter(New FileStream(SPEAKER_FILE, FileMode.Create, FileAccess.Write, FileShare.ReadWrite), format)
                While _State <> PlaybackState.Stopped
                    If _State = PlaybackState.Playing Then
                        Dim count As Integer = _Provider.Read(buffer, 0, buffer.Length)
                        If count = 0 Then Exit While
                        writer.Write(buffer, 0, count)
                        writer.Flush()
                    End If
                    ticks += 1
                    Thread.Sleep(CInt(Math.Max(0, ticks * 100 - clock.ElapsedMilliseconds)))
                End While
            End Using
            _State = PlaybackState.Stopped
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
        End Sub

    End Class

    Public Class WaveOut
        Inherits WaveOutEvent

        Public Shared ReadOnly Property DeviceCount As Integer
            Get
                ' Always one device in this stub, unlike NAudio, which asks winmm how many there
                ' are.
                Return 1
            End Get
        End Property

        Public Shared Function GetCapabilities(ByVal devNumber As Integer) As WaveOutCapabilities
            Return New WaveOutCapabilities With {.ProductName = "Stand-in speaker (" & SPEAKER_FILE & ")"}
        End Function

    End Class

    Public Class WaveIn

        Public Shared ReadOnly Property DeviceCount As Integer
            Get
                Return 1
            End Get
        End Property

        Public Shared Function GetCapabilities(ByVal devNumber As Integer) As WaveInCapabilities
            Return New WaveInCapabilities With {.ProductName = "Stand-in microphone (" & WaveInEvent.MICROPHONE_FILE & ")"}
        End Function

    End Class

    ''' <summary>
    ''' Records microphone.raw, raw PCM in WaveFormat: about every 100 ms DataAvailable brings its
    ''' next 100 ms, starting over at the file's end.
    ''' </summary>
    Public Class WaveInEvent
        Implements IWaveIn

        Public Const MICROPHONE_FILE As String = "microphone.raw"

        Private _File As FileStream
        Private _Thread As Thread
        Private _Recording As Boolean

        Public Property DeviceNumber As Integer

        Public Property WaveFormat As WaveFormat = New WaveFormat(8000, 16, 1) Implements IWaveIn.WaveFormat

        Public Event DataAvailable As EventHandler(Of WaveInEventArgs) Implements IWaveIn.DataAvailable

        ''' <summary>
        ''' Never raised in this stub; NAudio raises RecordingStopped once recording has ended.
        ''' </summary>
        Public Event RecordingStopped As EventHandler(Of StoppedEventArgs) Implements IWaveIn.RecordingStopped

        Public Sub StartRecording() Implements IWaveIn.StartRecording
            _File = File.OpenRead(MICROPHONE_FILE)
            _Recording = True
            _Thread = New Thread(AddressOf RecordLoop) With {.IsBackground = True, .Name = "Microphone"}
            _Thread.Start()
        End Sub

        Private Sub RecordLoop()
            Dim buffer(WaveFormat.ConvertLatencyToByteSize(100) - 1) As Byte
            Dim clock As Stopwatch = Stopwatch.StartNew()
            Dim ticks As Long = 0
            While _Recording
                Dim count As Integer = _File.Read(buffer, 0, buffer.Length)
                If count < buffer.Length Then
                    _File.Position = 0
                    count += _File.Read(buffer, count, buffer.Length - count)
                End If
                RaiseEvent DataAvailable(Me, New WaveInEventArgs(buffer, count))
                ticks += 1
                Thread.Sleep(CInt(Math.Max(0, ticks * 100 - clock.ElapsedMilliseconds)))
            End While
        End Sub

        ''' <summary>
        ''' Returns once the recording thread has ended, so no DataAvailable follows.
        ''' </summary>
        Public Sub StopRecording() Implements IWaveIn.StopRecording
            _Recording = False
            Dim t As Thread = _Thread
            If t IsNot Nothing AndAlso t IsNot Thread.CurrentThread Then t.Join()
            _Thread = Nothing
            If _File IsNot Nothing Then
                _File.Dispose()
                _File = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            StopRecording()
        End Sub

    End Class

End Namespace
