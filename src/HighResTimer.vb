Public Class HighResTimer

    ' Imports the QueryPerformanceCounter() API function 
    Public Declare Function QueryPerformanceCounter Lib "Kernel32.dll" (ByRef count As Long) As Boolean

    ' Imports the QueryPerformanceFrequency() API function 
    Public Declare Function QueryPerformanceFrequency Lib "Kernel32.dll" (ByRef timerFrequency As Long) As Boolean

    ' Imports the timeBeginPeriod() API function 
    Public Declare Function timeBeginPeriod Lib "winmm.dll" (ByVal period As UInteger) As UInteger

    ' Imports the timeEndPeriod() API function 
    Public Declare Function timeEndPeriod Lib "winmm.dll" (ByVal period As UInteger) As UInteger

    Private isPerfCounterSupported As Boolean = False
    Private timerFrequency As Long = 0

    Public Sub New()

        ' Determine if the performance counter is supported and grab the counter frequency
        If QueryPerformanceFrequency(timerFrequency) = False OrElse timerFrequency = 1000 Then
            ' Without a usable performance counter the timer falls back to Environment.TickCount,
            ' which counts milliseconds, so Frequency is fixed at 1000 to keep the conversion
            ' right.
            timerFrequency = 1000
        Else
            isPerfCounterSupported = True
        End If


    End Sub

    Public ReadOnly Property Frequency As Long
        Get
            Return timerFrequency
        End Get
    End Property

    '
    ' Return a timestamp value
    '
    Public ReadOnly Property Value As Long

        Get

            Dim counterValue As Long = 0

            If isPerfCounterSupported Then

                QueryPerformanceCounter(counterValue)
                Return counterValue

            Else

                Return Environment.TickCount

            End If

        End Get

    End Property

    Public Sub Test()

        Dim timer As HighResTimer = New HighResTimer()
        Dim startTicks As Long = timer.Value

        ' Do some work or operation of interest here 
        Dim x As Integer
        For x = 0 To 9999
            ' The two steps cancel, so the loop still runs 10000 times.
            x += 1
            x -= 1
        Next

        Dim endTicks As Long = timer.Value
        Dim deltaTicks As Long = endTicks - startTicks
        ' Ticks times 10000 over ticks per second gives tenths of a millisecond. For example,
        ' 30000 ticks at 10,000,000 Hz gives 30, or 3.0 ms. The / yields a Double, which is
        ' rounded when assigned to Long.
        Dim timeSpent As Long = deltaTicks * 10000 / timer.Frequency
        Dim message As String = "Time Spent in operation (tenths of ms) " & timeSpent.ToString() & Chr(10) & "Counter Value At Start: " & startTicks.ToString() & Chr(10) & "Counter Value At End : " & endTicks.ToString() & Chr(10) & "Counter Frequency : " & timer.Frequency.ToString()
        MessageBox.Show(message)
    End Sub
End Class
