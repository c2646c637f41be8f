''' <summary>
''' The child process of the tests whose job ends in End or Environment.Exit: starts the program in
''' the current folder, accepting the licence unless args(0) is "decline", then presses in order the
''' buttons that the other args name: "next", "deploy=FOLDER" (the folder dialog answered with FOLDER,
''' or cancelled when it is empty; the Deploy button's Enabled is printed after it) and "cancel".
''' </summary>
Module Driver
    Sub Main(args As String())
        Dim form As Setup = Package.Start(args(0) <> "decline")
        For Each arg As String In args.Skip(1)
            If arg = "next" Then form.butNext.PerformClick()
            If arg = "cancel" Then form.butCancel.PerformClick()
            If arg.StartsWith("deploy=") Then
                Dim folder As String = arg.Substring(7)
                Using New Answer(Sub(dialog)
                                     form.fbdBrowse.SelectedPath = folder
                                     dialog.DialogResult = If(folder = "", DialogResult.Cancel, DialogResult.OK)
                                 End Sub)
                    form.butDeployment.PerformClick()
                End Using
                Console.WriteLine(form.butDeployment.Enabled)
            End If
        Next
    End Sub
End Module
