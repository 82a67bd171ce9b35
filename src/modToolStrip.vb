''' <summary>
''' Handles the version menu items and the return step. The GUI item shows the about message. The
''' application item locks the address box, buttons and menu, connects to the typed address, checks
''' the target type, reads its version and then unlocks the controls before showing a result or
''' error message. Tl_Return_Job reboots through modBtn and restores the buttons and progress
''' display, showing the update error message if the reboot fails.
''' </summary>
Module modToolStrip
    Sub InitToolStrip()
        FrmMain.GUIVersionToolStripMenuItem.Enabled = True
        FrmMain.AplVersionToolStripMenuItem.Enabled = True
    End Sub

    Sub ControlEnabledToolStripMenu(ByVal bGuiVer As Boolean, ByVal bAplVer As Boolean)
        FrmMain.GUIVersionToolStripMenuItem.Enabled = bGuiVer
        FrmMain.AplVersionToolStripMenuItem.Enabled = bAplVer
    End Sub

    Sub Tl_Gui_Version_Job()
        modMsg.SubMsg(0)
    End Sub

    Sub Tl_Apl_Version_Job()
        Dim cmdRet As modDefine.E_CMD_RET
        Dim i, intMsg As Integer

        Dim pDataDetail(16) As Byte

        cmdRet = modDefine.E_CMD_RET.E_NG

        On Error GoTo err_end

        modTextBox.ControlReadOnlyTextBox(True)
        modBtn.ControlEnabledBtn(False, False)
        modToolStrip.ControlEnabledToolStripMenu(True, False)
        FrmMain.LblIp.Focus()

        ' An invalid address gives 128. A failed connect, or a target not accepted by CheckTarget,
        ' disconnects first and then gives 140.
        If modSub.CheckIPAddress(FrmMain.MaskedTxtIp.Text) = False Then
            intMsg = 128
        ElseIf modEthernet_Cyvavio.ConnectTarget_Cyvavio() = False Then
            modEthernet_Cyvavio.DisconnectTarget_Cyvavio()
            intMsg = 140
        ElseIf modSub.CheckTarget() = False Then
            modEthernet_Cyvavio.DisconnectTarget_Cyvavio()
            intMsg = 140
        Else

            cmdRet = modCommand.CmdTestReadMainCpuVersion(pDataDetail)
            modEthernet_Cyvavio.DisconnectTarget_Cyvavio()

            ' A NAK is reported as the boot-mode message (142) and E_NG as a connection problem
            ' (140); any other result counts as success.
            Select Case cmdRet
                Case modDefine.E_CMD_RET.E_NAK
                    intMsg = 142
                Case modDefine.E_CMD_RET.E_NG
                    intMsg = 140
                Case Else
                    modDefine.PackageVersion = ""
                    ' The first four payload bytes become the version text that SubMsg(5)
                    ' displays.
                    For i = 0 To 3
                        modDefine.PackageVersion = modDefine.PackageVersion + Chr(pDataDetail(i))
                    Next i

                    modTextBox.ControlReadOnlyTextBox(False)
                    modBtn.ControlEnabledBtn(True, True)
                    modToolStrip.ControlEnabledToolStripMenu(True, True)
                    modMsg.SubMsg(5)
                    Exit Sub
            End Select

        End If


' Reached by fall-through from every failure branch and by any runtime error; if an error occurs
' before intMsg is set, code 0 (the about text) is shown.
err_end:
        modTextBox.ControlReadOnlyTextBox(False)
        modBtn.ControlEnabledBtn(True, True)
        modToolStrip.ControlEnabledToolStripMenu(True, True)
        modMsg.SubMsg(intMsg)
    End Sub

    Sub Tl_Return_Job()
        On Error GoTo err_end


        Dim ret As Boolean
        Dim intMsg As Integer

        ' Reboot
        ret = modBtn.RebootJob(0)

        ' A reboot failure shows code 141; on success both buttons return and the progress bar and
        ' its text are cleared.
        If ret = False Then
            intMsg = 141
            GoTo err_end
        End If

        modBtn.ControlVisibleBtn(True, True)
        modBtn.ControlEnabledBtn(True, True)
        modProgressBar.ControlVisibleProgressBar(False)
        modLbl.PutProgressBarMsg("")
        Exit Sub

err_end:
        modMsg.SubMsg(intMsg)

    End Sub
End Module
