''' <summary>
''' Builds fixed 10-byte request frames for the main and remote CPU version commands, sends them
''' over the open TCP connection and accepts a reply whose byte 3 is the ACK code. Every frame
''' carries seqNo, which advances only after an acknowledged exchange and wraps from 255 to 0. When
''' rw is 0, the reply bytes from offset 7 onward fill pDataDetail, one byte per element of that
''' array.
''' </summary>
Module modTcpCommand_Cyvavio
    Private Const CMD_ACK As Byte = &H41
    Private Const CMD_NAK As Byte = &H4E
    Private seqNo As Integer

    Private Function incSeqNo_Cyvavio(ByVal seq As Integer) As Integer
        If seq = 255 Then
            seq = 0
        Else
            seq += 1
        End If

        Return seq
    End Function

    Function CmdTcpMainCpuVersion(ByVal rw As Byte, ByRef pDataDetail() As Byte) As Boolean
        Dim pSndData(10), pRcvData(1280) As Byte
        Dim ret, ack As Boolean
        Dim cursor, sndLen, rcvLen As Integer
        On Error GoTo err_end

        ' pSndData(10) has 11 elements, so UBound returns 10 and only bytes 0-9 are sent.
        sndLen = UBound(pSndData)

        pSndData(0) = &H5
        pSndData(1) = CByte(seqNo)
        pSndData(2) = &H0
        pSndData(3) = rw
        pSndData(4) = &H73
        ' Length field is sndLen - 9; with sndLen 10 this writes 0 and 1.
        pSndData(5) = CByte((sndLen - 9) \ 256)
        pSndData(6) = CByte((sndLen - 9) Mod 256)
        pSndData(7) = &HFF
        pSndData(8) = &HAA
        pSndData(9) = &HAA
        ret = modEthernet_Cyvavio.TcpSendPacket_Cyvavio(pSndData, sndLen, pRcvData, rcvLen)
        ' ack is taken from whatever pRcvData holds and only counts together with ret.
        ack = (pRcvData(3) = CMD_ACK)

        If (ret = True) AndAlso (ack = True) Then
            If (rw = 0) Then
                ' Offset 7 skips the header; the fresh 1281-byte buffer holds zeros beyond
                ' whatever was received.
                For cursor = 0 To UBound(pDataDetail)
                    pDataDetail(cursor) = pRcvData(7 + cursor)
                Next cursor
            End If
            seqNo = incSeqNo_Cyvavio(seqNo)
            Return True
        Else
            Return False
        End If

err_end:
        Return False
    End Function

    ''' <summary>
    ''' Same frame and reply handling as CmdTcpMainCpuVersion, except command byte 4 is &amp;H75
    ''' instead of &amp;H73.
    ''' </summary>
    Function CmdTcpRemoteCpuVersion(ByVal rw As Byte, ByRef pDataDetail() As Byte) As Boolean
        Dim pSndData(10), pRcvData(1280) As Byte
        Dim ret, ack As Boolean
        Dim cursor, sndLen, rcvLen As Integer
        On Error GoTo err_end

        sndLen = UBound(pSndData)

        pSndData(0) = &H5
        pSndData(1) = CByte(seqNo)
        pSndData(2) = &H0
        pSndData(3) = rw
        pSndData(4) = &H75
        pSndData(5) = CByte((sndLen - 9) \ 256)
        pSndData(6) = CByte((sndLen - 9) Mod 256)
        pSndData(7) = &HFF
        pSndData(8) = &HAA
        pSndData(9) = &HAA
        ret = modEthernet_Cyvavio.TcpSendPacket_Cyvavio(pSndData, sndLen, pRcvData, rcvLen)
        ack = (pRcvData(3) = CMD_ACK)


        If (ret = True) AndAlso (ack = True) Then
            If (rw = 0) Then
                For cursor = 0 To UBound(pDataDetail)
                    pDataDetail(cursor) = pRcvData(7 + cursor)
                Next cursor
            End If
            seqNo = incSeqNo_Cyvavio(seqNo)
            Return True
        Else
            Return False
        End If

err_end:
        Return False
    End Function
End Module
