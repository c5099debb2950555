<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DEVELOPERClass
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
        Me.butRETURN = New System.Windows.Forms.Button()
        Me.TB = New System.Windows.Forms.TextBox()
        Me.butGENRESPONSES = New System.Windows.Forms.Button()
        Me.butGENDAGEBOEKEN = New System.Windows.Forms.Button()
        Me.butXML2CSV = New System.Windows.Forms.Button()
        Me.butSPSSVERGELIJK = New System.Windows.Forms.Button()
        Me.butXML2CSVPIVOT = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'butRETURN
        '
        Me.butRETURN.BackColor = System.Drawing.SystemColors.Control
        Me.butRETURN.Location = New System.Drawing.Point(12, 12)
        Me.butRETURN.Name = "butRETURN"
        Me.butRETURN.Size = New System.Drawing.Size(132, 30)
        Me.butRETURN.TabIndex = 130
        Me.butRETURN.Text = "Return"
        Me.butRETURN.UseVisualStyleBackColor = False
        '
        'TB
        '
        Me.TB.Location = New System.Drawing.Point(150, 12)
        Me.TB.Multiline = True
        Me.TB.Name = "TB"
        Me.TB.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TB.Size = New System.Drawing.Size(135, 63)
        Me.TB.TabIndex = 169
        '
        'butGENRESPONSES
        '
        Me.butGENRESPONSES.Location = New System.Drawing.Point(12, 153)
        Me.butGENRESPONSES.Name = "butGENRESPONSES"
        Me.butGENRESPONSES.Size = New System.Drawing.Size(132, 30)
        Me.butGENRESPONSES.TabIndex = 171
        Me.butGENRESPONSES.Text = "Gen responses"
        Me.butGENRESPONSES.UseVisualStyleBackColor = True
        '
        'butGENDAGEBOEKEN
        '
        Me.butGENDAGEBOEKEN.Location = New System.Drawing.Point(12, 189)
        Me.butGENDAGEBOEKEN.Name = "butGENDAGEBOEKEN"
        Me.butGENDAGEBOEKEN.Size = New System.Drawing.Size(132, 30)
        Me.butGENDAGEBOEKEN.TabIndex = 172
        Me.butGENDAGEBOEKEN.Text = "Gen Dagboeken"
        Me.butGENDAGEBOEKEN.UseVisualStyleBackColor = True
        '
        'butXML2CSV
        '
        Me.butXML2CSV.Location = New System.Drawing.Point(12, 225)
        Me.butXML2CSV.Name = "butXML2CSV"
        Me.butXML2CSV.Size = New System.Drawing.Size(132, 30)
        Me.butXML2CSV.TabIndex = 173
        Me.butXML2CSV.Text = "XML naar CSV"
        Me.butXML2CSV.UseVisualStyleBackColor = True
        '
        'butSPSSVERGELIJK
        '
        Me.butSPSSVERGELIJK.Location = New System.Drawing.Point(12, 261)
        Me.butSPSSVERGELIJK.Name = "butSPSSVERGELIJK"
        Me.butSPSSVERGELIJK.Size = New System.Drawing.Size(132, 50)
        Me.butSPSSVERGELIJK.TabIndex = 175
        Me.butSPSSVERGELIJK.Text = "VERGELIJK MET SPSS"
        Me.butSPSSVERGELIJK.UseVisualStyleBackColor = True
        '
        'butXML2CSVPIVOT
        '
        Me.butXML2CSVPIVOT.Location = New System.Drawing.Point(12, 332)
        Me.butXML2CSVPIVOT.Name = "butXML2CSVPIVOT"
        Me.butXML2CSVPIVOT.Size = New System.Drawing.Size(132, 64)
        Me.butXML2CSVPIVOT.TabIndex = 176
        Me.butXML2CSVPIVOT.Text = "XML naar CSV PIVOT"
        Me.butXML2CSVPIVOT.UseVisualStyleBackColor = True
        '
        'MAIN_ADMIN_PC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1119, 495)
        Me.ControlBox = False
        Me.Controls.Add(Me.butXML2CSVPIVOT)
        Me.Controls.Add(Me.butSPSSVERGELIJK)
        Me.Controls.Add(Me.butXML2CSV)
        Me.Controls.Add(Me.butGENDAGEBOEKEN)
        Me.Controls.Add(Me.butGENRESPONSES)
        Me.Controls.Add(Me.TB)
        Me.Controls.Add(Me.butRETURN)
        Me.Name = "MAIN_ADMIN_PC"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MAIN_TESTEDITOR"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents butRETURN As System.Windows.Forms.Button
    Friend WithEvents TB As System.Windows.Forms.TextBox
    Friend WithEvents butGENRESPONSES As System.Windows.Forms.Button
    Friend WithEvents butGENDAGEBOEKEN As System.Windows.Forms.Button
    Friend WithEvents butXML2CSV As System.Windows.Forms.Button
    Friend WithEvents butSPSSVERGELIJK As System.Windows.Forms.Button
    Friend WithEvents butXML2CSVPIVOT As System.Windows.Forms.Button
End Class
