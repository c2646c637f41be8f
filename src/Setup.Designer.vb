<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Setup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Setup))
        Me.butCancel = New System.Windows.Forms.Button()
        Me.butNext = New System.Windows.Forms.Button()
        Me.prgData = New System.Windows.Forms.ProgressBar()
        Me.lblName = New System.Windows.Forms.Label()
        Me.butDeployment = New System.Windows.Forms.Button()
        Me.fbdBrowse = New System.Windows.Forms.FolderBrowserDialog()
        Me.lblProgress = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'butCancel
        '
        Me.butCancel.AutoSize = True
        Me.butCancel.Location = New System.Drawing.Point(773, 505)
        Me.butCancel.Name = "butCancel"
        Me.butCancel.Size = New System.Drawing.Size(75, 23)
        Me.butCancel.TabIndex = 1
        Me.butCancel.Text = "&Cancel"
        Me.butCancel.UseVisualStyleBackColor = True
        '
        'butNext
        '
        Me.butNext.AutoSize = True
        Me.butNext.Location = New System.Drawing.Point(478, 505)
        Me.butNext.Name = "butNext"
        Me.butNext.Size = New System.Drawing.Size(75, 23)
        Me.butNext.TabIndex = 2
        Me.butNext.Text = "&Next"
        Me.butNext.UseVisualStyleBackColor = True
        '
        'prgData
        '
        Me.prgData.Location = New System.Drawing.Point(12, 509)
        Me.prgData.MarqueeAnimationSpeed = 25
        Me.prgData.Name = "prgData"
        Me.prgData.Size = New System.Drawing.Size(836, 17)
        Me.prgData.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.prgData.TabIndex = 3
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.BackColor = System.Drawing.Color.Transparent
        Me.lblName.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName.ForeColor = System.Drawing.Color.White
        Me.lblName.Location = New System.Drawing.Point(12, 455)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(168, 25)
        Me.lblName.TabIndex = 6
        Me.lblName.Text = "NFS Extension"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'butDeployment
        '
        Me.butDeployment.AutoSize = True
        Me.butDeployment.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butDeployment.Location = New System.Drawing.Point(12, 505)
        Me.butDeployment.Name = "butDeployment"
        Me.butDeployment.Size = New System.Drawing.Size(79, 23)
        Me.butDeployment.TabIndex = 7
        Me.butDeployment.Text = "Deploy"
        Me.butDeployment.UseVisualStyleBackColor = True
        '
        'lblProgress
        '
        Me.lblProgress.AutoSize = True
        Me.lblProgress.BackColor = System.Drawing.Color.Transparent
        Me.lblProgress.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProgress.Location = New System.Drawing.Point(403, 460)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(55, 16)
        Me.lblProgress.TabIndex = 8
        Me.lblProgress.Text = "Label1"
        '
        'Setup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(860, 540)
        Me.Controls.Add(Me.lblProgress)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.butDeployment)
        Me.Controls.Add(Me.butNext)
        Me.Controls.Add(Me.butCancel)
        Me.Controls.Add(Me.prgData)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Setup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Autodesk 3ds Max Setup Launcher"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents butCancel As System.Windows.Forms.Button
    Friend WithEvents butNext As System.Windows.Forms.Button
    Friend WithEvents prgData As System.Windows.Forms.ProgressBar
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents butDeployment As System.Windows.Forms.Button
    Friend WithEvents fbdBrowse As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lblProgress As System.Windows.Forms.Label
End Class
