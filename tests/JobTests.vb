''' <summary>One test a job of shared/jobs.md, then the rules and branches that the jobs rest on.</summary>
Public Class JobTests
    ''' <summary>fix1.msp's patch code: the start of property 9 of its summary information.</summary>
    Private Const Fix1PatchCode As String = "{6A3F8E21-4C0B-4D1E-9B7A-2F5C8D9E0A11}"

    <Fact>
    Public Sub Job1_Start_ShowsTheSetupOptionsAndBeginsBothLogs()
        ' Edit takes triples of element path, attribute name and value, so both Name and color are
        ' set on the one Main/Setup element before Make saves the copied Setup.xml.
        Make(Edit("Main/Setup", "Name", "Test Package", "Main/Setup", "color", "#FF0000"))
        Using form = Start()
            Assert.Equal("Test Package", form.lblName.Text)
            ' ToArgb compares only the channel values, so the check holds however the program
            ' builds its colour from "#FF0000".
            Assert.Equal(Color.Red.ToArgb(), form.lblName.ForeColor.ToArgb())
            Assert.True(form.lblName.Visible AndAlso form.lblName.Top = 10 AndAlso form.lblName.Left > form.Width / 2)
            Assert.Equal(New Size(860, 540), form.BackgroundImage.Size)
            Assert.StartsWith("-----", DebugLog())
            Assert.Contains("Setup Flavor = 3DSMAX", DebugLog())
            ' The HTML log has its opening tag but no </html> yet; the page is closed only when
            ' the user cancels or finishes, as Job9 checks.
            Assert.StartsWith("<html>", UserLog())
            Assert.DoesNotContain("</html>", UserLog())
        End Using
    End Sub

    <Fact>
    Public Sub Job2_Licence_IsShownBeforeTheMachineCheck_AcceptGoesOn_CancelExitsWith1()
        ' Make makes the new folder current, so this EULA.txt is the one the licence dialog reads
        ' through its relative path.
        Dim folder As String = Make()
        File.WriteAllText("EULA.txt", "Test licence")
        Dim licence As String = Nothing, logSoFar As String = Nothing
        ' The form is built by hand instead of through Start so that the answer can read the
        ' licence text and the debug log while the licence dialog is still open.
        Dim form As New Setup()
        Using New Answer(Sub(dialog)
                             licence = CType(dialog, EULA).txtLicense.Text
                             logSoFar = DebugLog()
                             CType(dialog, EULA).butAccept.PerformClick()
                         End Sub)
            form.Show()
        End Using
        Assert.Equal("Test licence", licence)
        Assert.DoesNotContain("Control (2)", logSoFar)
        Assert.True(form.Visible AndAlso form.butNext.Visible)
        form.Dispose()

        ' Declining runs in a child process because the program ends that process with code 1,
        ' which would otherwise end the test run itself.
        Assert.Equal(1, Run(folder, "decline").Code)
        Assert.DoesNotContain("Control (2)", ChildLog(folder, "log"))
    End Sub

    <Fact>
    Public Sub Job3_LocalizedUi_ComesFromControls2To5_AnEmpty5KeepsTheDefault()
        ' Controls 2 to 5 supply the texts of Next, Cancel, Deploy and the folder dialog's
        ' description, paired in that order by the assertion below.
        Make(Edit("Main/UI/Control[@id=2]", "Text", "&Suivant", "Main/UI/Control[@id=3]", "Text", "&Annuler",
                  "Main/UI/Control[@id=4]", "Text", "Déployer", "Main/UI/Control[@id=5]", "Text", "Choisir un dossier"))
        Using form = Start()
            ' Deploy is pressed and its dialog cancelled before Description is read, so the check
            ' covers the text that the dialog was shown with.
            Answered(DialogResult.Cancel, Sub() form.butDeployment.PerformClick())
            Assert.Equal({"&Suivant", "&Annuler", "Déployer", "Choisir un dossier"},
                         {form.butNext.Text, form.butCancel.Text, form.butDeployment.Text, form.fbdBrowse.Description})
        End Using
        ' With no edit, the sample's Control 5 is used, and the description must then be the
        ' built-in one.
        Make()
        Using form = Start()
            Answered(DialogResult.Cancel, Sub() form.butDeployment.PerformClick())
            Assert.Equal("Select folder to extract patches for deployment", form.fbdBrowse.Description)
        End Using
    End Sub

    <Fact>
    Public Sub Job4_ProductDetection_TriesTheSecondGuidAndTakesItsInstallLocation()
        ' host:=False leaves the registry empty and the first GUID is never registered, so only
        ' the second can be found, and only once Register below has created it.
        Make(Edit("Main/Setup", "UninstallGUID", "{00000000-0000-0000-0000-000000000001};" & HostGuid), host:=False)
        Using form As New Setup()
            ' The private steps are called one at a time through reflection, SetupBoot first, so
            ' each can be checked without the licence dialog.
            CallPrivate(form, "SetupBoot")
            CallPrivate(form, "CheckMachine")
            Assert.False(GetPrivate(form, "Instx64"))
            Register(HostGuid)
            CallPrivate(form, "CheckMachine")
            CallPrivate(form, "HackUninstallGuid")
            Assert.True(GetPrivate(form, "Instx64"))
            ' Register gives every key the InstallLocation Output, so the install folder that is
            ' found must equal Output.
            Assert.Equal(Output, GenSub.InstDirx64)
        End Using
    End Sub

    <Fact>
    Public Sub Job5_ProductMissing_ShowsMessage0_OrTheOtherFlavorsMessage_AndLogsIt()
        ' No Uninstall key exists here, so the product-not-found message is the one expected.
        Make(host:=False)
        Using form As New Setup()
            CallPrivate(form, "SetupBoot")
            Assert.Equal("Product not found", Answered(DialogResult.OK, Sub() CallPrivate(form, "CurFlavorNotPresent")))
            Assert.Contains("<P>Autodesk 3ds Max must be installed before running this package.</P>", UserLog())

            ' This GUID differs from HostGuid only in its fourth group; with it alone registered,
            ' the wrong-product message and log line appear instead.
            Register("{52B37EC7-D836-0410-0364-3C24BCED2010}")
            Assert.Equal("Wrong product", Answered(DialogResult.OK, Sub() CallPrivate(form, "CurFlavorNotPresent")))
            Assert.Contains("<P>Autodesk 3ds Max Design is installed, but this package is for Autodesk 3ds Max.</P>", UserLog())
        End Using
    End Sub

    <Fact>
    Public Sub Job6_PackagePrerequisite_NotMet_AsksAndLogsTheVersions()
        Make(Edit("Main/Setup", "PreReq", "20.0"))
        Using form As New Setup()
            CallPrivate(form, "SetupBoot")
            CallPrivate(form, "CheckMachine")
            Assert.Equal("Package prerequisite not met",
                         Answered(DialogResult.No, Sub() Assert.False(CallPrivate(form, "CheckSetupPreRequisite"))))
            Assert.Contains("Version installed: 19.2.0.0", UserLog())
            Assert.Contains("Minimum version required: 20.0", UserLog())
        End Using
    End Sub

    <Fact>
    Public Sub Prerequisite_HoldsTheFileVersionOfEitherExecutableAgainstPreReq_OrLooksUpAGuid()
        Make()
        Assert.True(GenSub.CheckPreRequisite("19.0", Output, "x64", False, "none.exe;3dsmax.exe"))
        Assert.False(GenSub.CheckPreRequisite("19.5", Output, "x64", False, "3dsmax.exe"))
        ' With the fourth argument True the version must be below PreReq instead: 19.2 is below
        ' 100.0 and 20.0 but not below 19.0.
        Assert.True(GenSub.CheckPreRequisite("9.0", Output, "x64", False, "3dsmax.exe") And GenSub.CheckPreRequisite("100.0", Output, "x64", True, "3dsmax.exe"))
        Assert.False(GenSub.CheckPreRequisite("1.0", Output, "x64", False, "none.exe"))
        Assert.True(GenSub.CheckPreRequisite("20.0", Output, "x64", True, "3dsmax.exe"))
        Assert.False(GenSub.CheckPreRequisite("19.0", Output, "x64", True, "3dsmax.exe"))
        ' A value in braces is looked up as an Uninstall key instead of compared as a version, so
        ' the executables listed don't decide it.
        Assert.True(GenSub.CheckPreRequisite(HostGuid, Output, "x64", False, "none.exe"))
        Assert.False(GenSub.CheckPreRequisite("{00000000-0000-0000-0000-000000000001}", Output, "x64", False, "3dsmax.exe"))
    End Sub

    <Fact>
    Public Sub Job7_Install_RunsEachFixThroughMsiexecInOrder_ThenShowsFinish()
        Dim folder As String = Make()
        Using form = Start()
            form.butNext.PerformClick()
            Dim commands() As String = File.ReadAllLines("msiexec.log")
            Assert.Equal(2, commands.Length)
            ' The patch fix1.msp goes with /p and the restart and reboot properties, and fix2.msi
            ' goes with /i; fix3.msp gives no command although it is in the folder.
            Assert.EndsWith(" /p " & folder & "\fix1.msp /qn MSIRESTARTMANAGERCONTROL=Disable REBOOT=ReallySuppress", commands(0))
            Assert.EndsWith(" /i " & folder & "\fix2.msi /qn", commands(1))
            Assert.Equal(2, Regex.Matches(DebugLog(), "Fix exit code = 0").Count)
            ' After installing, the Cancel button is relabelled Finish.
            Assert.True(form.butCancel.Visible AndAlso form.butCancel.Text = "Finish")
        End Using
    End Sub

    <Fact>
    Public Sub Install_SkipsAPatchWhoseCodeIsRegistered_AndShowsMsiexecsUiWhenNotSilent()
        ' Silent NO on Fix[2] drops /qn, and fix1's patch code registered as an Uninstall key
        ' makes its patch skipped, leaving a single command.
        Dim folder As String = Make(Edit("Main/x64/Fix[2]", "Silent", "NO"))
        Register(Fix1PatchCode)
        Using form = Start()
            form.butNext.PerformClick()
            Assert.EndsWith(" /i " & folder & "\fix2.msi", File.ReadAllLines("msiexec.log").Single())
        End Using
    End Sub

    <Fact>
    Public Sub Job8_Deploy_CopiesTheDeploymentFixes_LogsAFailedCopy_AndIsUsedOnce()
        ' Fix[1] points into a missing subfolder, so its copy fails and is logged while fix2.msi
        ' still copies.
        Dim folder As String = Make(Edit("Main/x64/Fix[1]", "File", "gone\fix1.msp"))
        Dim target As String = Directory.CreateDirectory(Path.Combine(folder, "target")).FullName
        ' The first deploy= cancels the folder dialog and leaves Deploy enabled; the second copies
        ' into target and disables it, giving the printed True then False.
        Dim deployed = Run(folder, "accept", "deploy=", "deploy=" & target, "cancel")
        Assert.Equal({"True", "False"}, deployed.Printed.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(line) line.Trim()))
        Assert.Equal({"fix2.msi"}, Directory.GetFiles(target).Select(Function(file) Path.GetFileName(file)))
        ' After the failed copy come two more lines, each starting with a time and " - ", the last
        ' being Extract Details.
        Assert.Matches("Copying .*gone\\fix1\.msp To .*\\fix1\.msp\s+\S+ - .+\s+\S+ - Extract Details", ChildLog(folder, "log"))
    End Sub

    <Fact>
    Public Sub Job9_CancelAndFinish_LogWhichOne_AndCloseTheUserLogOnce()
        Dim folder As String = Make()
        ' Cancelling before Next exits with 0, and the closing tags of the page are written
        ' exactly once.
        Assert.Equal(0, Run(folder, "accept", "cancel").Code)
        Assert.Contains("User cancelled installation", ChildLog(folder, "log"))
        Assert.Single(Regex.Matches(ChildLog(folder, "html"), "</body>\s+</html>"))

        folder = Make()
        ' After Next the same button reads Finish, so pressing it logs finishing instead of
        ' cancelling.
        Assert.Equal(0, Run(folder, "accept", "next", "cancel").Code)
        Assert.Contains("User finished installation", ChildLog(folder, "log"))
        Assert.Single(Regex.Matches(ChildLog(folder, "html"), "</html>"))
    End Sub

    <Fact>
    Public Sub Job10_Logs_DatedHeaderTimedLines_AndAWholeHtmlPage()
        Make()
        ' The logs are started, written and closed in the program's order, with no form involved.
        GenSub.StartLogFile()
        GenSub.StartUserLog()
        GenSub.LogDebug("a step")
        GenSub.CloseUserLog()
        Dim debug() As String = DebugLog().Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        ' The line after the dashes holds the start date and time, which must fall within the last
        ' minute.
        Assert.InRange(Date.Parse(debug(1).Trim()), Date.Now.AddMinutes(-1), Date.Now)
        Assert.Matches("^\d{1,2}:\d{1,2}:\d{1,2} - a step$", debug.Last())
        ' With nothing written to the user log in between, it is just the seven tag lines of an
        ' empty page.
        Assert.Equal({"<html>", "<head>", "<title>SetupLauncher</title>", "</head>", "<body>", "</body>", "</html>"},
                     UserLog().Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries))
    End Sub
End Class
