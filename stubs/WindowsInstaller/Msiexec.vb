' Stand-in for Windows Installer's msiexec.exe, which this machine lacks. It installs nothing:
' it appends the command line it was given to msiexec.log in the current folder and exits with 0.
Module Msiexec
    Function Main() As Integer
        File.AppendAllText("msiexec.log", Environment.CommandLine & Environment.NewLine)
        Return 0
    End Function
End Module
