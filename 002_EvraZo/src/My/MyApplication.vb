Namespace My
    Partial Friend Class MyApplication
        ''' <summary>
        ''' The application framework calls this at startup to choose the main form.
        ''' </summary>
        Protected Overrides Sub OnCreateMainForm()
            ' Naming the form class here yields its default instance.
            Me.MainForm = Global.EvraZo.ManageINI
        End Sub
    End Class
End Namespace
