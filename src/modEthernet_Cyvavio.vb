Imports System.Net
Imports System.Net.Sockets

Module modEthernet_Cyvavio
    ''' <summary>
    ''' Created by ConnectTarget_Cyvavio and reused by TcpSendPacket_Cyvavio and
    ''' DisconnectTarget_Cyvavio, so a connect must come before any send.
    ''' </summary>
    Private objTcpClient_Cyvavio As TcpClient
    Private objUdpEndPoint_Cyvavio As IPEndPoint
    Private objNetStream_Cyvavio As NetworkStream
    ''' <summary>
    ''' Replaced on every UDP send, and handed to BeginReceive as the async state that
    ''' receivecallback reads back.
    ''' </summary>
    Public S As UDPState

    Private intSrcPort_Cyvavio As Integer = 51010
    ''' <summary>
    ''' Length of the fixed header that is read first; its bytes 5 and 6 hold a big-endian count
    ''' from which the rest of the reply size is derived.
    ''' </summary>
    Private Const GET_RCV_SIZE_CYVAVIO As Integer = 7
    Private Const RCV_TIMEOUT_SEC_CYVAVIO As Integer = 10

    ''' <summary>
    ''' Converts the fixed-width text in the masked box to dotted form with TrimStrIp and connects
    ''' on port 51001. If the connect fails, the message is shown, the client is closed and the
    ''' function returns False.
    ''' </summary>
    Function ConnectTarget_Cyvavio() As Boolean
        Dim myPort As Integer = 51001
        Dim myIP As IPAddress
        Dim strIP As String

        strIP = modSub.TrimStrIp(FrmMain.MaskedTxtIp.Text)
        myIP = IPAddress.Parse(strIP)
        objTcpClient_Cyvavio = New TcpClient()
        With objTcpClient_Cyvavio
            Try
                .Connect(myIP, myPort)
            Catch ex As Exception
                MsgBox(ex.Message)
                .Close()
                GoTo err_end
            End Try
        End With


        Return True
err_end:
        Return False


    End Function

    ''' <summary>
    ''' Returns False only if Close itself raises an error.
    ''' </summary>
    Function DisconnectTarget_Cyvavio() As Boolean

        With objTcpClient_Cyvavio
            Try
                .Close()
            Catch ex As Exception
                MsgBox(ex.Message)
                GoTo err_end
            End Try
        End With

        Return True
err_end:
        Return False
    End Function

    ''' <summary>
    ''' Writes sndData, then polls the stream with a two-state reader until one complete reply sits
    ''' in pRcvData, pumping UI events while it waits. pRcvData must be large enough to hold the
    ''' header plus the body.
    ''' </summary>
    Function TcpSendPacket_Cyvavio(ByVal sndData() As Byte, ByVal sndSize As Integer, ByRef pRcvData() As Byte, ByRef pRcvSize As Integer) As Boolean
        Dim size As Integer
        Dim rcvSize As Integer
        Dim accRcvSize As Integer
        Dim state As Integer

        state = 0
        accRcvSize = 0
        With objTcpClient_Cyvavio
            Try
                objNetStream_Cyvavio = .GetStream()

                With objNetStream_Cyvavio
                    .Write(sndData, 0, sndSize)
                    ' Restarts the modTimer wait counter, which the loop compares against
                    ' RCV_TIMEOUT_SEC_CYVAVIO.
                    modTimer.ClrTimWait()

                    Do
                        ' Application.DoEvents
                        My.Application.DoEvents()
                        ' Returns False once the counter reaches 10 while the reply is still
                        ' incomplete.
                        If modTimer.GetTimWait() >= RCV_TIMEOUT_SEC_CYVAVIO Then
                            GoTo err_end
                        End If
                        If .DataAvailable = True Then

                            Select Case state
                                Case 0
                                    ' A read can return fewer bytes than asked for, so the header
                                    ' is accumulated until exactly 7 bytes are in pRcvData(0..6).
                                    rcvSize = .Read(pRcvData, accRcvSize, GET_RCV_SIZE_CYVAVIO - accRcvSize)
                                    accRcvSize = accRcvSize + rcvSize
                                    If accRcvSize = GET_RCV_SIZE_CYVAVIO Then
                                        ' The body length is the big-endian value in bytes 5 and 6
                                        ' plus 2. For example, 0x00 and 0x10 give 16 + 2 = 18
                                        ' bytes still to read.
                                        size = (pRcvData(5) * 256) + pRcvData(6) + 2
                                        accRcvSize = 0
                                        state = 1
                                    End If
                                Case 1
                                    ' Appends the body directly after the header and asks only for
                                    ' the bytes still missing, so no bytes past this reply are
                                    ' consumed.
                                    rcvSize = .Read(pRcvData, GET_RCV_SIZE_CYVAVIO + accRcvSize, size - accRcvSize)
                                    accRcvSize = accRcvSize + rcvSize
                                    If accRcvSize = size Then
                                        ' Header plus body; in the example above, 7 + 18 = 25.
                                        pRcvSize = GET_RCV_SIZE_CYVAVIO + size
                                        Exit Do
                                    End If
                            End Select
                        End If
                    Loop
                End With

            Catch ex As Exception
                MsgBox(ex.Message)
                GoTo err_end
            End Try
        End With

        Return True

err_end:
        Return False
    End Function

    ''' <summary>
    ''' Sends one datagram to the typed address on port 51011 and starts an asynchronous receive. It
    ''' returns as soon as the receive has been started, and pRcvData and pRcvSize are never filled.
    ''' The reply arrives through receivecallback into modUdpCommand_Cyvavio, where UdpRcvState (1
    ''' here, 0 after the callback) tells pollers when it is done.
    ''' </summary>
    Function UdpSendPacketUnicast_Cyvavio(ByVal sndData() As Byte, ByVal sndSize As Integer, ByRef pRcvData() As Byte, ByRef pRcvSize As Integer) As Boolean
        UdpSendPacketUnicast_Cyvavio = True

        S = New UDPState()
        Dim myIP As IPAddress
        Dim strIP As String
        strIP = modSub.TrimStrIp(FrmMain.MaskedTxtIp.Text)
        myIP = IPAddress.Parse(strIP)
        S.e = New IPEndPoint(myIP, 51011)
        S.u = New UdpClient()

        With S.u
            Try
                .Send(sndData, sndSize, S.e)
            Catch ex As Exception
                MsgBox(ex.Message)
                .Close()
                UdpSendPacketUnicast_Cyvavio = False
            End Try
        End With

        If UdpSendPacketUnicast_Cyvavio = True Then

            With S.u
                Try
                    ' Resets the counter that callers poll through GetTimUdpRcv to time the wait
                    ' for the reply.
                    modTimer.ClrTimUdpRcv()
                    modUdpCommand_Cyvavio.UdpRcvState = 1
                    .BeginReceive(AddressOf receivecallback, S)
                Catch ex As Exception
                    MsgBox(ex.Message)
                    .Close()
                    UdpSendPacketUnicast_Cyvavio = False
                End Try
            End With

        End If
    End Function

    Function UdpSendPacketBroadcast_Cyvavio(ByVal sndData() As Byte, ByVal sndSize As Integer, ByRef pRcvData() As Byte, ByRef pRcvSize As Integer) As Boolean
        UdpSendPacketBroadcast_Cyvavio = True

        S = New UDPState()
        Dim myIP As IPAddress
        myIP = IPAddress.Parse("255.255.255.255")
        S.e = New IPEndPoint(myIP, 51011)
        S.u = New UdpClient()

        With S.u
            Try
                .Send(sndData, sndSize, S.e)
            Catch ex As Exception
                MsgBox(ex.Message)
                .Close()
                UdpSendPacketBroadcast_Cyvavio = False
            End Try
        End With

        If UdpSendPacketBroadcast_Cyvavio = True Then
            With S.u
                Try
                    modTimer.ClrTimUdpRcv()
                    modUdpCommand_Cyvavio.UdpRcvState = 1
                    .BeginReceive(AddressOf receivecallback, S)
                Catch ex As Exception
                    MsgBox(ex.Message)
                    .Close()
                    UdpSendPacketBroadcast_Cyvavio = False
                End Try
            End With
        End If
    End Function

    ''' <summary>
    ''' Runs when a datagram arrives. It ends the receive (which updates e to the sender's
    ''' endpoint), closes the client and copies every received byte into
    ''' modUdpCommand_Cyvavio.UdpRcvData.
    ''' </summary>
    Private Sub receivecallback(ByVal AR As IAsyncResult)
        Dim u As UdpClient = CType(AR.AsyncState, UDPState).u
        Dim e As IPEndPoint = CType(AR.AsyncState, UDPState).e
        Dim returnData As Byte() = u.EndReceive(AR, e)
        u.Close()
        Dim i As Integer

        ' Applies the same header rule as the TCP path: bytes 5 and 6 of 0x00 and 0x10 give 256*0
        ' + 16 + 2 + 7 = 25.
        modUdpCommand_Cyvavio.UdpRcvSize = (256 * returnData(5)) + returnData(6) + 2 + GET_RCV_SIZE_CYVAVIO
        For i = 0 To UBound(returnData)
            modUdpCommand_Cyvavio.UdpRcvData(i) = returnData(i)
        Next i

        ' Cleared last, so a poller that sees 0 finds the size and data already stored.
        modUdpCommand_Cyvavio.UdpRcvState = 0

    End Sub
End Module
