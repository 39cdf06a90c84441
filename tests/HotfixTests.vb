''' <summary>
''' Runs the hotfix under mono against a temporary notification database file, which the NOTIFY_DB
''' variable points to and which is seeded with three entries, then compares the file's final text.
''' Each test picks whether the device stub is run first, whether LD_LIBRARY_PATH points at the
''' coredll stub, and how many message boxes to dismiss.
''' </summary>
Public Class HotfixTests

    Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../"))
    Const Hotfix = "src/bin/Debug/net48/wm03hotfix.exe"
    ''' <summary>
    ''' The trailing space splits Device &amp; Hotfix into two mono arguments, so the stub receives
    ''' the hotfix path as args(0).
    ''' </summary>
    Const Device = "stubs/wm2003/bin/Debug/net48/wm2003.exe "
    Const SSTimeChange = "\\.\Notifications\NamedEvents\SSTimeChange" & vbTab
    Const Before = SSTimeChange & "5" & vbLf & "connmgr.exe" & vbTab & "2" & vbLf & "repllog.exe" & vbTab & "1" & vbLf

    Shared Function Run(args As String, coredll As Boolean, box As String, boxes As Integer) As String
        Dim start As New ProcessStartInfo("mono", args) With {.WorkingDirectory = Root}
        Dim db = Path.GetTempFileName()
        File.WriteAllText(db, Before)
        start.Environment("NOTIFY_DB") = db
        If coredll Then start.Environment("LD_LIBRARY_PATH") = Root & "stubs/coredll"
        Using p = Process.Start(start)
            For i = 1 To boxes
                ' Waits up to 30 seconds for a window titled exactly box, then presses Return in
                ' it; this repeats once per expected box.
                Process.Start("timeout", $"30 xdotool search --sync --name ^{box}$ key --window %1 Return").WaitForExit()
                Threading.Thread.Sleep(1000)
            Next
            Assert.True(p.WaitForExit(30000))
            Assert.Equal(0, p.ExitCode)
        End Using
        Return File.ReadAllText(db)
    End Function

    <Fact>
    Sub RefusesOnOtherSystems()
        ' Without the device stub, one "Error" box appears and the file stays as seeded.
        Assert.Equal(Before, Run(Hotfix, True, "Error", 1))
    End Sub

    <Fact>
    Sub ReRegistersTheEvents()
        Assert.Equal("repllog.exe" & vbTab & "1" & vbLf & SSTimeChange & "1" & vbLf & "connmgr.exe" & vbTab & "9" & vbLf & "connmgr.exe" & vbTab & "1" & vbLf, Run(Device & Hotfix, True, "", 0))
    End Sub

    <Fact>
    Sub ShowsFailingCallsAndGoesOn()
        ' Without the coredll library path, five boxes titled wm03hotfix are dismissed, the
        ' process still exits with 0, and the file is left unchanged.
        Assert.Equal(Before, Run(Device & Hotfix, False, "wm03hotfix", 5))
    End Sub

End Class
