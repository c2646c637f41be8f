' Drives a Windows Forms patch installer from the settings in Setup.xml. On load it reads the
' Main/Setup options and the localized captions, then checks through GenSub whether the target
' product is registered for 64-bit. It then either reports a missing or mismatched product, or
' installs each fix listed under the 64-bit platform node. Each method that reads Setup.xml loads
' the file again from disk, so the file must stay in place for the whole run. Several steps write
' shared GenSub state (language, flavor, OS flag, GUIDs, install directory) that later steps read,
' so SetupBoot must run before CheckMachine, and HackUninstallGuid must run before
' GenSub.InstDirx64 is used.
Imports System.Xml

Public Class Setup
    ''' <summary>
    ''' This is a relative path, so it resolves against the process's current directory;
    ''' ExtractPatch, by contrast, finds patch files under Application.StartupPath.
    ''' </summary>
    Private SetupFile As String = "Setup.xml"
    Private SetupName As String
    Private SetupPreReq As String
    Private SetupPreReqLow As String
    Private Instx86 As Boolean
    Private Instx64 As Boolean
    Private showEULA As Boolean
    ''' <summary>
    ''' SetupBoot sets this to false, and it becomes true only when EnableDeployment equals TRUE in
    ''' any letter case.
    ''' </summary>
    Private DeploymentEnabled As Boolean
    ''' <summary>
    ''' When false, Setup_Load skips the option screen and starts installing right away.
    ''' </summary>
    Private ShowNext As Boolean
    ''' <summary>
    ''' When false, StartInstallation ends the process as soon as the fixes are installed, instead
    ''' of showing a Finish button.
    ''' </summary>
    Private ShowFinish As Boolean
    Private BackImage As String
    ''' <summary>
    ''' Holds one uninstall GUID, or two separated by a semicolon; HackUninstallGuid and
    ''' HackSeekProdCode try the first and fall back to the second.
    ''' </summary>
    Private ProductGUID As String
    Private MainColor As String
    ''' <summary>
    ''' Passed to every GenSub.CheckPreRequisite call along with the install directory.
    ''' </summary>
    Private MaxExename As String
    ''' <summary>
    ''' Default folder-dialog prompt; it is replaced by the Text of UI control id 5 when that text
    ''' is non-empty.
    ''' </summary>
    Private BrowseFolderDesc As String = "Select folder to extract patches for deployment"
    ''' <summary>
    ''' Set once installation finishes, so the Cancel/Finish handler knows the user log was already
    ''' closed.
    ''' </summary>
    Private InstallRan As Boolean

    'setup flow #1 - startup (Setup_Load)
    '--> setupboot
    '   --> get xml setup options
    '   --> update interface (name, background, disabled buttons, etc...)
    '   --> run setup log and bit enum log

    'setup flow #2 - check machine
    '--> check max bit version
    '   --> get localized fields if present

    'setup flow #3 - present options

    'setup flow #4 - start and run install
    '--> figure max bit installation

    Private Sub Setup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Both logs are opened first because SetupBoot already writes debug entries.
        GenSub.StartLogFile()

        GenSub.StartUserLog()

        SetupBoot()

        ' The license dialog appears before the main form; cancelling it exits with code 1 before
        ' any machine check runs.
        If EULA.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
            Environment.Exit(1)
        End If

        ' Next and Cancel stay hidden while the machine is checked and the final layout is
        ' applied.
        ControlsVisibility(False)
        ' The form is shown explicitly so it is visible during the checks, since Load runs before
        ' the form is first displayed.
        Me.Show()

        ' Sets Instx64 from the registered product codes; every branch below depends on it.
        CheckMachine()

        'check if the 64bit product is present
        If Instx64 Then
            ' Besides checking, this resolves GenSub.InstDirx64 through HackUninstallGuid; a false
            ' result means the user has already seen the error dialog.
            If CheckSetupPreRequisite() Then
                ' Grows the form from the 500-pixel height set by SetupBoot, to make room for the
                ' bottom row that FormatAllForm places at y 505 to 509.
                Me.MaximumSize = New Size(860, 540)
                Me.Height = 533

                FormatAllForm()

                If DeploymentEnabled Then
                    butDeployment.Visible = True
                Else
                    butDeployment.Visible = False
                End If

                'check if we need to show the options dialog
                ControlsVisibility(ShowNext)
                ' With showNext false, the form acts as an unattended installer: the buttons stay
                ' hidden and installation starts inside Load.
                If Not ShowNext Then
                    FormatForInstall()
                    StartInstallation()
                End If
            Else
                ' End stops the process at once, so the user log is closed first.
                GenSub.CloseUserLog()
                End
            End If
        Else
            ' Reached when no 64-bit product code matched; the user is told what is missing before
            ' the process ends.
            CurFlavorNotPresent()
            GenSub.CloseUserLog()
            End
        End If
    End Sub

    ''' <summary>
    ''' Sets GenSub.InstDirx64 from the GUID list. With exactly two entries, such as A;B, A is tried
    ''' first and B is used only if A leaves the directory empty. With one entry, or with three or
    ''' more, only the first entry is used.
    ''' </summary>
    Private Sub HackUninstallGuid()
        'In case of two Uninstall GUIDs in xml file, use the first one and fall back to the second if no install dir is found
        Dim GUIDList() = ProductGUID.Split(New [Char]() {";"})

        If GUIDList.Count() = 2 Then
            GenSub.GetMaxInstDirFromGUID(GUIDList(0))
            If String.IsNullOrEmpty(GenSub.InstDirx64) Then
                GenSub.GetMaxInstDirFromGUID(GUIDList(1))
            End If
        Else
            GenSub.GetMaxInstDirFromGUID(GUIDList(0))
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the PreReq check passes for the resolved 64-bit install directory.
    ''' Otherwise it builds one message from error ids 5, 6, 7 or 8, and 9, asks a Yes/No question,
    ''' and returns False.
    ''' </summary>
    Private Function CheckSetupPreRequisite() As Boolean
        Dim ErrorMessage As String = ""
        Dim ErrorMessageArray(1) As String
        Dim curErrorMessage As String

        ' Must run first, because the CheckPreRequisite call below reads GenSub.InstDirx64.
        HackUninstallGuid()

        If Instx64 Then
            ' Passes False in the position where InstallCurrentBit passes True for its PreReqLow
            ' check.
            If Not GenSub.CheckPreRequisite(SetupPreReq, GenSub.InstDirx64, GenSub.PLATFORM_64BIT, False, MaxExename) Then
                GenSub.CreatePreRequisiteLogSection(GenSub.PLATFORM_64BIT, SetupPreReq)
                'localized error message (selects on setup flavor)
                curErrorMessage = GetLocalizedErrorsOnly("5") + vbCrLf
                ' The product-name prefix depends on the flavor read from Setup.xml; message 5
                ' supplies the rest of the sentence.
                If GenSub.SetupFlavor = GenSub.MAX_DES Then
                    ErrorMessage = ErrorMessage + "Autodesk 3ds Max Design " + curErrorMessage
                Else
                    ErrorMessage = ErrorMessage + "Autodesk 3ds Max " + curErrorMessage
                End If
            End If
        End If

        'check if error message found and present to user
        If Not ErrorMessage = "" Then
            ' Message layout: prefix line, blank line, message 6, two blank lines, message 7 or 8,
            ' blank line, then the text of message 9.
            ErrorMessage = ErrorMessage + vbCrLf
            ErrorMessage = ErrorMessage + GetLocalizedErrorsOnly("6") + vbCrLf + vbCrLf

            'localized error message (selects on setup flavor)
            If GenSub.SetupFlavor = GenSub.MAX_DES Then
                curErrorMessage = GetLocalizedErrorsOnly("8") + vbCrLf
            Else
                curErrorMessage = GetLocalizedErrorsOnly("7") + vbCrLf
            End If

            ErrorMessage = ErrorMessage + curErrorMessage + vbCrLf

            ' Message 9 supplies both the closing text and the dialog title, and its text is
            ' placed after everything built above.
            ErrorMessageArray = GetLocalizedErrors("9")
            ErrorMessageArray(0) = ErrorMessage + ErrorMessageArray(0)

            If MsgBox(ErrorMessageArray(0), MsgBoxStyle.YesNo, ErrorMessageArray(1)) = MsgBoxResult.Yes Then
                Try
                    ' The same message 7 or 8 text shown to the user, without its line break, is
                    ' what gets started on Yes, so it must be something Process.Start can open. Any
                    ' failure is ignored and setup still stops.
                    Process.Start(curErrorMessage.TrimEnd())
                Catch ex As Exception

                End Try
            End If
            ' Either answer returns False, so Setup_Load closes the log and ends.
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Resets the form to its small pre-check layout, then reads Setup.xml, applies the name and
    ''' background, and logs boot data; GenSub.OS64 is set before LogBootData reports it.
    ''' </summary>
    Private Sub SetupBoot()
        DeploymentEnabled = False
        Me.Height = 500
        Me.MaximumSize = New Size(860, 500)

        'clear text
        lblProgress.Text = ""

        'set buttons to vanish for the first tick
        lblName.Visible = False

        GenSub.OS64 = GenSub.GetSystemOS()

        butDeployment.Visible = False

        'getting progress bar ready
        prgData.Visible = False

        '2 - get setup options from xml file
        GetSetupOptions()

        '3 - update interface (name, background, disabled buttons)
        SetupStartUI()

        '4 - log boot info
        LogBootData()
    End Sub

    ''' <summary>
    ''' Reads the attributes of the Main/Setup element. If that element is missing, distrib is
    ''' Nothing and the first GetAttribute throws, so Setup.xml must contain it.
    ''' </summary>
    Private Sub GetSetupOptions()
        Dim MainXmlDoc As New XmlDocument()
        Dim distrib As XmlElement

        'get setup options
        MainXmlDoc.Load(SetupFile)

        'get setup options
        distrib = MainXmlDoc.SelectSingleNode("Main/Setup")

        GenSub.SetupLanguage = distrib.GetAttribute("Lang")
        GenSub.SetupFlavor = distrib.GetAttribute("Flavor")
        ' These two lines convert attribute text to Boolean through VB's implicit conversion, so
        ' the values must read like True or False.
        ShowNext = distrib.GetAttribute("showNext")
        ShowFinish = distrib.GetAttribute("showFinish")
        BackImage = distrib.GetAttribute("Image")
        SetupName = distrib.GetAttribute("Name")
        ProductGUID = distrib.GetAttribute("UninstallGUID")
        MainColor = distrib.GetAttribute("color")

        ' Any value other than TRUE (in any case), including a missing one, leaves the false set
        ' by SetupBoot.
        If UCase(distrib.GetAttribute("EnableDeployment")) = "TRUE" Then
            DeploymentEnabled = True
        End If
        SetupPreReq = distrib.GetAttribute("PreReq")
        SetupPreReqLow = distrib.GetAttribute("PreReqLow")
        ' Convert.ToBoolean accepts only True or False, in any case and with surrounding white
        ' space ignored.
        showEULA = Convert.ToBoolean(distrib.GetAttribute("EULA"))
        MaxExename = distrib.GetAttribute("maxExe")
    End Sub

    ''' <summary>
    ''' The label appears only when Name is non-empty. MainColor must then be something
    ''' ColorTranslator.FromHtml accepts, such as #FF0000 or a color name.
    ''' </summary>
    Private Sub SetupStartUI()
        If Not SetupName = "" Then
            lblName.Text = SetupName
            lblName.Top = 10
            ' Right-aligns the auto-sized name after its text is set.
            lblName.Left = Me.Width - lblName.Width - 7
            lblName.Visible = True
            lblName.ForeColor = System.Drawing.ColorTranslator.FromHtml(MainColor)
        End If

        'background
        If Not String.IsNullOrEmpty(BackImage) Then
            ' ImageLayout.None draws the image at its natural size from the top-left corner; the
            ' image path is relative, like SetupFile.
            Me.BackgroundImageLayout = ImageLayout.None
            Me.BackgroundImage = Image.FromFile(BackImage)
        End If
    End Sub

    ''' <summary>
    ''' Sets Instx64 using the same GUID-list rule as HackUninstallGuid: with two entries, the
    ''' second is checked only if the first is not registered.
    ''' </summary>
    Private Sub HackSeekProdCode()

        Dim GUIDList() = ProductGUID.Split(New [Char]() {";"})

        If GUIDList.Count() = 2 Then
            Instx64 = GenSub.SeekProductCode64(GUIDList(0))
            If Instx64 = False Then
                Instx64 = GenSub.SeekProductCode64(GUIDList(1))
            End If
        Else
            Instx64 = GenSub.SeekProductCode64(GUIDList(0))
        End If
    End Sub

    ''' <summary>
    ''' The localized captions are loaded before the product check so that LogCheckMachine can log
    ''' them together with the result.
    ''' </summary>
    Private Sub CheckMachine()
        GetLocalizedUI()

        HackSeekProdCode()

        LogCheckMachine()

    End Sub

    ''' <summary>
    ''' Loads captions from the Main/UI/Control elements with ids 2 to 5. Each of the four elements
    ''' must exist, because its attribute is read without a check. For id 5, an empty Text keeps the
    ''' default folder prompt.
    ''' </summary>
    Private Sub GetLocalizedUI()
        Dim MainXmlDoc As New XmlDocument()
        Dim distrib As XmlElement

        'search for explicit tags / fields
        MainXmlDoc.Load(SetupFile)

        'accordingly to the codes required in xml in interface there are the following tags
        'tags:
        'next = id 2
        distrib = MainXmlDoc.SelectSingleNode("Main/UI/Control[@id=2]")
        butNext.Text = distrib.GetAttribute("Text")

        'cancel = id 3
        distrib = MainXmlDoc.SelectSingleNode("Main/UI/Control[@id=3]")
        butCancel.Text = distrib.GetAttribute("Text")

        'deploy button = id 4
        distrib = MainXmlDoc.SelectSingleNode("Main/UI/Control[@id=4]")
        butDeployment.Text = distrib.GetAttribute("Text")

        'deploy explorer = id 5
        distrib = MainXmlDoc.SelectSingleNode("Main/UI/Control[@id=5]")
        If Not distrib.GetAttribute("Text") = "" Then
            BrowseFolderDesc = distrib.GetAttribute("Text")

        End If
    End Sub

    '-----------------------------------------------
    'error management section
    '------------------------


    Private Sub CurFlavorNotPresent()
        ' Picks the flavor opposite to the one being installed and looks up that flavor's GUIDs.
        ' It then shows error 2 or 1 if that other flavor is installed, depending on which flavor
        ' it is, or error 0 if neither is.
        Dim NewFlavor As String
        Dim OtherFlavorInstalled(1) As Boolean
        Dim ErrorMessages(1) As String

        GenSub.LogDebug("No " + GenSub.SetupFlavor + " found on machine. Checking for other Flavor")

        'if no desired flavor is installed. Check for a different flavor installation to notify user
        If GenSub.SetupFlavor = GenSub.MAX_ENT Then
            NewFlavor = GenSub.MAX_DES
        Else
            ' Any flavor other than MAX_ENT, including an unrecognized value, leads to MAX_ENT
            ' being checked.
            NewFlavor = GenSub.MAX_ENT
        End If

        ' Fills GenSub.GUIDx86 and GUIDx64 for the other flavor; the two seek calls below read
        ' them, so this call must come first.
        GenSub.GetGUIDFromLanguageCode(NewFlavor)

        OtherFlavorInstalled(0) = GenSub.SeekProductCode32(GenSub.GUIDx86)
        OtherFlavorInstalled(1) = GenSub.SeekProductCode64(GenSub.GUIDx64)

        GenSub.LogDebug("Other Flavor (" + NewFlavor + ") 32bit product code = " + GenSub.GUIDx86)
        GenSub.LogDebug("Other Flavor (" + NewFlavor + ") 64bit product code = " + GenSub.GUIDx64)

        GenSub.LogDebug("Other Flavor (" + NewFlavor + ") 32bit product installed = " & OtherFlavorInstalled(0))
        GenSub.LogDebug("Other Flavor (" + NewFlavor + ") 64bit product installed = " & OtherFlavorInstalled(1))

        ' Or here is a non-short-circuit Boolean OR, so finding either bitness counts as
        ' installed.
        If OtherFlavorInstalled(0) Or OtherFlavorInstalled(1) Then
            ' NewFlavor names what was found, so MAX_ENT here means this package targets MAX_DES
            ' while the other product is present, which gives error 2.
            If NewFlavor = GenSub.MAX_ENT Then
                ErrorMessages = GetLocalizedErrors("2")
                GenSub.LogDebug("User has Max installed but running Design package")
                GenSub.LogMaxNotFound(ErrorMessages(0))
            Else
                ErrorMessages = GetLocalizedErrors("1")
                GenSub.LogDebug("User has Design installed but running Max package")
                GenSub.LogMaxNotFound(ErrorMessages(0))
            End If
        Else
            GenSub.LogDebug("No Max/MaxDesign installation on user machine")
            If GenSub.SetupFlavor = GenSub.MAX_ENT Then
                ' The log gets a fixed English sentence, while the user later sees localized
                ' message 0.
                GenSub.LogMaxNotFound("Autodesk 3ds Max must be installed before running this package.")
            Else
                GenSub.LogMaxNotFound("Autodesk 3ds Max Design must be installed before running this package.")
            End If
            ErrorMessages = GetLocalizedErrors("0")
        End If

        ' Every branch leaves a two-element array of Text and TitleBar, so the message box
        ' receives both.
        MsgBox(ErrorMessages(0), MsgBoxStyle.Critical, ErrorMessages(1))
    End Sub

    Private Function GetLocalizedErrors(ByVal CurId As String) As String()
        Dim ErrMsgArray(1) As String
        Dim MainXmlDoc As New XmlDocument()
        Dim distrib As XmlElement

        MainXmlDoc.Load(SetupFile)
        ' The id is placed inside single quotes in the XPath, so it must not contain an
        ' apostrophe; if no message matches, distrib is Nothing.
        distrib = MainXmlDoc.SelectSingleNode("Main/ErrorCodes/Message[@id='" + CurId + "']")
        ErrMsgArray(0) = distrib.GetAttribute("Text")
        ErrMsgArray(1) = distrib.GetAttribute("TitleBar")
        GenSub.LogDebug("Localized Error Message = " + ErrMsgArray(0) + " / TitleBar = " + ErrMsgArray(1))

        Return ErrMsgArray
    End Function

    ''' <summary>
    ''' Same lookup as GetLocalizedErrors, but returns only Text, for messages that are combined
    ''' into longer sentences.
    ''' </summary>
    Private Function GetLocalizedErrorsOnly(ByVal CurId As String) As String
        Dim MainXmlDoc As New XmlDocument()
        Dim distrib As XmlElement
        Dim ErrMessage As String

        MainXmlDoc.Load(SetupFile)
        distrib = MainXmlDoc.SelectSingleNode("Main/ErrorCodes/Message[@id='" + CurId + "']")
        ErrMessage = distrib.GetAttribute("Text")
        GenSub.LogDebug("Localized Error Message = " & ErrMessage)
        Return ErrMessage
    End Function
    '------------------------------------
    'END of error management section
    '------------------------------------
    Private Sub StartInstallation()
        'logging
        HackUninstallGuid()
        ' HackUninstallGuid runs again just above, so the install directory is resolved here as
        ' well as at load; LogInstallStart then records it.
        LogInstallStart()

        'Preparing the app
        Me.TopMost = False
        ' DoEvents lets pending paint messages run, so the TopMost change and the progress bar
        ' shown by FormatForInstall appear before the blocking install loop.
        Application.DoEvents()

        ' Only the 64-bit platform node is installed, into the directory found from the uninstall
        ' GUID.
        InstallCurrentBit(GenSub.PLATFORM_64BIT, GenSub.InstDirx64)

        ' The log is closed here, before the Finish screen, which is why butCancel_Click checks
        ' InstallRan.
        GenSub.CloseUserLog()
        InstallRan = True

        'if setup supports installation end, else close popup
        If ShowFinish = False Then
            End
        Else
            lblProgress.Visible = False
            prgData.Visible = False

            ' Cancel is reused as Finish; its click handler ends the process.
            butCancel.Text = "Finish"
            butCancel.Visible = True
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Walks the child elements of Main/&lt;curBit&gt; in document order, skipping comments, and
    ''' runs each fix whose checks pass. The order is PreReq, then PreReqLow only if PreReq passed,
    ''' then SkipInstalled. An empty attribute skips its check, so an element with none of them set
    ''' is run.
    ''' </summary>
    Private Sub InstallCurrentBit(ByVal curBit As String, ByVal curInstDir As String)
        Dim buildlist As XmlNodeList
        Dim bldelement As XmlElement
        Dim bldnode As XmlNode
        Dim bldarray(6) As String
        Dim SilentState, InstallFix As Boolean

        GenSub.LogDebug("Installing " + curBit + " fixes")

        Dim appxmldoc As New XmlDocument()

        appxmldoc.Load(SetupFile)

        buildlist = appxmldoc.SelectNodes("Main/" + curBit + "/*")

        For Each bldnode In buildlist
            If Not bldnode.NodeType = XmlNodeType.Comment Then
                ' Both flags are reset for each element so that one fix's result never carries
                ' over to the next.
                SilentState = False
                InstallFix = True

                ' Each non-comment child is taken as an element so that its attributes can be
                ' read.
                bldelement = bldnode
                bldarray(0) = bldelement.GetAttribute("File")
                bldarray(1) = bldelement.GetAttribute("Silent")
                bldarray(2) = bldelement.GetAttribute("PreReq")
                bldarray(3) = bldelement.GetAttribute("PreReqLow")
                bldarray(4) = bldelement.GetAttribute("SkipInstalled")
                bldarray(5) = bldelement.GetAttribute("progressDisplay")
                bldarray(6) = bldelement.GetAttribute("color")

                'debug logging
                GenSub.LogDebug("Fix Details:")
                GenSub.LogDebug("    File = " + bldarray(0))
                GenSub.LogDebug("    Silent = " + bldarray(1))
                GenSub.LogDebug("    PreRequisite = " + bldarray(2))
                GenSub.LogDebug("    PreRequisiteLow = " + bldarray(3))
                GenSub.LogDebug("    SkipInstalled = " + bldarray(4))
                GenSub.LogDebug("    Progress Test = " + bldarray(5))
                GenSub.LogDebug("    Color = " + bldarray(6))
                'end of debug logging

                'check required field
                If Not bldarray(2) = "" Then
                    InstallFix = GenSub.CheckPreRequisite(bldarray(2), curInstDir, curBit, False, MaxExename)
                    GenSub.LogDebug("PreRequisite check = " & InstallFix)
                End If

                'check the low prerequisite only if the prerequisite passed
                If InstallFix And Not (bldarray(3) = "") Then
                    InstallFix = GenSub.CheckPreRequisite(bldarray(3), curInstDir, curBit, True, MaxExename)
                    GenSub.LogDebug("PreRequisiteLow check = " & InstallFix)
                End If

                'check to reinstall any patch
                'if skipinstalled = false we wanted not to check and reinstall it
                If InstallFix And Not bldarray(4) = "" Then
                    ' The attribute text is compared with True through VB conversion, so it must
                    ' read True or False. False leaves InstallFix unchanged, so an already
                    ' installed patch runs again.
                    If bldarray(4) = True Then
                        'if patch found installed we dont want to reinstall it
                        InstallFix = Not GenSub.CheckPatchInstalled(bldarray(0))
                        GenSub.LogDebug("SkipInstalled check = " & InstallFix)
                    End If
                End If

                'add progress in interface and fix installation
                If InstallFix Then
                    lblProgress.Text = bldarray(5)
                    ' lblProgress auto-sizes, so its width is only correct after Text is set above.
                    lblProgress.Left = Width / 2 - (lblProgress.Width / 2)
                    ' Each fix sets its own progress text color, in HTML form.
                    lblProgress.ForeColor = System.Drawing.ColorTranslator.FromHtml(bldarray(6))
                    Application.DoEvents()

                    ' Only Yes, in any case, passes True to RunCurrentFix; any other value,
                    ' including empty, passes False.
                    If UCase(bldarray(1)) = "YES" Then
                        SilentState = True
                    End If
                    GenSub.RunCurrentFix(bldarray(0), SilentState)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Shared toggle for Next and Cancel; the Deployment button's visibility is handled separately.
    ''' </summary>
    Private Sub ControlsVisibility(ByVal curState As Boolean)
        butCancel.Visible = curState
        butNext.Visible = curState
    End Sub

    ''' <summary>
    ''' Hides all three buttons, including Deployment, so nothing can be cancelled or extracted
    ''' during installation, and shows the progress bar.
    ''' </summary>
    Private Sub FormatForInstall()
        butCancel.Visible = False
        butNext.Visible = False

        prgData.Visible = True
        butDeployment.Visible = False
    End Sub

    ''' <summary>
    ''' Next follows the same path as an unattended setup, once Setup_Load has finished.
    ''' </summary>
    Private Sub butNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butNext.Click
        FormatForInstall()

        StartInstallation()
    End Sub

    Private Sub butCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCancel.Click
        ' After an installation the user log is already closed.
        If Not InstallRan Then
            GenSub.LogDebug("User cancelled installation")
            GenSub.CloseUserLog()
        Else
            GenSub.LogDebug("User finished installation")
        End If
        End
    End Sub

    ''' <summary>
    ''' Positions assume the 860 by 533 form set in Setup_Load. Next spans 693 to 768 and Cancel
    ''' spans 774 to 849 at the right edge. The progress bar spans 12 to 848.
    ''' </summary>
    Private Sub FormatAllForm()
        'formating button next
        butNext.Top = 505
        butNext.Left = 693
        butNext.Size = New System.Drawing.Size(75, 23)
        butNext.MaximumSize = New System.Drawing.Size(75, 40)

        'formating button cancel
        butCancel.Top = 505
        butCancel.Left = 774
        butCancel.Size = New System.Drawing.Size(75, 23)
        butCancel.MaximumSize = New System.Drawing.Size(75, 40)

        'formating progress bar
        prgData.Left = 12
        prgData.Top = 509
        prgData.Size = New System.Drawing.Size(836, 16)
        prgData.MaximumSize = New System.Drawing.Size(836, 16)

        ' Deployment sits over the left end of the progress bar; FormatForInstall hides Deployment
        ' when it shows the bar.
        butDeployment.Top = butCancel.Top
        butDeployment.Left = prgData.Left
        butDeployment.Size = New System.Drawing.Size(75, 23)
        butDeployment.MaximumSize = New System.Drawing.Size(75, 40)
    End Sub

    '--------------------------
    'logging
    '--------------------------
    Private Sub LogBootData()
        ' Written during SetupBoot, after GetSetupOptions has filled in the language and flavor.
        GenSub.LogDebug("Platform is x64 = " & GenSub.OS64)
        GenSub.LogDebug("Setup Language = " + GenSub.SetupLanguage)
        GenSub.LogDebug("Setup Flavor = " + GenSub.SetupFlavor)
        GenSub.LogDebug("Setup Name = " + SetupName)
    End Sub

    Private Sub LogCheckMachine()
        GenSub.LogDebug("Control (2) = " + butNext.Text)
        GenSub.LogDebug("Control (3) = " + butCancel.Text)
        GenSub.LogDebug("Product Code 64bit = " + GenSub.GUIDx64)
        GenSub.LogDebug("64bit Flavor Installed = " & Instx64)
        GenSub.LogDebug("3dsMax Exe name = " + MaxExename)
    End Sub

    Private Sub LogInstallStart()
        GenSub.LogDebug("InstallDir 64bit = " + GenSub.InstDirx64)
    End Sub

    ''' <summary>
    ''' Copies the patches marked for deployment into a folder the user picks, then disables the
    ''' button; a cancelled dialog leaves it enabled.
    ''' </summary>
    Private Sub butDeployment_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butDeployment.Click
        Dim UserPath As String
        UserPath = GetSavePath()

        If Not UserPath = "" Then
            ExtractPatch(UserPath, GenSub.PLATFORM_64BIT)
            butDeployment.Enabled = False
        End If
    End Sub

    Private Function GetSavePath() As String
        ' Clears the previous selection so the dialog does not reopen at an earlier folder.
        fbdBrowse.SelectedPath = ""
        fbdBrowse.Description = BrowseFolderDesc
        ' Any result other than Cancel, such as OK, is taken as a chosen folder.
        If Not fbdBrowse.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
            GetSavePath = fbdBrowse.SelectedPath
        Else
            GetSavePath = ""
        End If
    End Function

    ''' <summary>
    ''' Uses the same child list as InstallCurrentBit, but only copies elements whose Deployment is
    ''' TRUE in any case. Each file goes from the startup folder into UserPath under its bare name,
    ''' overwriting existing files. Each copy has its own Try, so a failed copy is logged and the
    ''' loop continues.
    ''' </summary>
    Private Sub ExtractPatch(ByVal UserPath As String, ByVal curBit As String)
        Dim buildlist As XmlNodeList
        Dim bldelement As XmlElement
        Dim bldnode As XmlNode
        Dim bldarray(1) As String

        GenSub.LogDebug("Extracting " + curBit + " fixes")

        Dim appxmldoc As New XmlDocument()

        appxmldoc.Load(SetupFile)

        buildlist = appxmldoc.SelectNodes("Main/" + curBit + "/*")

        For Each bldnode In buildlist
            If Not bldnode.NodeType = XmlNodeType.Comment Then
                bldelement = bldnode
                bldarray(0) = bldelement.GetAttribute("File")
                bldarray(1) = bldelement.GetAttribute("Deployment")

                'debug logging
                GenSub.LogDebug("Extract Details:")
                GenSub.LogDebug("    File = " + bldarray(0))
                GenSub.LogDebug("    Deployment = " + bldarray(1))
                'end of debug logging

                'check that deployment is not disabled
                If UCase(bldarray(1)) = "TRUE" Then
                    'get proper patch names
                    Try

                        ' Example: File x64\fix.msp with UserPath C:\Out gives savePath
                        ' C:\Out\fix.msp, while the source stays at StartupPath\x64\fix.msp.
                        Dim savePath As String = UserPath + "\" + GetMSPName(bldarray(0))

                        Dim stpPath As String = Windows.Forms.Application.StartupPath + "\" + bldarray(0)

                        'copy to selected path
                        GenSub.LogDebug("Copying " + stpPath + " To " + savePath)
                        My.Computer.FileSystem.CopyFile(stpPath, savePath, True)

                    Catch ex As Exception
                        GenSub.LogDebug(ex.Message)
                    End Try
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the text after the last backslash. For a\b\c.msp, InStrRev gives 4 and the length is
    ''' 9, so Right takes 5 characters and returns c.msp.
    ''' </summary>
    Private Function GetMSPName(ByVal curPath As String) As String
        'curpath is the path to extract the msp file
        Dim NameIndex As Integer

        ' Splits on backslash only. A name with no backslash is returned unchanged.
        NameIndex = InStrRev(curPath, "\")
        If Not NameIndex = 0 Then
            GetMSPName = Strings.Right(curPath, Len(curPath) - NameIndex)
        Else
            GetMSPName = curPath
        End If
    End Function
End Class
