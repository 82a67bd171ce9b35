''' <summary>
''' Fills the masked box with a default fixed-width address, and locks or unlocks it.
''' </summary>
Module modTextBox
    Sub InitTextBox()
        FrmMain.MaskedTxtIp.Text = "192.168.000.002"
    End Sub

    Sub ControlReadOnlyTextBox(ByVal bIp As Boolean)
        FrmMain.MaskedTxtIp.ReadOnly = bIp
    End Sub


End Module
