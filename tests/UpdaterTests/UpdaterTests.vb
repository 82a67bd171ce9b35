''' <summary>
''' In-process xUnit tests that drive the main window against a Device listening on loopback. They
''' assert on controls, message-box texts, the device's mode and the image files it writes.
''' StartDevice and Dispose bracket each device. Run shows the form, enters the IP, runs the action,
''' and collects and closes message boxes with a 50 ms timer.
''' </summary>
Public Class UpdaterTests
    Implements IDisposable

    ''' <summary>
    ''' Zero-padded to fill the masked IP field, like the program's default, and aimed at the
    ''' loopback listener.
    ''' </summary>
    Private Const IP As String = "127.000.000.001"
    Private device As Device

    Private Sub StartDevice(ByVal bootMode As Boolean)
        ' The device reports 1.07, so version checks can tell it apart from the program's own
        ' 1.25.
        device = New Device("1.07") With {.BootMode = bootMode}
        device.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stops the listener so the next test can bind the same port.
        device?.Stop()
    End Sub

    ' Shows the program's window as at start, types ip into its IP field, runs job in it and closes it; returns the
    ' texts of the message boxes shown meanwhile, each closed by a timer that also calls onTick
    Private Shared Function Run(ByVal ip As String, ByVal job As Action(Of FrmMain), Optional ByVal onTick As Action = Nothing) As List(Of String)
        Dim form = RMU_01_Updater_for_User.My.MyProject.Forms.FrmMain
        Dim texts As New List(Of String)
        ' Message boxes are modal and would block job. This timer keeps ticking inside their
        ' message loop and closes them, so job can return.
        Dim closer As New Timer With {.Interval = 50}
        AddHandler closer.Tick,
            Sub()
                onTick?.Invoke()
                For Each box In Application.OpenForms.OfType(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                    ' Reads the shown text by reflection from the private msgbox_text field of
                    ' each open MessageBoxForm.
                    texts.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                    box.Close()
                Next
            End Sub
        form.Show()
        If ip IsNot Nothing Then form.MaskedTxtIp.Text = ip
        closer.Start()
        Try
            job(form)
        Finally
            closer.Stop()
            form.Close()
        End Try
        Return texts
    End Function

    <Fact>
    Public Sub StartShowsTheWindowReady()
        Run(Nothing, Sub(f)
                         Assert.Equal("RMU-01 Updater", f.Text)
                         Assert.Equal("192.168.000.002", f.MaskedTxtIp.Text)
                         Assert.False(f.PrgBarUpdate.Visible)
                         Assert.Equal("", f.LblProgress.Text)
                         Assert.True(f.GUIVersionToolStripMenuItem.Enabled AndAlso f.AplVersionToolStripMenuItem.Enabled)
                         Assert.True(f.TimWait.Enabled)
                     End Sub)
    End Sub

    ' A process of the program's name already runs: the window closes as it loads
    <Fact>
    Public Sub StartClosesWhenAnotherCopyRuns()
        Dim copy = Path.Combine(Path.GetTempPath(), Process.GetCurrentProcess().ProcessName)
        ' A copy of sleep named after this test process, running for 30 seconds, is the other copy
        ' PrevInstance should find.
        File.Copy("/bin/sleep", copy, True)
        Using other = Process.Start(copy, "30")
            Try
                ' Load already closed the form during Show, so the form is disposed when job runs.
                Run(Nothing, Sub(f) Assert.True(f.IsDisposed))
            Finally
                other.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub GuiVersionShowsTheUpdaterName()
        Assert.Equal({"RMU-01 Version 1.25 Updater"}, Run(Nothing, Sub(f) f.GUIVersionToolStripMenuItem.PerformClick()))
    End Sub

    <Fact>
    Public Sub ExitClosesTheWindow()
        Run(Nothing, Sub(f)
                         f.BtnExit.PerformClick()
                         Assert.True(f.IsDisposed)
                     End Sub)
    End Sub

    <Fact>
    Public Sub AplVersionShowsThePackageVersion()
        StartDevice(False)
        Assert.Equal({"Package Version:  1.07"}, Run(IP, Sub(f) f.AplVersionToolStripMenuItem.PerformClick()))
        ' The menu action also stores the reported version in the shared PackageVersion.
        Assert.Equal("1.07", modDefine.PackageVersion)
    End Sub

    ' device: "none" listens on no port, "slow" answers after the program has stopped waiting; texts: how many
    ' messages, the first one a socket error where there are two
    <Theory>
    <InlineData("", "app", 1, "Please confirm RMU-01 which you input.")>
    <InlineData(IP, "none", 2, "Please identify connection between RMU-01 and PC.")>
    <InlineData(IP, "slow", 1, "Please identify connection between RMU-01 and PC.")>
    <InlineData(IP, "boot", 1, "RMU-01 may work in Boot Mode.")>
    Public Sub AplVersionFailsWithItsMessage(ByVal ip As String, ByVal mode As String, ByVal count As Integer, ByVal message As String)
        If mode <> "none" Then StartDevice(mode = "boot")
        If mode = "slow" Then device.Delay = 15000
        Dim texts = Run(ip, Sub(f) f.AplVersionToolStripMenuItem.PerformClick())
        Assert.Equal(count, texts.Count)
        Assert.StartsWith(message, texts.Last())
    End Sub

    <Fact>
    Public Sub UpdateWritesBothImagesAndRestartsTheApplication()
        StartDevice(False)
        ' Deletes earlier runs' files so the reads below see only this update.
        File.Delete("0.mot")
        File.Delete("3.mot")
        Dim texts = Run(IP, Sub(f) f.BtnUpdate.PerformClick())
        Assert.StartsWith("Firmware of RMU-01 was updated to 1.25.", texts.Single())
        ' The device saves an image when a record of type 7, 8 or 9 arrives, joining the lines
        ' with CRLF plus a final CRLF. So the file matches the resource only if every line arrived
        ' in order.
        Assert.Equal(RMU_01_Updater_for_User.My.Resources.Resource1.RMU_01_CPU_V_1_25_150529A, File.ReadAllText("0.mot"))
        Assert.Equal(RMU_01_Updater_for_User.My.Resources.Resource1.RMU_01_RM_130829A, File.ReadAllText("3.mot"))
        ' Application mode here proves RebootJob(0) ran after the writes.
        Assert.False(device.BootMode)
    End Sub

    ' The device comes back from the reboot in application mode, so it refuses the first line
    <Fact>
    Public Sub UpdateStopsWhenTheDeviceRefusesALine()
        StartDevice(False)
        File.Delete("0.mot")
        Dim texts = Run(IP, Sub(f) f.BtnUpdate.PerformClick(), Sub() device.BootMode = False)
        Assert.StartsWith("An error occurred during update.", texts.Single())
        ' No file means no end record of image type 0 was accepted.
        Assert.False(File.Exists("0.mot"))
    End Sub

    <Fact>
    Public Sub ReturnRebootsTheDeviceAndRestoresTheWindow()
        StartDevice(True)
        Dim texts = Run(IP, Sub(f)
                                ' Hides the buttons and shows the progress bar as an unfinished
                                ' update would, so Return's restoring can be seen.
                                modBtn.ControlVisibleBtn(False, False)
                                modProgressBar.ControlVisibleProgressBar(True)
                                f.ReturnToolStripMenuItem.PerformClick()
                                Assert.True(f.BtnUpdate.Visible AndAlso f.BtnExit.Visible)
                                Assert.False(f.PrgBarUpdate.Visible)
                            End Sub)
        Assert.Empty(texts)
        ' The device started in boot mode, so False shows Return sent a reboot to the application.
        Assert.False(device.BootMode)
    End Sub
End Class
