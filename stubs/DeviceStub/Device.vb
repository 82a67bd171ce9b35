' Stand-in for the RMU-01 device, not its firmware: it listens on TCP port 51001 of 127.0.0.1 and answers the
' updater's frames (0x05, seq, 0x00, rw, command, length, data, 0xAA, 0xAA) with ACK 0x41 or NAK 0x4E in byte 3.

Public Class Device
    Public BootMode As Boolean
    Public Delay As Integer ' milliseconds before each answer
    Private ReadOnly version As String
    Private ReadOnly listener As New TcpListener(IPAddress.Loopback, 51001)
    Private ReadOnly images As New Dictionary(Of Byte, List(Of String))

    Public Sub New(ByVal version As String)
        Me.version = version
        listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
    End Sub

    ' Listens and answers one connection at a time on a background thread until [Stop]
    Public Sub Start()
        listener.Start()
        Dim t As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        t.Start()
    End Sub

    Public Sub [Stop]()
        listener.Stop()
    End Sub

    Private Sub Serve()
        Try
            Do
                Using client = listener.AcceptTcpClient(), stream = client.GetStream()
                    Do While Answer(stream)
                    Loop
                End Using
            Loop
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is IOException
        End Try
    End Sub

    ' Reads one frame and answers it; False when the connection is to close
    Private Function Answer(ByVal stream As Stream) As Boolean
        Dim head = ReadBytes(stream, 7)
        If head Is Nothing Then Return False
        Dim body = ReadBytes(stream, head(5) * 256 + head(6) + 2)
        If body Is Nothing Then Return False
        Threading.Thread.Sleep(Delay)
        Dim data = body.Take(body.Length - 2).ToArray()
        Dim reply As Byte() = Nothing
        Select Case head(4)
            Case &H71 ' boot version info: "RM" at characters 12-13
                reply = Encoding.ASCII.GetBytes("BOOT V1.00 RM-01")
            Case &H73 ' main CPU version, only from the application
                If Not BootMode Then reply = Encoding.ASCII.GetBytes(version)
            Case &H72 ' reboot into data(0): 0 = application, 1 = boot mode
                BootMode = (data(0) = 1)
                Send(stream, head, {})
                Return False
            Case &H77 ' write: data(0) = image type, then one S-record line
                Dim line = Encoding.ASCII.GetString(data, 1, data.Length - 1)
                If BootMode AndAlso ChecksumOk(line) Then
                    reply = {}
                    If Not images.ContainsKey(data(0)) Then images(data(0)) = New List(Of String)
                    images(data(0)).Add(line)
                    If "789".Contains(line(1)) Then
                        File.WriteAllText(data(0) & ".mot", String.Join(vbCrLf, images(data(0))) & vbCrLf)
                        images.Remove(data(0))
                    End If
                End If
        End Select
        Send(stream, head, reply)
        Return True
    End Function

    ' Sends the answer in the request's frame: data, or NAK when it is Nothing
    Private Shared Sub Send(ByVal stream As Stream, ByVal head As Byte(), ByVal data As Byte())
        Dim frame As New List(Of Byte)(head)
        frame(3) = CByte(If(data Is Nothing, &H4E, &H41))
        If data Is Nothing Then data = {}
        frame(5) = CByte(data.Length \ 256)
        frame(6) = CByte(data.Length Mod 256)
        frame.AddRange(data)
        frame.AddRange({&HAA, &HAA})
        stream.Write(frame.ToArray(), 0, frame.Count)
    End Sub

    Private Shared Function ReadBytes(ByVal stream As Stream, ByVal count As Integer) As Byte()
        Dim buf(count - 1) As Byte
        Dim got = 0
        Do While got < count
            Dim n = stream.Read(buf, got, count - got)
            If n = 0 Then Return Nothing
            got += n
        Loop
        Return buf
    End Function

    ' An S-record's bytes after "Sn", checksum included, add up to 0xFF in their low byte
    Private Shared Function ChecksumOk(ByVal line As String) As Boolean
        If line.Length < 4 OrElse line(0) <> "S"c OrElse line.Length Mod 2 <> 0 Then Return False
        Dim sum = 0
        For i = 2 To line.Length - 2 Step 2
            Dim b As Integer
            If Not Integer.TryParse(line.Substring(i, 2), Globalization.NumberStyles.HexNumber, Nothing, b) Then Return False
            sum += b
        Next
        Return (sum And &HFF) = &HFF
    End Function
End Class
