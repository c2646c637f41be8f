Imports System.IO
Imports Microsoft.Win32

Module GenSub

#Region " Installer Variables "
    'Current language selected
    Public SetupLanguage As String
    'Current flavor selected
    Public SetupFlavor As String
    Public Const MAX_ENT As String = "3DSMAX"
    Public Const MAX_DES As String = "MAXDES"
    'Current architecture
    Public Const PLATFORM_32BIT As String = "x86"
    Public Const PLATFORM_64BIT As String = "x64"
    'Is Windows 64 bit?
    Public OS64 As Boolean
    'Install location for 3ds Max
    Public InstDirx86 As String
    Public InstDirx64 As String
    'Product GUID for 3ds Max (based on language flavor selected)
    Public GUIDx86 As String
    Public GUIDx64 As String
    'Hold current version detected via PreRequisite functions
    Private CurrentVersion As String
#End Region

#Region " Generic Functions & log file "
    'Depending on version of Windows Installer using Function will determine the silent command
    Public Sub RunCurrentFix(FixPath As String, Silent As Boolean)
        Dim exProcess As New System.Diagnostics.Process
        Dim hasrun As Boolean
        'Format full file name path
        FixPath = My.Computer.FileSystem.CurrentDirectory + "\" + FixPath
        'Check installer type (msp, msi, ?)
        Dim curExt As String = LCase(Right(FixPath, 4))
        Dim silentCommand As String

        'Patch type
        If curExt = ".msp" Then
            LogDebug("Fix type is a Patch")
            If Silent = True Then
                'Quoting FixPath
                FixPath = Chr(34) & FixPath & Chr(34)
                'Build full silent command
                silentCommand = " /p " & FixPath
                ' /qn hides all UI; the two Windows Installer properties turn off Restart Manager
                ' and stop the patch from rebooting the machine.
                silentCommand = silentCommand & " /qn MSIRESTARTMANAGERCONTROL=Disable REBOOT=ReallySuppress"
                LogDebug("Running --> msiexec.exe" & silentCommand)
                exProcess.StartInfo.FileName = "msiexec.exe"
                exProcess.StartInfo.Arguments = silentCommand
                exProcess.Start()
                hasrun = True
            Else
                LogDebug("Running --> " & FixPath)
                ' Started through the shell association, so msiexec runs the patch with its normal
                ' UI.
                exProcess.StartInfo.FileName = FixPath
                exProcess.Start()
                hasrun = True
            End If

            'MSI type
        ElseIf curExt = ".msi" Then
            LogDebug("Fix type is an MSI")
            'Quoting FixPath
            FixPath = Chr(34) & FixPath & Chr(34)
            silentCommand = " /i " & FixPath
            If Silent = True Then
                silentCommand = silentCommand + " /qn"
            End If
            LogDebug("Running --> msiexec.exe" & silentCommand)
            exProcess.StartInfo.FileName = "msiexec.exe"
            exProcess.StartInfo.Arguments = silentCommand
            exProcess.Start()
            hasrun = True

            'If EXE type we will try the Shell command
        ElseIf curExt = ".exe" Then
            LogDebug("Fix type is an executable")
            LogDebug("Running --> " & FixPath)
            exProcess.StartInfo.FileName = FixPath
            exProcess.Start()
            hasrun = True
        End If

        'Wait for the fix to finish and log its exit code
        If hasrun = True Then
            ' Pumping messages keeps the form responsive while the fix runs; this loop only
            ' returns once the process exits.
            Do Until exProcess.HasExited = True
                My.Application.DoEvents()
            Loop

            LogDebug("Fix exit code = " & exProcess.ExitCode)
        End If
    End Sub

    'Check if Patch is installed
    Public Function CheckPatchInstalled(patchPath As String) As Boolean
        Dim strRegPath As String
        Dim patchKey As String = ReadPatchCode(patchPath)

        ' The patch code from the package is used as the Uninstall key name; the key's presence
        ' means installed.
        strRegPath = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" & patchKey

        'The patch is installed if its uninstall key exists
        If (My.Computer.Registry.LocalMachine.OpenSubKey(strRegPath) Is Nothing) Then
            Return False
        Else
            Return True
        End If

    End Function

    'Open current patch and get the patch code to return GUID like functions
    Public Function ReadPatchCode(mspPath As String) As String
        Dim msiInst As Object
        msiInst = CreateObject("WindowsInstaller.Installer")
        Dim msiDb As Object = msiInst.SummaryInformation(mspPath)

        ' Summary property 9 (Revision Number) starts with the patch code, the key name
        ' CheckPatchInstalled looks up; the package must be a readable Windows Installer file.
        ReadPatchCode = Left(msiDb.Property(9), 38)
    End Function

    Public Function CheckPreRequisite(curPreReq As String, curInstDir As String, curBit As String, low As Boolean, maxName As String) As Boolean
        'Check for GUID based pre-requisite
        If Left(curPreReq, 1) = "{" Then
            If curBit = PLATFORM_32BIT Then
                CheckPreRequisite = SeekProductCode32(curPreReq)
            Else
                CheckPreRequisite = SeekProductCode64(curPreReq)
            End If
        Else
            'Check for 3ds Max as pre-requisite, accepting either of two executables
            Dim maxRes As Boolean

            ' A value such as "a.exe;b.exe" is tried in that order; any names past the second are
            ' ignored.
            Dim maxNames As String() = maxName.Split(";"c)
            If maxNames.Count = 2 Then
                maxRes = Check3dsMaxVersion(curPreReq, curInstDir, low, maxNames(0))
                If maxRes = False Then
                    maxRes = Check3dsMaxVersion(curPreReq, curInstDir, low, maxNames(1))
                End If
            Else
                maxRes = Check3dsMaxVersion(curPreReq, curInstDir, low, maxNames(0))
            End If

            CheckPreRequisite = maxRes
        End If
    End Function

    Private Function Check3dsMaxVersion(minVer As String, cDir As String, low As Boolean, maxName As String) As Boolean
        Dim filepath As String = cDir + "\" + maxName

        'Return false if executable is not found
        If File.Exists(filepath) = False Then
            Check3dsMaxVersion = False
            Exit Function
        End If

        ' An empty string in maxName gives the path cDir & "\", which fails the File.Exists check
        ' above.
        Dim MaxInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(filepath)
        'Versions are compared number by number
        Dim MaxNumbers As New Version(MaxInfo.FileMajorPart, MaxInfo.FileMinorPart, MaxInfo.FileBuildPart, MaxInfo.FilePrivatePart)

        'Set current product version to global var
        CurrentVersion = MaxInfo.FileVersion

        'Check if we just want a lower version
        If low = True Then
            If MaxNumbers < New Version(minVer) Then
                Check3dsMaxVersion = True
            Else
                Check3dsMaxVersion = False
            End If
        Else
            If MaxNumbers >= New Version(minVer) Then
                Check3dsMaxVersion = True
            Else
                Check3dsMaxVersion = False
            End If
        End If
    End Function

    'Create HTML segment for a pre-requisite issue
    Public Sub CreatePreRequisiteLogSection(curBit As String, curPreReq As String)
        Dim curBitText As String = "32 Bit"
        If curBit = PLATFORM_64BIT Then
            curBitText = "64 Bit"
        End If

        Dim maxFlavor As String = "Autodesk 3ds Max"
        If SetupFlavor = MAX_DES Then
            maxFlavor = "Autodesk 3ds Max Design"
        End If


        LogUser("<p>Package Pre-requisite is not fulfilled:</p>")
        LogUser("<p>" + maxFlavor + ",&nbsp; " + curBitText + "<br />")
        LogUser("&nbsp;&nbsp;&nbsp; Version installed: " + CurrentVersion + "<br />")
        LogUser("&nbsp;&nbsp;&nbsp; Minimum version required: " + curPreReq + "</p>")
        LogUser("<p>To fix the problem, please update your product on Autodesk.com:</p>")
        LogUser("<p><a href='http://www.autodesk.com/3dsmax-support'>Autodesk 3ds Max</a> /")
        LogUser("<a href='http://www.autodesk.com/3dsmaxdesign-support'>Autodesk 3ds Max Design</a></p>")
        LogUser("<br />")
        'If multiple messages are displayed then separation is added
        LogUser("<br />")
    End Sub

    'Create HTML segment for a 3ds Max not found
    Public Sub LogMaxNotFound(curText As String)
        LogUser("<br />")
        LogUser("<P>" & curText & "</P>")
        LogUser("<br />")
    End Sub

    Public Sub GetGUIDFromLanguageCode(CurFlavor As String)
        'NOTE: 64 bit GUID stored in REGISTRY under WOW6432Node - always the same regardless of OS architecture
        'GUID For Max 2017

        If CurFlavor = MAX_ENT Then
            ' An empty 32 bit GUID makes SeekProductCode32 report not found and GetMaxInstDirFromGUID
            ' leave InstDirx64 unchanged.
            GUIDx86 = ""
            GUIDx64 = "{52B37EC7-D836-0410-0264-3C24BCED2010}"
        Else
            GUIDx86 = ""
            GUIDx64 = "{52B37EC7-D836-0410-0364-3C24BCED2010}"
        End If

    End Sub

    'Get install location based on GUID
    Public Sub GetMaxInstDirFromGUID(cGUID As String)
        ' GetValue needs the full hive path while OpenSubKey takes a path under LocalMachine, so
        ' both forms are kept.
        Dim strRegPath As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" & cGUID
        Dim strRegPath2 As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" & cGUID
        'Try to read the build folder
        If cGUID <> "" Then
            If Not (My.Computer.Registry.LocalMachine.OpenSubKey(strRegPath2) Is Nothing) Then
                ' The result always goes to InstDirx64; a missing InstallLocation value yields "".
                InstDirx64 = My.Computer.Registry.GetValue(strRegPath, "InstallLocation", "")
            End If
        End If
    End Sub

    'Check if the product code is registered for the 32 bit installer
    Public Function SeekProductCode32(cGUID As String) As Boolean
        Dim strRegPath As String = "SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\" & cGUID
        Dim strRegPath2 As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" & cGUID
        Dim foundit As Boolean = cGUID <> ""

        'If we are given an empty GUID it means we shouldnt be running this 32 bit installer
        If cGUID <> "" Then
            If OS64 = True Then
                If (My.Computer.Registry.LocalMachine.OpenSubKey(strRegPath) Is Nothing) Then
                    foundit = False
                End If
            Else
                If (My.Computer.Registry.LocalMachine.OpenSubKey(strRegPath2) Is Nothing) Then
                    foundit = False
                End If
            End If
        End If

        Return foundit
    End Function

    Public Function SeekProductCode64(cGUID As String) As Boolean
        Dim strRegPath As String = "SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\" & cGUID
        Dim strRegPath2 As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" & cGUID
        Dim foundit As Boolean = True

        'If we are given an empty GUID it means we shouldnt be running this 64 bit installer
        If cGUID <> "" Then
            If OS64 = True Then
                If (My.Computer.Registry.LocalMachine.OpenSubKey(strRegPath2) Is Nothing) Then
                    foundit = False
                End If
            Else
                ' A 64 bit product can't be present on a 32 bit system, so any non-empty GUID
                ' fails here.
                foundit = False
            End If
        End If

        Return foundit
    End Function

    'Identify if OS is 64 bit
    Public Function GetSystemOS() As Boolean
        ' The system's own bitness, also for a 32 bit process on 64 bit Windows
        GetSystemOS = Environment.Is64BitOperatingSystem
    End Function

#Region " Logging Section "
    Private UserLog As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\" & Application.ProductName & ".html"
    Private DebugLog As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\" & Application.ProductName & ".log"
    Private wLog As StreamWriter
    Private dLog As StreamWriter

    Public Sub StartLogFile()
        'Initiate empty log file
        OpenLogfile(False)
        'Enter session info
        dLog.WriteLine("------------------------------------------------------------------------------------------------------------------------------------------------------------")
        dLog.WriteLine(vbTab & vbTab & vbTab & Date.Now)
        dLog.WriteLine("------------------------------------------------------------------------------------------------------------------------------------------------------------")
        'Close log file so other applications can access it
        CloseLogFile()
    End Sub

    Private Sub OpenLogfile(Optional bAppend As Boolean = True)
        ' Both writers are reopened and closed on every LogUser or LogDebug call so the files stay
        ' readable by other programs between writes.
        wLog = My.Computer.FileSystem.OpenTextFileWriter(UserLog, bAppend, System.Text.Encoding.Unicode)
        dLog = My.Computer.FileSystem.OpenTextFileWriter(DebugLog, True, System.Text.Encoding.Unicode)
    End Sub

    Private Sub CloseLogFile()
        wLog.Close()
        dLog.Close()
        wLog = Nothing
        dLog = Nothing
    End Sub

    Private Function GetCurTime() As String
        'Get the current time to log component transfer.  
        GetCurTime = Date.Now.TimeOfDay.Hours.ToString & ":" & Date.Now.TimeOfDay.Minutes.ToString & ":" & Date.Now.TimeOfDay.Seconds.ToString & " - "
    End Function

    Public Sub LogDebug(PlainText As String)
        OpenLogfile()
        dLog.WriteLine(GetCurTime() & PlainText)
        CloseLogFile()
    End Sub

    Public Sub LogUser(PlainText As String)
        'Outputs the message
        OpenLogfile()
        wLog.WriteLine(PlainText)
        CloseLogFile()
    End Sub

    ''' <summary>
    ''' Appends only; StartLogFile must run first to empty the HTML file, and CloseUserLog last to
    ''' close the tags.
    ''' </summary>
    Public Sub StartUserLog()
        'Start new log file
        LogUser("<html>")
        LogUser("<head>")
        LogUser("<title>" & Application.ProductName & "</title>")
        LogUser("</head>")
        LogUser("<body>")
    End Sub

    Public Sub CloseUserLog()
        'Close the log file
        LogUser("</body>")
        LogUser("</html>")
    End Sub

#End Region

#End Region

End Module
