Imports System.Threading

Public Class HighResTimerTests

    <Fact>
    Sub ValueAdvancesByFrequencyTicksASecond()
        Dim timer As New HighResTimer()
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Dim startTicks As Long = timer.Value
        Thread.Sleep(200)
        ' Ticks gained divided by Frequency gives seconds; against a Stopwatch over the same 200
        ' ms sleep, the ratio must lie between 0.8 and 1.25.
        Dim seconds As Double = (timer.Value - startTicks) / timer.Frequency
        watch.Stop()
        Dim ratio As Double = seconds / watch.Elapsed.TotalSeconds
        Assert.InRange(ratio, 0.8, 1.25)
    End Sub

End Class
