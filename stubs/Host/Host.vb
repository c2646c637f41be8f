' Stand-in for the host application that the patches are for: an executable whose FileVersion
' (19.2.0.0) SetupLauncher reads. It does nothing else, but register it for a run:
'   mono 3dsmax.exe /register {GUID} [{GUID} ...]
' creates each HKLM Uninstall key named, with InstallLocation set to this executable's folder, in
' Mono's registry (set MONO_REGISTRY_PATH to the run's own folder first).
Module Host
    Sub Main(args As String())
        If args.Length > 1 AndAlso args(0) = "/register" Then
            Dim folder As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
            For Each key As String In args.Skip(1)
                Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" & key).SetValue("InstallLocation", folder)
            Next
        End If
    End Sub
End Module
