Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.RMU_01_Updater_for_User.FrmMain
        End Sub
    End Class
End Namespace
