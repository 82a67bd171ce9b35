''' <summary>
''' Main window whose load, timer, menu and button events only forward to the mod* modules, which
''' hold the logic and reach back into this form's controls directly. On load it closes at once when
''' modSub.PrevInstance reports another copy; otherwise it prepares the text boxes, progress bar,
''' labels, menu and timer.
''' </summary>
Public Class FrmMain

    Private Sub FrmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If modSub.PrevInstance() = True Then
            ' Exit Sub skips every Init call, so a copy that is closing touches none of the
            ' controls.
            Me.Close()
            Exit Sub
        End If

        modSub.InitForm()
        modTextBox.InitTextBox()
        modProgressBar.InitProgressBar()
        modLbl.InitLbl()
        modToolStrip.InitToolStrip()
        modTimer.InitTimer()
    End Sub

    Private Sub TimWait_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimWait.Tick
        modTimer.JobTimer()
    End Sub

    Private Sub GUIVersionToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GUIVersionToolStripMenuItem.Click
        modToolStrip.Tl_Gui_Version_Job()
    End Sub

    Private Sub AplVersionToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AplVersionToolStripMenuItem.Click
        modToolStrip.Tl_Apl_Version_Job()
    End Sub

    Private Sub ReturnToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ReturnToolStripMenuItem.Click
        modToolStrip.Tl_Return_Job()
    End Sub

    Private Sub BtnUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnUpdate.Click
        modBtn.Btn_Update_Job()
    End Sub

    Private Sub BtnExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnExit.Click
        Me.Close()
    End Sub

End Class
