Public Class EULA
    ''' <summary>
    ''' Relative path, so the licence text is found in the current directory, as Setup.xml is.
    ''' </summary>
    Private LicenseFile As String = "EULA.txt"

    Private Sub EULA_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtLicense.Text = System.IO.File.ReadAllText(LicenseFile)
    End Sub
End Class
