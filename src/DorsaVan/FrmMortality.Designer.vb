Namespace DorsaVan
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.ComponentModel.LicenseProvider(GetType(LicenseHost.AppLicenseProvider))> _
Partial Class FrmMortality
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
        Me.FrameTableType = New System.Windows.Forms.Panel()
        Me.LblComposeProjQx2 = New System.Windows.Forms.Label()
        Me.LblComposeProjQx = New System.Windows.Forms.Label()
        Me.CmbStandard = New System.Windows.Forms.ComboBox()
        Me.ObPrj = New System.Windows.Forms.RadioButton()
        Me.ObCus = New System.Windows.Forms.RadioButton()
        Me.ObStd = New System.Windows.Forms.RadioButton()
        Me.FrameQxRange = New System.Windows.Forms.Panel()
        Me.LblQxRangeName = New System.Windows.Forms.Label()
        Me.TbQxRangeName = New System.Windows.Forms.TextBox()
        Me.CmbQxRangeName = New System.Windows.Forms.ComboBox()
        Me.ObNewRange = New System.Windows.Forms.RadioButton()
        Me.ObExistingRange = New System.Windows.Forms.RadioButton()
        Me.LblSpecifyRange = New System.Windows.Forms.Label()
        Me.FrameProjQx = New System.Windows.Forms.Panel()
        Me.FrameOptions = New System.Windows.Forms.Panel()
        Me.CmbRound = New System.Windows.Forms.ComboBox()
        Me.TbProjYear = New System.Windows.Forms.TextBox()
        Me.TbBaseYear = New System.Windows.Forms.TextBox()
        Me.LblRound = New System.Windows.Forms.Label()
        Me.LblProjYear = New System.Windows.Forms.Label()
        Me.LblBaseYear = New System.Windows.Forms.Label()
        Me.FrameScale = New System.Windows.Forms.Panel()
        Me.CmbScaleRange = New System.Windows.Forms.ComboBox()
        Me.CmbScaleTable = New System.Windows.Forms.ComboBox()
        Me.ObCustomScale = New System.Windows.Forms.RadioButton()
        Me.ObStandardScale = New System.Windows.Forms.RadioButton()
        Me.LblScaleTable = New System.Windows.Forms.Label()
        Me.FrameBase = New System.Windows.Forms.Panel()
        Me.CmbBaseRange = New System.Windows.Forms.ComboBox()
        Me.CmbBaseTable = New System.Windows.Forms.ComboBox()
        Me.ObCustomBase = New System.Windows.Forms.RadioButton()
        Me.ObStandardBase = New System.Windows.Forms.RadioButton()
        Me.LblBaseTable = New System.Windows.Forms.Label()
        Me.FrameProjType = New System.Windows.Forms.Panel()
        Me.Ob2Dimensional = New System.Windows.Forms.RadioButton()
        Me.ObGenerational = New System.Windows.Forms.RadioButton()
        Me.ObStatic = New System.Windows.Forms.RadioButton()
        Me.LblTableType = New System.Windows.Forms.Label()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.LblNewMortRangeMsg = New System.Windows.Forms.Label()
        Me.FrameTableType.SuspendLayout
        Me.FrameQxRange.SuspendLayout
        Me.FrameProjQx.SuspendLayout
        Me.FrameOptions.SuspendLayout
        Me.FrameScale.SuspendLayout
        Me.FrameBase.SuspendLayout
        Me.FrameProjType.SuspendLayout
        Me.SuspendLayout
        '
        'FrameTableType
        '
        Me.FrameTableType.Controls.Add(Me.LblComposeProjQx2)
        Me.FrameTableType.Controls.Add(Me.LblComposeProjQx)
        Me.FrameTableType.Controls.Add(Me.CmbStandard)
        Me.FrameTableType.Controls.Add(Me.ObPrj)
        Me.FrameTableType.Controls.Add(Me.ObCus)
        Me.FrameTableType.Controls.Add(Me.ObStd)
        Me.FrameTableType.Location = New System.Drawing.Point(12, 12)
        Me.FrameTableType.Name = "FrameTableType"
        Me.FrameTableType.Size = New System.Drawing.Size(417, 92)
        Me.FrameTableType.TabIndex = 0
        '
        'LblComposeProjQx2
        '
        Me.LblComposeProjQx2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblComposeProjQx2.Location = New System.Drawing.Point(70, 50)
        Me.LblComposeProjQx2.Name = "LblComposeProjQx2"
        Me.LblComposeProjQx2.Size = New System.Drawing.Size(277, 36)
        Me.LblComposeProjQx2.TabIndex = 5
        Me.LblComposeProjQx2.Text = "(each tab composes a separate table, then those individual tables are connected v"& _ 
    "ertically into a single table)"
        Me.LblComposeProjQx2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'LblComposeProjQx
        '
        Me.LblComposeProjQx.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblComposeProjQx.Location = New System.Drawing.Point(250, 14)
        Me.LblComposeProjQx.Name = "LblComposeProjQx"
        Me.LblComposeProjQx.Size = New System.Drawing.Size(347, 36)
        Me.LblComposeProjQx.TabIndex = 4
        Me.LblComposeProjQx.Text = "Compose projection scale(s) based on the following table (tab)"
        Me.LblComposeProjQx.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'CmbStandard
        '
        Me.CmbStandard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbStandard.FormattingEnabled = true
        Me.CmbStandard.Location = New System.Drawing.Point(220, 10)
        Me.CmbStandard.Name = "CmbStandard"
        Me.CmbStandard.Size = New System.Drawing.Size(121, 21)
        Me.CmbStandard.TabIndex = 3
        '
        'ObPrj
        '
        Me.ObPrj.AutoSize = true
        Me.ObPrj.Location = New System.Drawing.Point(10, 56)
        Me.ObPrj.Name = "ObPrj"
        Me.ObPrj.Size = New System.Drawing.Size(137, 17)
        Me.ObPrj.TabIndex = 2
        Me.ObPrj.TabStop = true
        Me.ObPrj.Text = "Compose a projection"
        Me.ObPrj.UseVisualStyleBackColor = true
        '
        'ObCus
        '
        Me.ObCus.AutoSize = true
        Me.ObCus.Location = New System.Drawing.Point(10, 33)
        Me.ObCus.Name = "ObCus"
        Me.ObCus.Size = New System.Drawing.Size(127, 17)
        Me.ObCus.TabIndex = 1
        Me.ObCus.TabStop = true
        Me.ObCus.Text = "Create a new table"
        Me.ObCus.UseVisualStyleBackColor = true
        '
        'ObStd
        '
        Me.ObStd.AutoSize = true
        Me.ObStd.Location = New System.Drawing.Point(10, 10)
        Me.ObStd.Name = "ObStd"
        Me.ObStd.Size = New System.Drawing.Size(135, 17)
        Me.ObStd.TabIndex = 0
        Me.ObStd.TabStop = true
        Me.ObStd.Text = "Use a standard table"
        Me.ObStd.UseVisualStyleBackColor = true
        '
        'FrameQxRange
        '
        Me.FrameQxRange.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FrameQxRange.Controls.Add(Me.LblQxRangeName)
        Me.FrameQxRange.Controls.Add(Me.TbQxRangeName)
        Me.FrameQxRange.Controls.Add(Me.CmbQxRangeName)
        Me.FrameQxRange.Controls.Add(Me.ObNewRange)
        Me.FrameQxRange.Controls.Add(Me.ObExistingRange)
        Me.FrameQxRange.Controls.Add(Me.LblSpecifyRange)
        Me.FrameQxRange.Location = New System.Drawing.Point(12, 110)
        Me.FrameQxRange.Name = "FrameQxRange"
        Me.FrameQxRange.Size = New System.Drawing.Size(417, 123)
        Me.FrameQxRange.TabIndex = 1
        '
        'LblQxRangeName
        '
        Me.LblQxRangeName.Location = New System.Drawing.Point(50, 79)
        Me.LblQxRangeName.Name = "LblQxRangeName"
        Me.LblQxRangeName.Size = New System.Drawing.Size(360, 34)
        Me.LblQxRangeName.TabIndex = 6
        Me.LblQxRangeName.Text = "Enter the name of the new table (defined range on the Tables worksheet)"
        Me.LblQxRangeName.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TbQxRangeName
        '
        Me.TbQxRangeName.Location = New System.Drawing.Point(222, 56)
        Me.TbQxRangeName.Name = "TbQxRangeName"
        Me.TbQxRangeName.Size = New System.Drawing.Size(188, 20)
        Me.TbQxRangeName.TabIndex = 5
        '
        'CmbQxRangeName
        '
        Me.CmbQxRangeName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbQxRangeName.FormattingEnabled = true
        Me.CmbQxRangeName.Location = New System.Drawing.Point(222, 33)
        Me.CmbQxRangeName.Name = "CmbQxRangeName"
        Me.CmbQxRangeName.Size = New System.Drawing.Size(188, 21)
        Me.CmbQxRangeName.TabIndex = 4
        '
        'ObNewRange
        '
        Me.ObNewRange.AutoSize = true
        Me.ObNewRange.Location = New System.Drawing.Point(10, 56)
        Me.ObNewRange.Name = "ObNewRange"
        Me.ObNewRange.Size = New System.Drawing.Size(109, 17)
        Me.ObNewRange.TabIndex = 2
        Me.ObNewRange.TabStop = true
        Me.ObNewRange.Text = "New table name"
        Me.ObNewRange.UseVisualStyleBackColor = true
        '
        'ObExistingRange
        '
        Me.ObExistingRange.AutoSize = true
        Me.ObExistingRange.Location = New System.Drawing.Point(10, 33)
        Me.ObExistingRange.Name = "ObExistingRange"
        Me.ObExistingRange.Size = New System.Drawing.Size(112, 17)
        Me.ObExistingRange.TabIndex = 1
        Me.ObExistingRange.TabStop = true
        Me.ObExistingRange.Text = "Existing table name"
        Me.ObExistingRange.UseVisualStyleBackColor = true
        '
        'LblSpecifyRange
        '
        Me.LblSpecifyRange.Location = New System.Drawing.Point(7, 9)
        Me.LblSpecifyRange.Name = "LblSpecifyRange"
        Me.LblSpecifyRange.Size = New System.Drawing.Size(403, 21)
        Me.LblSpecifyRange.TabIndex = 0
        Me.LblSpecifyRange.Text = "Specify the range on the Tables worksheet"
        Me.LblSpecifyRange.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'FrameProjQx
        '
        Me.FrameProjQx.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FrameProjQx.Controls.Add(Me.FrameOptions)
        Me.FrameProjQx.Controls.Add(Me.FrameScale)
        Me.FrameProjQx.Controls.Add(Me.FrameBase)
        Me.FrameProjQx.Controls.Add(Me.FrameProjType)
        Me.FrameProjQx.Location = New System.Drawing.Point(12, 239)
        Me.FrameProjQx.Name = "FrameProjQx"
        Me.FrameProjQx.Size = New System.Drawing.Size(417, 290)
        Me.FrameProjQx.TabIndex = 2
        '
        'FrameOptions
        '
        Me.FrameOptions.Controls.Add(Me.CmbRound)
        Me.FrameOptions.Controls.Add(Me.TbProjYear)
        Me.FrameOptions.Controls.Add(Me.TbBaseYear)
        Me.FrameOptions.Controls.Add(Me.LblRound)
        Me.FrameOptions.Controls.Add(Me.LblProjYear)
        Me.FrameOptions.Controls.Add(Me.LblBaseYear)
        Me.FrameOptions.Location = New System.Drawing.Point(3, 197)
        Me.FrameOptions.Name = "FrameOptions"
        Me.FrameOptions.Size = New System.Drawing.Size(407, 84)
        Me.FrameOptions.TabIndex = 3
        '
        'CmbRound
        '
        Me.CmbRound.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbRound.FormattingEnabled = true
        Me.CmbRound.Location = New System.Drawing.Point(304, 49)
        Me.CmbRound.Name = "CmbRound"
        Me.CmbRound.Size = New System.Drawing.Size(100, 21)
        Me.CmbRound.TabIndex = 7
        '
        'TbProjYear
        '
        Me.TbProjYear.Location = New System.Drawing.Point(304, 26)
        Me.TbProjYear.Name = "TbProjYear"
        Me.TbProjYear.Size = New System.Drawing.Size(100, 20)
        Me.TbProjYear.TabIndex = 4
        '
        'TbBaseYear
        '
        Me.TbBaseYear.Location = New System.Drawing.Point(304, 3)
        Me.TbBaseYear.Name = "TbBaseYear"
        Me.TbBaseYear.Size = New System.Drawing.Size(100, 20)
        Me.TbBaseYear.TabIndex = 3
        '
        'LblRound
        '
        Me.LblRound.AutoSize = true
        Me.LblRound.Location = New System.Drawing.Point(12, 52)
        Me.LblRound.Name = "LblRound"
        Me.LblRound.Size = New System.Drawing.Size(154, 13)
        Me.LblRound.TabIndex = 2
        Me.LblRound.Text = "Rounding precision (decimal)"
        '
        'LblProjYear
        '
        Me.LblProjYear.AutoSize = true
        Me.LblProjYear.Location = New System.Drawing.Point(12, 29)
        Me.LblProjYear.Name = "LblProjYear"
        Me.LblProjYear.Size = New System.Drawing.Size(134, 13)
        Me.LblProjYear.TabIndex = 1
        Me.LblProjYear.Text = "Projections through year:"
        '
        'LblBaseYear
        '
        Me.LblBaseYear.AutoSize = true
        Me.LblBaseYear.Location = New System.Drawing.Point(12, 6)
        Me.LblBaseYear.Name = "LblBaseYear"
        Me.LblBaseYear.Size = New System.Drawing.Size(96, 13)
        Me.LblBaseYear.TabIndex = 0
        Me.LblBaseYear.Text = "Base year (2000):"
        '
        'FrameScale
        '
        Me.FrameScale.Controls.Add(Me.CmbScaleRange)
        Me.FrameScale.Controls.Add(Me.CmbScaleTable)
        Me.FrameScale.Controls.Add(Me.ObCustomScale)
        Me.FrameScale.Controls.Add(Me.ObStandardScale)
        Me.FrameScale.Controls.Add(Me.LblScaleTable)
        Me.FrameScale.Location = New System.Drawing.Point(3, 131)
        Me.FrameScale.Name = "FrameScale"
        Me.FrameScale.Size = New System.Drawing.Size(407, 61)
        Me.FrameScale.TabIndex = 2
        '
        'CmbScaleRange
        '
        Me.CmbScaleRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbScaleRange.FormattingEnabled = true
        Me.CmbScaleRange.Location = New System.Drawing.Point(223, 32)
        Me.CmbScaleRange.Name = "CmbScaleRange"
        Me.CmbScaleRange.Size = New System.Drawing.Size(182, 21)
        Me.CmbScaleRange.TabIndex = 6
        '
        'CmbScaleTable
        '
        Me.CmbScaleTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbScaleTable.FormattingEnabled = true
        Me.CmbScaleTable.Location = New System.Drawing.Point(223, 9)
        Me.CmbScaleTable.Name = "CmbScaleTable"
        Me.CmbScaleTable.Size = New System.Drawing.Size(182, 21)
        Me.CmbScaleTable.TabIndex = 5
        '
        'ObCustomScale
        '
        Me.ObCustomScale.AutoSize = true
        Me.ObCustomScale.Location = New System.Drawing.Point(120, 32)
        Me.ObCustomScale.Name = "ObCustomScale"
        Me.ObCustomScale.Size = New System.Drawing.Size(60, 17)
        Me.ObCustomScale.TabIndex = 2
        Me.ObCustomScale.TabStop = true
        Me.ObCustomScale.Text = "Custom"
        Me.ObCustomScale.UseVisualStyleBackColor = true
        '
        'ObStandardScale
        '
        Me.ObStandardScale.AutoSize = true
        Me.ObStandardScale.Location = New System.Drawing.Point(120, 9)
        Me.ObStandardScale.Name = "ObStandardScale"
        Me.ObStandardScale.Size = New System.Drawing.Size(68, 17)
        Me.ObStandardScale.TabIndex = 1
        Me.ObStandardScale.TabStop = true
        Me.ObStandardScale.Text = "Standard"
        Me.ObStandardScale.UseVisualStyleBackColor = true
        '
        'LblScaleTable
        '
        Me.LblScaleTable.AutoSize = true
        Me.LblScaleTable.Location = New System.Drawing.Point(13, 11)
        Me.LblScaleTable.Name = "LblScaleTable"
        Me.LblScaleTable.Size = New System.Drawing.Size(60, 13)
        Me.LblScaleTable.TabIndex = 0
        Me.LblScaleTable.Text = "Scale table"
        '
        'FrameBase
        '
        Me.FrameBase.Controls.Add(Me.CmbBaseRange)
        Me.FrameBase.Controls.Add(Me.CmbBaseTable)
        Me.FrameBase.Controls.Add(Me.ObCustomBase)
        Me.FrameBase.Controls.Add(Me.ObStandardBase)
        Me.FrameBase.Controls.Add(Me.LblBaseTable)
        Me.FrameBase.Location = New System.Drawing.Point(3, 63)
        Me.FrameBase.Name = "FrameBase"
        Me.FrameBase.Size = New System.Drawing.Size(407, 61)
        Me.FrameBase.TabIndex = 1
        '
        'CmbBaseRange
        '
        Me.CmbBaseRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbBaseRange.FormattingEnabled = true
        Me.CmbBaseRange.Location = New System.Drawing.Point(223, 32)
        Me.CmbBaseRange.Name = "CmbBaseRange"
        Me.CmbBaseRange.Size = New System.Drawing.Size(182, 21)
        Me.CmbBaseRange.TabIndex = 6
        '
        'CmbBaseTable
        '
        Me.CmbBaseTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbBaseTable.FormattingEnabled = true
        Me.CmbBaseTable.Location = New System.Drawing.Point(223, 9)
        Me.CmbBaseTable.Name = "CmbBaseTable"
        Me.CmbBaseTable.Size = New System.Drawing.Size(182, 21)
        Me.CmbBaseTable.TabIndex = 5
        '
        'ObCustomBase
        '
        Me.ObCustomBase.AutoSize = true
        Me.ObCustomBase.Location = New System.Drawing.Point(120, 32)
        Me.ObCustomBase.Name = "ObCustomBase"
        Me.ObCustomBase.Size = New System.Drawing.Size(60, 17)
        Me.ObCustomBase.TabIndex = 2
        Me.ObCustomBase.TabStop = true
        Me.ObCustomBase.Text = "Custom"
        Me.ObCustomBase.UseVisualStyleBackColor = true
        '
        'ObStandardBase
        '
        Me.ObStandardBase.AutoSize = true
        Me.ObStandardBase.Location = New System.Drawing.Point(120, 9)
        Me.ObStandardBase.Name = "ObStandardBase"
        Me.ObStandardBase.Size = New System.Drawing.Size(68, 17)
        Me.ObStandardBase.TabIndex = 1
        Me.ObStandardBase.TabStop = true
        Me.ObStandardBase.Text = "Standard"
        Me.ObStandardBase.UseVisualStyleBackColor = true
        '
        'LblBaseTable
        '
        Me.LblBaseTable.AutoSize = true
        Me.LblBaseTable.Location = New System.Drawing.Point(13, 11)
        Me.LblBaseTable.Name = "LblBaseTable"
        Me.LblBaseTable.Size = New System.Drawing.Size(98, 13)
        Me.LblBaseTable.TabIndex = 0
        Me.LblBaseTable.Text = "Base mortality table"
        '
        'FrameProjType
        '
        Me.FrameProjType.Controls.Add(Me.Ob2Dimensional)
        Me.FrameProjType.Controls.Add(Me.ObGenerational)
        Me.FrameProjType.Controls.Add(Me.ObStatic)
        Me.FrameProjType.Controls.Add(Me.LblTableType)
        Me.FrameProjType.Location = New System.Drawing.Point(3, 16)
        Me.FrameProjType.Name = "FrameProjType"
        Me.FrameProjType.Size = New System.Drawing.Size(407, 41)
        Me.FrameProjType.TabIndex = 0
        '
        'Ob2Dimensional
        '
        Me.Ob2Dimensional.AutoSize = true
        Me.Ob2Dimensional.Location = New System.Drawing.Point(283, 12)
        Me.Ob2Dimensional.Name = "Ob2Dimensional"
        Me.Ob2Dimensional.Size = New System.Drawing.Size(91, 17)
        Me.Ob2Dimensional.TabIndex = 3
        Me.Ob2Dimensional.TabStop = true
        Me.Ob2Dimensional.Text = "Two-dimen."
        Me.Ob2Dimensional.UseVisualStyleBackColor = true
        '
        'ObGenerational
        '
        Me.ObGenerational.AutoSize = true
        Me.ObGenerational.Location = New System.Drawing.Point(183, 12)
        Me.ObGenerational.Name = "ObGenerational"
        Me.ObGenerational.Size = New System.Drawing.Size(85, 17)
        Me.ObGenerational.TabIndex = 2
        Me.ObGenerational.TabStop = true
        Me.ObGenerational.Text = "Generation"
        Me.ObGenerational.UseVisualStyleBackColor = true
        '
        'ObStatic
        '
        Me.ObStatic.AutoSize = true
        Me.ObStatic.Location = New System.Drawing.Point(108, 12)
        Me.ObStatic.Name = "ObStatic"
        Me.ObStatic.Size = New System.Drawing.Size(52, 17)
        Me.ObStatic.TabIndex = 1
        Me.ObStatic.TabStop = true
        Me.ObStatic.Text = "Static"
        Me.ObStatic.UseVisualStyleBackColor = true
        '
        'LblTableType
        '
        Me.LblTableType.AutoSize = true
        Me.LblTableType.Location = New System.Drawing.Point(13, 12)
        Me.LblTableType.Name = "LblTableType"
        Me.LblTableType.Size = New System.Drawing.Size(80, 13)
        Me.LblTableType.TabIndex = 0
        Me.LblTableType.Text = "Projection type"
        '
        'BtnOK
        '
        Me.BtnOK.Location = New System.Drawing.Point(12, 535)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(75, 23)
        Me.BtnOK.TabIndex = 3
        Me.BtnOK.Text = "OK"
        Me.BtnOK.UseVisualStyleBackColor = true
        '
        'BtnCancel
        '
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(354, 535)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 23)
        Me.BtnCancel.TabIndex = 4
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = true
        '
        'LblNewMortRangeMsg
        '
        Me.LblNewMortRangeMsg.Location = New System.Drawing.Point(210, 535)
        Me.LblNewMortRangeMsg.Name = "LblNewMortRangeMsg"
        Me.LblNewMortRangeMsg.Size = New System.Drawing.Size(417, 23)
        Me.LblNewMortRangeMsg.TabIndex = 5
        Me.LblNewMortRangeMsg.Text = "The name specifies the table on the Tables worksheet to be created."
        Me.LblNewMortRangeMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FrmMortality
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(436, 563)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.FrameProjQx)
        Me.Controls.Add(Me.FrameQxRange)
        Me.Controls.Add(Me.FrameTableType)
        Me.Controls.Add(Me.LblNewMortRangeMsg)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "FrmMortality"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FrmMortality"
        Me.FrameTableType.ResumeLayout(false)
        Me.FrameTableType.PerformLayout
        Me.FrameQxRange.ResumeLayout(false)
        Me.FrameQxRange.PerformLayout
        Me.FrameProjQx.ResumeLayout(false)
        Me.FrameOptions.ResumeLayout(false)
        Me.FrameOptions.PerformLayout
        Me.FrameScale.ResumeLayout(false)
        Me.FrameScale.PerformLayout
        Me.FrameBase.ResumeLayout(false)
        Me.FrameBase.PerformLayout
        Me.FrameProjType.ResumeLayout(false)
        Me.FrameProjType.PerformLayout
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents FrameTableType As System.Windows.Forms.Panel
    Friend WithEvents LblComposeProjQx2 As System.Windows.Forms.Label
    Friend WithEvents LblComposeProjQx As System.Windows.Forms.Label
    Friend WithEvents CmbStandard As System.Windows.Forms.ComboBox
    Friend WithEvents ObPrj As System.Windows.Forms.RadioButton
    Friend WithEvents ObCus As System.Windows.Forms.RadioButton
    Friend WithEvents ObStd As System.Windows.Forms.RadioButton
    Friend WithEvents FrameQxRange As System.Windows.Forms.Panel
    Friend WithEvents LblQxRangeName As System.Windows.Forms.Label
    Friend WithEvents TbQxRangeName As System.Windows.Forms.TextBox
    Friend WithEvents CmbQxRangeName As System.Windows.Forms.ComboBox
    Friend WithEvents ObNewRange As System.Windows.Forms.RadioButton
    Friend WithEvents ObExistingRange As System.Windows.Forms.RadioButton
    Friend WithEvents LblSpecifyRange As System.Windows.Forms.Label
    Friend WithEvents FrameProjQx As System.Windows.Forms.Panel
    Friend WithEvents FrameProjType As System.Windows.Forms.Panel
    Friend WithEvents Ob2Dimensional As System.Windows.Forms.RadioButton
    Friend WithEvents ObGenerational As System.Windows.Forms.RadioButton
    Friend WithEvents ObStatic As System.Windows.Forms.RadioButton
    Friend WithEvents LblTableType As System.Windows.Forms.Label
    Friend WithEvents FrameBase As System.Windows.Forms.Panel
    Friend WithEvents CmbBaseRange As System.Windows.Forms.ComboBox
    Friend WithEvents CmbBaseTable As System.Windows.Forms.ComboBox
    Friend WithEvents ObCustomBase As System.Windows.Forms.RadioButton
    Friend WithEvents ObStandardBase As System.Windows.Forms.RadioButton
    Friend WithEvents LblBaseTable As System.Windows.Forms.Label
    Friend WithEvents FrameOptions As System.Windows.Forms.Panel
    Friend WithEvents CmbRound As System.Windows.Forms.ComboBox
    Friend WithEvents TbProjYear As System.Windows.Forms.TextBox
    Friend WithEvents TbBaseYear As System.Windows.Forms.TextBox
    Friend WithEvents LblRound As System.Windows.Forms.Label
    Friend WithEvents LblProjYear As System.Windows.Forms.Label
    Friend WithEvents LblBaseYear As System.Windows.Forms.Label
    Friend WithEvents FrameScale As System.Windows.Forms.Panel
    Friend WithEvents CmbScaleRange As System.Windows.Forms.ComboBox
    Friend WithEvents CmbScaleTable As System.Windows.Forms.ComboBox
    Friend WithEvents ObCustomScale As System.Windows.Forms.RadioButton
    Friend WithEvents ObStandardScale As System.Windows.Forms.RadioButton
    Friend WithEvents LblScaleTable As System.Windows.Forms.Label
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents LblNewMortRangeMsg As System.Windows.Forms.Label
End Class
End Namespace
