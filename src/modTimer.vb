''' <summary>
''' Two counters, each advanced by one on every JobTimer call and wrapped to 0 after 60000;
''' InitTimer starts the form's timer at a 1000 ms interval. Callers clear a counter and then poll
''' its getter to time a wait, as TcpSendPacket_Cyvavio and SoftWait do with timWait.
''' </summary>
Module modTimer
    Private timWait As Integer
    Private timUdpRcv As Integer

    Sub InitTimer()
        FrmMain.TimWait.Interval = 1000
        FrmMain.TimWait.Enabled = True
    End Sub

    Sub JobTimer()
        If timWait = 60000 Then
            timWait = 0
        Else
            timWait += 1
        End If

        If timUdpRcv = 60000 Then
            timUdpRcv = 0
        Else
            timUdpRcv += 1
        End If

    End Sub

    Sub ClrTimWait()
        timWait = 0
    End Sub

    Function GetTimWait() As Integer
        Return timWait
    End Function

    Sub ClrTimUdpRcv()
        timUdpRcv = 0
    End Sub

    Function GetTimUdpRcv() As Integer
        Return timUdpRcv
    End Function
End Module
