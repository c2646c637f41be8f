<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EULA
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtLicense = New System.Windows.Forms.TextBox()
        Me.butAccept = New System.Windows.Forms.Button()
        Me.butDecline = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtLicense
        '
        Me.txtLicense.Location = New System.Drawing.Point(12, 12)
        Me.txtLicense.Multiline = True
        Me.txtLicense.Name = "txtLicense"
        Me.txtLicense.ReadOnly = True
        Me.txtLicense.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtLicense.Size = New System.Drawing.Size(560, 300)
        Me.txtLicense.TabIndex = 0
        '
        'butAccept
        '
        Me.butAccept.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.butAccept.Location = New System.Drawing.Point(416, 326)
        Me.butAccept.Name = "butAccept"
        Me.butAccept.Size = New System.Drawing.Size(75, 23)
        Me.butAccept.TabIndex = 1
        Me.butAccept.Text = "&Accept"
        Me.butAccept.UseVisualStyleBackColor = True
        '
        'butDecline
        '
        Me.butDecline.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.butDecline.Location = New System.Drawing.Point(497, 326)
        Me.butDecline.Name = "butDecline"
        Me.butDecline.Size = New System.Drawing.Size(75, 23)
        Me.butDecline.TabIndex = 2
        Me.butDecline.Text = "&Cancel"
        Me.butDecline.UseVisualStyleBackColor = True
        '
        'EULA
        '
        Me.AcceptButton = Me.butAccept
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.butDecline
        Me.ClientSize = New System.Drawing.Size(584, 361)
        Me.Controls.Add(Me.butDecline)
        Me.Controls.Add(Me.butAccept)
        Me.Controls.Add(Me.txtLicense)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EULA"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "License Agreement"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtLicense As System.Windows.Forms.TextBox
    Friend WithEvents butAccept As System.Windows.Forms.Button
    Friend WithEvents butDecline As System.Windows.Forms.Button
End Class
