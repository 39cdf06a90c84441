' Stand-in for a Windows Mobile 2003 device: this process reports the device's OS version string,
' then runs the program named by the first argument.
Module Program

    Sub Main(args As String())
        Dim os = Environment.OSVersion
        os.GetType().GetField("_versionString", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(os, "Microsoft Windows CE 4.20.1081")
        AppDomain.CurrentDomain.ExecuteAssembly(args(0))
    End Sub

End Module
