''' <summary>
''' UDP client/endpoint pair plus module-wide receive state and buffer.
''' </summary>
Class UDPState
    Public u As UdpClient
    Public e As IPEndPoint
End Class

Module modUdpCommand_Cyvavio
    Public UdpRcvState As Integer
    Public UdpRcvSize As Integer
    Public UdpRcvData(1280) As Byte
End Module
