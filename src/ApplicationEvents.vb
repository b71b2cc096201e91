Namespace My
    Partial Friend Class MyApplication
        ' Form1's default instance is the main form, so the window on screen is the Form1 the modules use.
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Y20230217vb_picture_viewer.Form1
        End Sub
    End Class
End Namespace
