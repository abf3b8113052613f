Namespace My
    ' The application framework's start: Form1 is the main window, so My.Forms.Form1 is the one the user sees.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.JK_Import_KB_z_Symfonia.Form1
        End Sub
    End Class
End Namespace
