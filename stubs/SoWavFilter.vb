' Stand-in for the SoWavFilter library, which is not to be had: a low-pass filter that keeps the
' heart-sound band, built on NAudio's BiQuadFilter, and a window to tune it while it plays.
Imports System.Drawing
Imports System.Windows.Forms
Imports NAudio.Dsp
Imports NAudio.Wave

Namespace SoWavFilter

    Public Class SoWavFilter
        Implements ISampleProvider

        Private Const FILTER_Q As Single = 0.7071F

        Private ReadOnly _Source As ISampleProvider
        Private ReadOnly _Filters() As BiQuadFilter
        Private _CutoffFrequency As Single = 200.0F

        Public Sub New(ByVal source As ISampleProvider)
            _Source = source
            ReDim _Filters(source.WaveFormat.Channels - 1)
            For channel As Integer = 0 To _Filters.Length - 1
                _Filters(channel) = BiQuadFilter.LowPassFilter(source.WaveFormat.SampleRate, _CutoffFrequency, FILTER_Q)
            Next
        End Sub

        Public ReadOnly Property WaveFormat As WaveFormat Implements ISampleProvider.WaveFormat
            Get
                Return _Source.WaveFormat
            End Get
        End Property

        ''' <summary>
        ''' The low-pass cutoff in Hz; setting it retunes the filters in place.
        ''' </summary>
        Public Property CutoffFrequency As Single
            Get
                Return _CutoffFrequency
            End Get
            Set(ByVal value As Single)
                _CutoffFrequency = value
                For Each channelFilter As BiQuadFilter In _Filters
                    channelFilter.SetLowPassFilter(WaveFormat.SampleRate, value, FILTER_Q)
                Next
            End Set
        End Property

        Public Function Read(ByVal buffer() As Single, ByVal offset As Integer, ByVal count As Integer) As Integer Implements ISampleProvider.Read
            Dim samplesRead As Integer = _Source.Read(buffer, offset, count)
            For n As Integer = 0 To samplesRead - 1
                buffer(offset + n) = _Filters(n Mod _Filters.Length).Transform(buffer(offset + n))
            Next
            Return samplesRead
        End Function

        ''' <summary>
        ''' A window whose TrackBar sets the cutoff while the sound plays.
        ''' </summary>
        Public Function InitFilterTweakWindow() As Form
            Dim window As New Form With {.Text = "Filter", .FormBorderStyle = FormBorderStyle.FixedToolWindow, .ClientSize = New Size(300, 80)}
            Dim label As New Label With {.Location = New Point(12, 52), .AutoSize = True, .Text = "Low-pass cutoff: " & _CutoffFrequency & " Hz"}
            Dim cutoff As New TrackBar With {.Location = New Point(12, 8), .Width = 276, .Minimum = 20, .Maximum = 1000, .TickFrequency = 50,
                                             .Value = CInt(_CutoffFrequency)}
            AddHandler cutoff.ValueChanged, Sub()
                                                CutoffFrequency = cutoff.Value
                                                label.Text = "Low-pass cutoff: " & cutoff.Value & " Hz"
                                            End Sub
            window.Controls.AddRange({cutoff, label})
            Return window
        End Function

    End Class

End Namespace
