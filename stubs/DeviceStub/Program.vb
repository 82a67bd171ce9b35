' Starts the RMU-01 device stand-in: DeviceStub [version], version = 4 characters the device reports (default 1.25)
Module Program
    Sub Main(ByVal args As String())
        Dim device As New Device(If(args.Length > 0, args(0), "1.25"))
        device.Start()
        Console.WriteLine("RMU-01 stand-in on 127.0.0.1:51001, application mode; Ctrl+C stops it")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
