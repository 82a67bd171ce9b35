''' <summary>
''' Runs the Update button's job and the reboots it needs. Btn_Update_Job locks the UI, checks the
''' IP and tests the target over one connection, loads both images, reboots into boot mode, writes
''' every line over a new connection and then reboots to the application. All exits pass through
''' job_end, which unlocks the UI and shows message intMsg.
''' </summary>
Module modBtn

    Sub ControlEnabledBtn(ByVal bUpdate As Boolean, ByVal bExit As Boolean)
        FrmMain.BtnUpdate.Enabled = bUpdate
        FrmMain.BtnExit.Enabled = bExit
    End Sub

    Sub ControlVisibleBtn(ByVal bUpdate As Boolean, ByVal bExit As Boolean)
        FrmMain.BtnUpdate.Visible = bUpdate
        FrmMain.BtnExit.Visible = bExit
    End Sub

    Sub Btn_Update_Job()
        ' Index i pairs the arrays: type 0 with "Main CPU" and type 3 with "RM CPU". The type byte
        ' goes into every write frame.
        Dim types() As Integer = {0, 3}
        Dim names() As String = {"Main CPU", "RM CPU"}
        Dim images(1)() As String
        Dim i, j, intMsg As Integer

        ' A runtime error also lands on job_end and keeps whatever intMsg holds at that point.
        On Error GoTo job_end

        modTextBox.ControlReadOnlyTextBox(True)
        ControlEnabledBtn(False, False)
        modToolStrip.ControlEnabledToolStripMenu(True, False)
        FrmMain.LblIp.Focus()

        ' intMsg is the code job_end shows. It is 128 for a bad IP, 141 once the device may be in
        ' boot mode, and 1 only after both reboots succeed.
        intMsg = 140
        If modSub.CheckIPAddress(FrmMain.MaskedTxtIp.Text) = False Then
            intMsg = 128
            GoTo job_end
        ElseIf modEthernet_Cyvavio.ConnectTarget_Cyvavio() = False Then
            modEthernet_Cyvavio.DisconnectTarget_Cyvavio()
            GoTo job_end
        ElseIf modSub.CheckTarget() = False Then
            modEthernet_Cyvavio.DisconnectTarget_Cyvavio()
            GoTo job_end
        End If
        modEthernet_Cyvavio.DisconnectTarget_Cyvavio()

        ' From here on a failure leaves the device in boot mode: Return brings it back
        intMsg = 141
        For i = 0 To 1
            If modFile.ReadResource(types(i), images(i)) = False Then GoTo job_end
        Next i
        If RebootJob(1) = False Then GoTo job_end

        ControlVisibleBtn(False, False)
        modProgressBar.SetProgressBarValue(0)
        modProgressBar.ControlVisibleProgressBar(True)
        If modEthernet_Cyvavio.ConnectTarget_Cyvavio() = False Then GoTo job_end

        For i = 0 To 1
            For j = 0 To UBound(images(i))
                modLbl.PutProgressBarMsg(names(i) + ":  " + CStr(j + 1) + " / " + CStr(UBound(images(i)) + 1))
                modProgressBar.SetProgressBarValue(100 * (j + 1) \ (UBound(images(i)) + 1))
                If modCommand.CmdWriteLine(types(i), images(i)(j)) <> E_CMD_RET.E_OK Then
                    modEthernet_Cyvavio.DisconnectTarget_Cyvavio()
                    GoTo job_end
                End If
            Next j
        Next i
        modEthernet_Cyvavio.DisconnectTarget_Cyvavio()

        If RebootJob(0) = False Then GoTo job_end

        ControlVisibleBtn(True, True)
        modProgressBar.ControlVisibleProgressBar(False)
        modLbl.PutProgressBarMsg("")
        intMsg = 1

job_end:
        modTextBox.ControlReadOnlyTextBox(False)
        ControlEnabledBtn(True, True)
        modToolStrip.ControlEnabledToolStripMenu(True, True)
        modMsg.SubMsg(intMsg)
    End Sub

    ' mode: 0 = application, 1 = boot mode
    Function RebootJob(ByVal mode As Byte) As Boolean
        Dim ret As Boolean

        If modEthernet_Cyvavio.ConnectTarget_Cyvavio() = False Then
            Return False
        End If
        ret = (modCommand.CmdReboot(mode) = E_CMD_RET.E_OK)
        modEthernet_Cyvavio.DisconnectTarget_Cyvavio()

        ' wait for the device to come back
        If ret = True Then
            modSub.SoftWait(3)
        End If

        Return ret
    End Function

End Module
