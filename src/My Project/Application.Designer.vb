Namespace My

    ''' <summary>
    ''' The start: Main is the main form, and the program ends when it closes.
    ''' </summary>
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Clueless.Main
        End Sub
    End Class

End Namespace
