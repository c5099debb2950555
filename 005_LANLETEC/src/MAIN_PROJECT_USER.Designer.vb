<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MAIN_PROJECT_USER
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
        Me.LabUser = New System.Windows.Forms.Label()
        Me.User = New System.Windows.Forms.TextBox()
        Me.LabPaswoord = New System.Windows.Forms.Label()
        Me.Paswoord = New System.Windows.Forms.TextBox()
        Me.butOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LabUser
        '
        Me.LabUser.Location = New System.Drawing.Point(12, 15)
        Me.LabUser.Name = "LabUser"
        Me.LabUser.Size = New System.Drawing.Size(100, 20)
        Me.LabUser.TabIndex = 0
        Me.LabUser.Text = "Gebruiker"
        '
        'User
        '
        Me.User.Location = New System.Drawing.Point(118, 12)
        Me.User.Name = "User"
        Me.User.Size = New System.Drawing.Size(220, 22)
        Me.User.TabIndex = 1
        '
        'LabPaswoord
        '
        Me.LabPaswoord.Location = New System.Drawing.Point(12, 45)
        Me.LabPaswoord.Name = "LabPaswoord"
        Me.LabPaswoord.Size = New System.Drawing.Size(100, 20)
        Me.LabPaswoord.TabIndex = 2
        Me.LabPaswoord.Text = "Paswoord"
        '
        'Paswoord
        '
        Me.Paswoord.Location = New System.Drawing.Point(118, 42)
        Me.Paswoord.Name = "Paswoord"
        Me.Paswoord.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.Paswoord.Size = New System.Drawing.Size(220, 22)
        Me.Paswoord.TabIndex = 3
        '
        'butOK
        '
        Me.butOK.Location = New System.Drawing.Point(263, 75)
        Me.butOK.Name = "butOK"
        Me.butOK.Size = New System.Drawing.Size(75, 25)
        Me.butOK.TabIndex = 4
        Me.butOK.Text = "OK"
        Me.butOK.UseVisualStyleBackColor = True
        '
        'MAIN_PROJECT_USER
        '
        Me.AcceptButton = Me.butOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(352, 112)
        Me.Controls.Add(Me.butOK)
        Me.Controls.Add(Me.Paswoord)
        Me.Controls.Add(Me.LabPaswoord)
        Me.Controls.Add(Me.User)
        Me.Controls.Add(Me.LabUser)
        Me.Name = "MAIN_PROJECT_USER"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MAIN_PROJECT_USER"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabUser As System.Windows.Forms.Label
    Friend WithEvents User As System.Windows.Forms.TextBox
    Friend WithEvents LabPaswoord As System.Windows.Forms.Label
    Friend WithEvents Paswoord As System.Windows.Forms.TextBox
    Friend WithEvents butOK As System.Windows.Forms.Button
End Class
