''' <summary>
''' Builds, sends and checks command frames. SendCommand wraps a payload in the frame layout, passes
''' it to TcpSendPacket_Cyvavio and maps the reply's status byte to E_OK, E_NAK or E_NG. The Cmd
''' functions pick the read/write flag, the command byte and the payload, and callers connect first.
''' </summary>
Module modCommand
    Private Const CMD_ACK As Byte = &H41
    Private Const CMD_NAK As Byte = &H4E
    Private Const CMD_BOOT_VERSION_INFO As Byte = &H71
    Private Const CMD_REBOOT As Byte = &H72
    Private Const CMD_MAIN_CPU_VERSION As Byte = &H73
    Private Const CMD_WRITE As Byte = &H77
    Private seqNo As Integer

    ' Frame: 0x05, seq, 0x00, rw, command, data length (2 bytes), data, 0xAA, 0xAA
    Private Function SendCommand(ByVal rw As Byte, ByVal cmd As Byte, ByVal pData() As Byte, ByRef pDataDetail() As Byte) As E_CMD_RET
        ' pSndData has pData.Length + 10 elements, so sndLen equals the frame length and the last
        ' element is never sent. Example: for reboot's 1-byte payload, sndLen = 10, the length
        ' field is 0,1, the data sits at 7 and the 0xAA bytes at 8 and 9.
        Dim pSndData(pData.Length + 9), pRcvData(1280) As Byte
        Dim cursor, sndLen, rcvLen As Integer
        On Error GoTo err_end

        sndLen = UBound(pSndData)

        pSndData(0) = &H5
        pSndData(1) = CByte(seqNo)
        pSndData(2) = &H0
        pSndData(3) = rw
        pSndData(4) = cmd
        pSndData(5) = CByte((sndLen - 9) \ 256)
        pSndData(6) = CByte((sndLen - 9) Mod 256)
        pData.CopyTo(pSndData, 7)
        pSndData(sndLen - 2) = &HAA
        pSndData(sndLen - 1) = &HAA
        If modEthernet_Cyvavio.TcpSendPacket_Cyvavio(pSndData, sndLen, pRcvData, rcvLen) = False Then
            GoTo err_end
        End If

        ' Byte 3 of the answer holds ACK or NAK. Any other value falls through to E_NG.
        Select Case pRcvData(3)
            Case CMD_ACK
                If pDataDetail IsNot Nothing Then
                    For cursor = 0 To UBound(pDataDetail)
                        pDataDetail(cursor) = pRcvData(7 + cursor)
                    Next cursor
                End If
                ' seqNo advances only on an ACK and wraps from 255 to 0, so after a NAK or a
                ' failure the next frame reuses the number.
                seqNo = (seqNo + 1) Mod 256
                Return E_CMD_RET.E_OK
            Case CMD_NAK
                Return E_CMD_RET.E_NAK
        End Select

err_end:
        Return E_CMD_RET.E_NG
    End Function

    Function CmdMainCpuBootVersionInfo(ByRef pDataDetail() As Byte) As Boolean
        Return SendCommand(0, CMD_BOOT_VERSION_INFO, New Byte() {&HFF}, pDataDetail) = E_CMD_RET.E_OK
    End Function

    Function CmdTestReadMainCpuVersion(ByRef pDataDetail() As Byte) As E_CMD_RET
        Return SendCommand(0, CMD_MAIN_CPU_VERSION, New Byte() {&HFF}, pDataDetail)
    End Function

    ' mode: 0 = application, 1 = boot mode
    Function CmdReboot(ByVal mode As Byte) As E_CMD_RET
        Return SendCommand(1, CMD_REBOOT, New Byte() {mode}, Nothing)
    End Function

    ' data: image type, then one S-record line as ASCII
    Function CmdWriteLine(ByVal type As Byte, ByVal strLine As String) As E_CMD_RET
        ' Chr(type) becomes the first payload byte, so a line of n characters makes a frame of n +
        ' 10 bytes.
        Return SendCommand(1, CMD_WRITE, System.Text.Encoding.ASCII.GetBytes(Chr(type) + strLine), Nothing)
    End Function
End Module
