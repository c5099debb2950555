<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RTF_Class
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
        Me.MYRTF = New System.Windows.Forms.RichTextBox()
        Me.butEND = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'MYRTF
        '
        Me.MYRTF.Location = New System.Drawing.Point(12, 44)
        Me.MYRTF.Name = "MYRTF"
        Me.MYRTF.Size = New System.Drawing.Size(100, 96)
        Me.MYRTF.TabIndex = 0
        Me.MYRTF.Text = ""
        '
        'butEND
        '
        Me.butEND.Location = New System.Drawing.Point(12, 13)
        Me.butEND.Name = "butEND"
        Me.butEND.Size = New System.Drawing.Size(75, 25)
        Me.butEND.TabIndex = 1
        Me.butEND.Text = "Hide"
        Me.butEND.UseVisualStyleBackColor = True
        '
        'RTF_Class
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(472, 359)
        Me.ControlBox = False
        Me.Controls.Add(Me.butEND)
        Me.Controls.Add(Me.MYRTF)
        Me.Name = "RTF_Class"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "RTF_Class"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MYRTF As System.Windows.Forms.RichTextBox
    Friend WithEvents butEND As System.Windows.Forms.Button
End Class
