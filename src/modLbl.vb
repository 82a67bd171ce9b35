''' <summary>
''' Thin wrappers that clear, set, show or hide the main form's progress text label; any nonzero
''' visibility value shows it.
''' </summary>
Module modLbl

    Sub InitLbl()
        FrmMain.LblProgress.Text = ""
    End Sub

    Sub PutProgressBarMsg(ByVal strMsg As String)
        FrmMain.LblProgress.Text = strMsg
    End Sub

    Sub ControlVisibleProgressBarLabel(ByVal bVisible As Integer)
        FrmMain.LblProgress.Visible = CBool(bVisible)
    End Sub

End Module
