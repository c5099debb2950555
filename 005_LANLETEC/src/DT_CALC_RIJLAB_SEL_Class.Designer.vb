<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DT_CALC_RIJLAB_SEL_Class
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
        Me.butOK = New System.Windows.Forms.Button()
        Me.butCATEGORIE = New System.Windows.Forms.Button()
        Me.txtFILTER = New System.Windows.Forms.TextBox()
        Me.lab1 = New System.Windows.Forms.Label()
        Me.pan = New System.Windows.Forms.Panel()
        Me.butSELECTALL = New System.Windows.Forms.Button()
        Me.butDESELECTALL = New System.Windows.Forms.Button()
        Me.butGENNUMCAT = New System.Windows.Forms.Button()
        Me.butLEEFTIJD = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'butOK
        '
        Me.butOK.Location = New System.Drawing.Point(9, 440)
        Me.butOK.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.butOK.Name = "butOK"
        Me.butOK.Size = New System.Drawing.Size(56, 20)
        Me.butOK.TabIndex = 1
        Me.butOK.Text = "OK"
        Me.butOK.UseVisualStyleBackColor = True
        '
        'butCATEGORIE
        '
        Me.butCATEGORIE.Location = New System.Drawing.Point(9, 7)
        Me.butCATEGORIE.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.butCATEGORIE.Name = "butCATEGORIE"
        Me.butCATEGORIE.Size = New System.Drawing.Size(307, 20)
        Me.butCATEGORIE.TabIndex = 2
        Me.butCATEGORIE.Text = "Categorie / data"
        Me.butCATEGORIE.UseVisualStyleBackColor = True
        '
        'txtFILTER
        '
        Me.txtFILTER.Location = New System.Drawing.Point(9, 49)
        Me.txtFILTER.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtFILTER.Name = "txtFILTER"
        Me.txtFILTER.Size = New System.Drawing.Size(160, 20)
        Me.txtFILTER.TabIndex = 3
        '
        'lab1
        '
        Me.lab1.AutoSize = True
        Me.lab1.Location = New System.Drawing.Point(9, 32)
        Me.lab1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lab1.Name = "lab1"
        Me.lab1.Size = New System.Drawing.Size(192, 13)
        Me.lab1.TabIndex = 4
        Me.lab1.Text = "type (een stuk) van de gevraagde label"
        '
        'pan
        '
        Me.pan.AutoScroll = True
        Me.pan.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pan.Location = New System.Drawing.Point(11, 79)
        Me.pan.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.pan.Name = "pan"
        Me.pan.Size = New System.Drawing.Size(353, 338)
        Me.pan.TabIndex = 5
        '
        'butSELECTALL
        '
        Me.butSELECTALL.Location = New System.Drawing.Point(368, 79)
        Me.butSELECTALL.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.butSELECTALL.Name = "butSELECTALL"
        Me.butSELECTALL.Size = New System.Drawing.Size(125, 20)
        Me.butSELECTALL.TabIndex = 6
        Me.butSELECTALL.Text = "Selecteer allemaal"
        Me.butSELECTALL.UseVisualStyleBackColor = True
        '
        'butDESELECTALL
        '
        Me.butDESELECTALL.Location = New System.Drawing.Point(368, 104)
        Me.butDESELECTALL.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.butDESELECTALL.Name = "butDESELECTALL"
        Me.butDESELECTALL.Size = New System.Drawing.Size(125, 20)
        Me.butDESELECTALL.TabIndex = 7
        Me.butDESELECTALL.Text = "Selecteer geen"
        Me.butDESELECTALL.UseVisualStyleBackColor = True
        '
        'butGENNUMCAT
        '
        Me.butGENNUMCAT.Location = New System.Drawing.Point(368, 129)
        Me.butGENNUMCAT.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.butGENNUMCAT.Name = "butGENNUMCAT"
        Me.butGENNUMCAT.Size = New System.Drawing.Size(125, 20)
        Me.butGENNUMCAT.TabIndex = 8
        Me.butGENNUMCAT.Text = "Pas waarden aan"
        Me.butGENNUMCAT.UseVisualStyleBackColor = True
        '
        'butLEEFTIJD
        '
        Me.butLEEFTIJD.Location = New System.Drawing.Point(368, 154)
        Me.butLEEFTIJD.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.butLEEFTIJD.Name = "butLEEFTIJD"
        Me.butLEEFTIJD.Size = New System.Drawing.Size(125, 20)
        Me.butLEEFTIJD.TabIndex = 9
        Me.butLEEFTIJD.Text = "Leeftijd categorien"
        Me.butLEEFTIJD.UseVisualStyleBackColor = True
        Me.butLEEFTIJD.Visible = False
        '
        'DT_CALC_RIJLAB_SEL_Class
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(504, 470)
        Me.ControlBox = False
        Me.Controls.Add(Me.butLEEFTIJD)
        Me.Controls.Add(Me.butGENNUMCAT)
        Me.Controls.Add(Me.butDESELECTALL)
        Me.Controls.Add(Me.butSELECTALL)
        Me.Controls.Add(Me.pan)
        Me.Controls.Add(Me.lab1)
        Me.Controls.Add(Me.txtFILTER)
        Me.Controls.Add(Me.butCATEGORIE)
        Me.Controls.Add(Me.butOK)
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Name = "DT_CALC_RIJLAB_SEL_Class"
        Me.Text = "RIJLABEL"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents butOK As Button
    Friend WithEvents butCATEGORIE As Button
    Friend WithEvents txtFILTER As TextBox
    Friend WithEvents lab1 As Label
    Friend WithEvents pan As Panel
    Friend WithEvents butSELECTALL As Button
    Friend WithEvents butDESELECTALL As Button
    Friend WithEvents butGENNUMCAT As Button
    Friend WithEvents butLEEFTIJD As Button
End Class
