Namespace My

    ' The start: Form1 is the main form, or Form2 or Form3 when the first argument names it.
    ' Not single-instance, so two copies of Form1 can run side by side on one machine.
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Select Case If(Me.CommandLineArgs.Count > 0, Me.CommandLineArgs(0), "")
                Case "Form2"
                    Me.MainForm = Global.SoStethTest.Form2
                Case "Form3"
                    Me.MainForm = Global.SoStethTest.Form3
                Case Else
                    Me.MainForm = Global.SoStethTest.Form1
            End Select
        End Sub

    End Class

End Namespace
