''' <summary>
''' What the tests share: a package folder of their own made from the sample package, Mono's
''' registry, a person's answers to the program's dialogs, the program's private parts and its logs.
''' </summary>
Friend Module Package
    ''' <summary>The sample Setup.xml's UninstallGUID.</summary>
    Public Const HostGuid As String = "{52B37EC7-D836-0410-0264-3C24BCED2010}"
    Private Const Uninstall As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\"
    ''' <summary>The program's folder: the sample package and the stand-ins, the host's among them.</summary>
    Public ReadOnly Output As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)

    Sub New()
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Output, "registry"))
    End Sub

    ''' <summary>Makes a new package folder the current one, its Setup.xml edited, with empty logs and
    ''' registry; the host is registered unless host is False.</summary>
    Function Make(Optional edit As Action(Of XmlDocument) = Nothing, Optional host As Boolean = True) As String
        Dim folder As String = Path.Combine(Output, "packages", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        For Each name In {"Setup.xml", "EULA.txt", "Background.png", "fix1.msp", "fix2.msi", "fix3.msp", "msiexec.exe"}
            File.Copy(Path.Combine(Output, name), Path.Combine(folder, name))
        Next
        Dim setup As New XmlDocument()
        setup.Load(Path.Combine(folder, "Setup.xml"))
        edit?.Invoke(setup)
        setup.Save(Path.Combine(folder, "Setup.xml"))
        Environment.CurrentDirectory = folder

        File.Delete(LogPath("UserLog"))
        File.Delete(LogPath("DebugLog"))
        Registry.LocalMachine.DeleteSubKeyTree(Uninstall, False)
        If host Then Register(HostGuid)
        GenSub.InstDirx64 = ""
        GenSub.OS64 = GenSub.GetSystemOS()
        Return folder
    End Function

    ''' <summary>Sets attributes: each three strings are an element's path, a name and a value.</summary>
    Function Edit(ParamArray changes() As String) As Action(Of XmlDocument)
        Return Sub(setup)
                   For i As Integer = 0 To changes.Length - 1 Step 3
                       CType(setup.SelectSingleNode(changes(i)), XmlElement).SetAttribute(changes(i + 1), changes(i + 2))
                   Next
               End Sub
    End Function

    ''' <summary>Creates the Uninstall key named key, with InstallLocation the host's folder.</summary>
    Sub Register(key As String)
        Using uninstallKey = Registry.LocalMachine.CreateSubKey(Uninstall & key)
            uninstallKey.SetValue("InstallLocation", Output)
        End Using
    End Sub

    ''' <summary>Starts the program as My.Application does: shows its form, whose Load shows the
    ''' licence, and presses Accept or Cancel there.</summary>
    Function Start(Optional accept As Boolean = True) As Setup
        Dim form As New Setup()
        Using New Answer(Sub(dialog)
                             Dim licence As EULA = dialog
                             If accept Then licence.butAccept.PerformClick() Else licence.butDecline.PerformClick()
                         End Sub)
            form.Show()
        End Using
        Return form
    End Function

    ''' <summary>Runs action, answers the dialog it opens with result and returns that dialog's title.</summary>
    Function Answered(result As DialogResult, action As Action) As String
        Using answer As New Answer(Sub(dialog) dialog.DialogResult = result)
            action()
            Return answer.Title
        End Using
    End Function

    Function CallPrivate(target As Object, name As String) As Object
        Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, Nothing)
    End Function

    Function GetPrivate(target As Object, name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    Private Function LogPath(name As String) As String
        Return GetType(GenSub).GetField(name, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
    End Function

    Function UserLog() As String
        Return File.ReadAllText(LogPath("UserLog"))
    End Function

    Function DebugLog() As String
        Return File.ReadAllText(LogPath("DebugLog"))
    End Function

    ''' <summary>Runs the program in folder in a child process (Driver.vb), which writes its logs
    ''' there too; returns its exit code and what it printed.</summary>
    Function Run(folder As String, ParamArray args() As String) As (Code As Integer, Printed As String)
        Dim start As New ProcessStartInfo("mono", String.Join(" ", {Path.Combine(Output, "SetupLauncher.Tests.exe")}.Concat(args).Select(Function(arg) """" & arg & """"))) With {
            .WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardOutput = True}
        start.EnvironmentVariables("HOME") = folder
        start.EnvironmentVariables("TMPDIR") = folder
        Using child = Process.Start(start)
            Dim printed As String = child.StandardOutput.ReadToEnd()
            child.WaitForExit()
            Return (child.ExitCode, printed)
        End Using
    End Function

    ''' <summary>The child's debug log (ext "log") or HTML user log (ext "html").</summary>
    Function ChildLog(folder As String, ext As String) As String
        Return File.ReadAllText(Directory.GetFiles(folder, "*." & ext).Single(Function(log) Not log.EndsWith("msiexec.log")))
    End Function
End Module

''' <summary>While it lives, answers the first modal dialog that the program opens (the licence, a
''' message box, the folder dialog) with press, as a person would; Title is that dialog's title.</summary>
Friend Class Answer
    Implements IDisposable
    Private WithEvents Ticker As New Timer() With {.Interval = 50, .Enabled = True}
    Private ReadOnly Press As Action(Of Form)
    Public Title As String

    Sub New(press As Action(Of Form))
        Me.Press = press
    End Sub

    Private Sub Ticker_Tick(sender As Object, e As EventArgs) Handles Ticker.Tick
        Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(form) form.Modal)
        If dialog IsNot Nothing Then
            Ticker.Stop()
            Title = dialog.Text
            Press(dialog)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
    End Sub
End Class
