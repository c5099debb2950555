<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JAVESCRIPTclass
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
        Me.WB = New JINTBROWSER.JintBrowser()
        Me.SuspendLayout()
        '
        'WB
        '
        Me.WB.Location = New System.Drawing.Point(11, 11)
        Me.WB.Margin = New System.Windows.Forms.Padding(2)
        Me.WB.MinimumSize = New System.Drawing.Size(15, 16)
        Me.WB.Name = "WB"
        Me.WB.Size = New System.Drawing.Size(196, 206)
        Me.WB.TabIndex = 4
        Me.WB.Url = New System.Uri("http://c", System.UriKind.Absolute)
        '
        'JAVESCRIPTforMERGE
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(446, 266)
        Me.Controls.Add(Me.WB)
        Me.Name = "JAVESCRIPTforMERGE"
        Me.Text = "JAVESCRIPTforMERGE"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WB As JINTBROWSER.JintBrowser
End Class
