Namespace My
    ''' <summary>
    ''' The start: the application framework shows frmMain. A form named as the start object would
    ''' get a Main of its own, which hides the module Main that frmMain calls.
    ''' </summary>
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Editor.frmMain
        End Sub
    End Class
End Namespace
