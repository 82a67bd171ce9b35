''' <summary>
''' Wraps the main form's update progress bar: hides it at start, toggles its visibility and sets
''' its value. Style codes 1, 2 and 3 map to Blocks, Continuous and Marquee; any other code leaves
''' the style unchanged.
''' </summary>
Module modProgressBar

    Sub InitProgressBar()
        'ProgressBar初期化プログラム
        FrmMain.PrgBarUpdate.Visible = False
    End Sub

    Sub ControlVisibleProgressBar(ByVal bVisible As Boolean)
        FrmMain.PrgBarUpdate.Visible = bVisible
    End Sub

    Sub SetProgressBarValue(ByVal val As Integer)
        FrmMain.PrgBarUpdate.Value = val
    End Sub

    Sub ControlBarStyleProgressBar(ByVal style As Integer)
        Select Case style
            Case 1
                FrmMain.PrgBarUpdate.Style = ProgressBarStyle.Blocks
            Case 2
                FrmMain.PrgBarUpdate.Style = ProgressBarStyle.Continuous
            Case 3
                FrmMain.PrgBarUpdate.Style = ProgressBarStyle.Marquee
        End Select
    End Sub

End Module
