Namespace DorsaVan
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.ComponentModel.LicenseProviderAttribute(GetType(LicenseHost.AppLicenseProvider))> _
Partial Class FrmFactor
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
        Me.LblPrmMort = New System.Windows.Forms.Label()
        Me.LblSecMort = New System.Windows.Forms.Label()
        Me.LblIntRate = New System.Windows.Forms.Label()
        Me.CmbPrmMort = New System.Windows.Forms.ComboBox()
        Me.CmbSecMort = New System.Windows.Forms.ComboBox()
        Me.TbIntRate = New System.Windows.Forms.TextBox()
        Me.PercentLabel = New System.Windows.Forms.Label()
        Me.FrameAges = New System.Windows.Forms.Panel()
        Me.TbToAge = New System.Windows.Forms.TextBox()
        Me.TbSecAge = New System.Windows.Forms.TextBox()
        Me.TbPrmAge = New System.Windows.Forms.TextBox()
        Me.LblToAge = New System.Windows.Forms.Label()
        Me.LblSecAge = New System.Windows.Forms.Label()
        Me.LblPrmAge = New System.Windows.Forms.Label()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.FrameAges.SuspendLayout()
        Me.SuspendLayout()
        '
        'LblPrmMort
        '
        Me.LblPrmMort.AutoSize = True
        Me.LblPrmMort.Location = New System.Drawing.Point(12, 12)
        Me.LblPrmMort.Name = "LblPrmMort"
        Me.LblPrmMort.Size = New System.Drawing.Size(108, 13)
        Me.LblPrmMort.TabIndex = 0
        Me.LblPrmMort.Text = "Primary Mortality :"
        '
        'LblSecMort
        '
        Me.LblSecMort.AutoSize = True
        Me.LblSecMort.Location = New System.Drawing.Point(12, 39)
        Me.LblSecMort.Name = "LblSecMort"
        Me.LblSecMort.Size = New System.Drawing.Size(125, 13)
        Me.LblSecMort.TabIndex = 1
        Me.LblSecMort.Text = "Secondary Mortality :"
        '
        'LblIntRate
        '
        Me.LblIntRate.AutoSize = True
        Me.LblIntRate.Location = New System.Drawing.Point(12, 66)
        Me.LblIntRate.Name = "LblIntRate"
        Me.LblIntRate.Size = New System.Drawing.Size(63, 13)
        Me.LblIntRate.TabIndex = 2
        Me.LblIntRate.Text = "Interest Rate:"
        '
        'CmbPrmMort
        '
        Me.CmbPrmMort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbPrmMort.FormattingEnabled = True
        Me.CmbPrmMort.Location = New System.Drawing.Point(164, 9)
        Me.CmbPrmMort.Name = "CmbPrmMort"
        Me.CmbPrmMort.Size = New System.Drawing.Size(121, 21)
        Me.CmbPrmMort.TabIndex = 3
        '
        'CmbSecMort
        '
        Me.CmbSecMort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbSecMort.FormattingEnabled = True
        Me.CmbSecMort.Location = New System.Drawing.Point(164, 36)
        Me.CmbSecMort.Name = "CmbSecMort"
        Me.CmbSecMort.Size = New System.Drawing.Size(121, 21)
        Me.CmbSecMort.TabIndex = 4
        '
        'TbIntRate
        '
        Me.TbIntRate.Location = New System.Drawing.Point(164, 63)
        Me.TbIntRate.Name = "TbIntRate"
        Me.TbIntRate.Size = New System.Drawing.Size(60, 20)
        Me.TbIntRate.TabIndex = 5
        '
        'PercentLabel
        '
        Me.PercentLabel.AutoSize = True
        Me.PercentLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PercentLabel.Location = New System.Drawing.Point(224, 66)
        Me.PercentLabel.Name = "LblPct"
        Me.PercentLabel.Size = New System.Drawing.Size(16, 13)
        Me.PercentLabel.TabIndex = 6
        Me.PercentLabel.Text = "%"
        '
        'FrameAges
        '
        Me.FrameAges.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FrameAges.Controls.Add(Me.TbToAge)
        Me.FrameAges.Controls.Add(Me.TbSecAge)
        Me.FrameAges.Controls.Add(Me.TbPrmAge)
        Me.FrameAges.Controls.Add(Me.LblToAge)
        Me.FrameAges.Controls.Add(Me.LblSecAge)
        Me.FrameAges.Controls.Add(Me.LblPrmAge)
        Me.FrameAges.Location = New System.Drawing.Point(15, 96)
        Me.FrameAges.Name = "FrameAges"
        Me.FrameAges.Size = New System.Drawing.Size(270, 92)
        Me.FrameAges.TabIndex = 7
        '
        'TbToAge
        '
        Me.TbToAge.Location = New System.Drawing.Point(195, 62)
        Me.TbToAge.Name = "TbToAge"
        Me.TbToAge.Size = New System.Drawing.Size(60, 20)
        Me.TbToAge.TabIndex = 5
        '
        'TbSecAge
        '
        Me.TbSecAge.Location = New System.Drawing.Point(195, 35)
        Me.TbSecAge.Name = "TbSecAge"
        Me.TbSecAge.Size = New System.Drawing.Size(60, 20)
        Me.TbSecAge.TabIndex = 4
        '
        'TbPrmAge
        '
        Me.TbPrmAge.Location = New System.Drawing.Point(195, 8)
        Me.TbPrmAge.Name = "TbPrmAge"
        Me.TbPrmAge.Size = New System.Drawing.Size(60, 20)
        Me.TbPrmAge.TabIndex = 3
        '
        'LblToAge
        '
        Me.LblToAge.AutoSize = True
        Me.LblToAge.Location = New System.Drawing.Point(12, 65)
        Me.LblToAge.Name = "LblToAge"
        Me.LblToAge.Size = New System.Drawing.Size(144, 13)
        Me.LblToAge.TabIndex = 2
        Me.LblToAge.Text = "Age to End Valuation Data :"
        '
        'LblSecAge
        '
        Me.LblSecAge.AutoSize = True
        Me.LblSecAge.Location = New System.Drawing.Point(12, 38)
        Me.LblSecAge.Name = "LblSecAge"
        Me.LblSecAge.Size = New System.Drawing.Size(79, 13)
        Me.LblSecAge.TabIndex = 1
        Me.LblSecAge.Text = "Secondary Age"
        '
        'LblPrmAge
        '
        Me.LblPrmAge.AutoSize = True
        Me.LblPrmAge.Location = New System.Drawing.Point(12, 11)
        Me.LblPrmAge.Name = "LblPrmAge"
        Me.LblPrmAge.Size = New System.Drawing.Size(62, 13)
        Me.LblPrmAge.TabIndex = 0
        Me.LblPrmAge.Text = "Primary Age"
        '
        'BtnOK
        '
        Me.BtnOK.Location = New System.Drawing.Point(15, 200)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(75, 23)
        Me.BtnOK.TabIndex = 8
        Me.BtnOK.Text = "&OK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(210, 200)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 23)
        Me.BtnCancel.TabIndex = 9
        Me.BtnCancel.Text = "&Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'FrmFactor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(300, 231)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.FrameAges)
        Me.Controls.Add(Me.PercentLabel)
        Me.Controls.Add(Me.TbIntRate)
        Me.Controls.Add(Me.CmbSecMort)
        Me.Controls.Add(Me.CmbPrmMort)
        Me.Controls.Add(Me.LblIntRate)
        Me.Controls.Add(Me.LblSecMort)
        Me.Controls.Add(Me.LblPrmMort)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmFactor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FrmFactor"
        Me.FrameAges.ResumeLayout(False)
        Me.FrameAges.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LblPrmMort As System.Windows.Forms.Label
    Friend WithEvents LblSecMort As System.Windows.Forms.Label
    Friend WithEvents LblIntRate As System.Windows.Forms.Label
    Friend WithEvents CmbPrmMort As System.Windows.Forms.ComboBox
    Friend WithEvents CmbSecMort As System.Windows.Forms.ComboBox
    Friend WithEvents TbIntRate As System.Windows.Forms.TextBox
    Friend WithEvents PercentLabel As System.Windows.Forms.Label
    Friend WithEvents FrameAges As System.Windows.Forms.Panel
    Friend WithEvents TbToAge As System.Windows.Forms.TextBox
    Friend WithEvents TbSecAge As System.Windows.Forms.TextBox
    Friend WithEvents TbPrmAge As System.Windows.Forms.TextBox
    Friend WithEvents LblToAge As System.Windows.Forms.Label
    Friend WithEvents LblSecAge As System.Windows.Forms.Label
    Friend WithEvents LblPrmAge As System.Windows.Forms.Label
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
End Class
End Namespace
