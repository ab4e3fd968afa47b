Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Norverio.LicenseManager.frmMain
        End Sub
    End Class
End Namespace
