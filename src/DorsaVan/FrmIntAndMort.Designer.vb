Namespace DorsaVan
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmIntAndMort
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Для конструктора форм Windows Forms
    'Для его изменения используйте окно конструктора форм Windows Form.  
    'Не изменяйте его с помощью редактора исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FrameInterest = New System.Windows.Forms.GroupBox()
        Me.LbIntRate = New System.Windows.Forms.ListBox()
        Me.FrameIntRange = New System.Windows.Forms.Panel()
        Me.ObExistingRange = New System.Windows.Forms.RadioButton()
        Me.ObNewRange = New System.Windows.Forms.RadioButton()
        Me.CmbIntRangeName = New System.Windows.Forms.ComboBox()
        Me.TbIntRangeName = New System.Windows.Forms.TextBox()
        Me.LblIntRangeName = New System.Windows.Forms.Label()
        Me.FrameMortality = New System.Windows.Forms.GroupBox()
        Me.LblDef = New System.Windows.Forms.Label()
        Me.LblImm = New System.Windows.Forms.Label()
        Me.LblPrm = New System.Windows.Forms.Label()
        Me.LblSec = New System.Windows.Forms.Label()
        Me.BtnPrmDef = New System.Windows.Forms.Button()
        Me.BtnPrmImm = New System.Windows.Forms.Button()
        Me.BtnSecDef = New System.Windows.Forms.Button()
        Me.BtnSecImm = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.BtnOk = New System.Windows.Forms.Button()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.FrameInterest.SuspendLayout()
        Me.FrameIntRange.SuspendLayout()
        Me.FrameMortality.SuspendLayout()
        Me.SuspendLayout()
        '
        'FrameInterest
        '
        Me.FrameInterest.Controls.Add(Me.FrameIntRange)
        Me.FrameInterest.Controls.Add(Me.LbIntRate)
        Me.FrameInterest.Location = New System.Drawing.Point(6, 9)
        Me.FrameInterest.Name = "FrameInterest"
        Me.FrameInterest.Size = New System.Drawing.Size(529, 211)
        Me.FrameInterest.TabIndex = 0
        Me.FrameInterest.TabStop = False
        Me.FrameInterest.Text = "Выбор процентной ставки"
        '
        'LbIntRate
        '
        Me.LbIntRate.FormattingEnabled = True
        Me.LbIntRate.Location = New System.Drawing.Point(15, 19)
        Me.LbIntRate.Name = "LbIntRate"
        Me.LbIntRate.Size = New System.Drawing.Size(303, 82)
        Me.LbIntRate.TabIndex = 0
        '
        'FrameIntRange
        '
        Me.FrameIntRange.Controls.Add(Me.LblIntRangeName)
        Me.FrameIntRange.Controls.Add(Me.TbIntRangeName)
        Me.FrameIntRange.Controls.Add(Me.CmbIntRangeName)
        Me.FrameIntRange.Controls.Add(Me.ObNewRange)
        Me.FrameIntRange.Controls.Add(Me.ObExistingRange)
        Me.FrameIntRange.Location = New System.Drawing.Point(15, 116)
        Me.FrameIntRange.Name = "FrameIntRange"
        Me.FrameIntRange.Size = New System.Drawing.Size(507, 96)
        Me.FrameIntRange.TabIndex = 1
        '
        'ObExistingRange
        '
        Me.ObExistingRange.AutoSize = True
        Me.ObExistingRange.Location = New System.Drawing.Point(11, 3)
        Me.ObExistingRange.Name = "ObExistingRange"
        Me.ObExistingRange.Size = New System.Drawing.Size(112, 17)
        Me.ObExistingRange.TabIndex = 0
        Me.ObExistingRange.TabStop = True
        Me.ObExistingRange.Text = "Существующий"
        Me.ObExistingRange.UseVisualStyleBackColor = True
        '
        'ObNewRange
        '
        Me.ObNewRange.AutoSize = True
        Me.ObNewRange.Location = New System.Drawing.Point(11, 30)
        Me.ObNewRange.Name = "ObNewRange"
        Me.ObNewRange.Size = New System.Drawing.Size(109, 17)
        Me.ObNewRange.TabIndex = 1
        Me.ObNewRange.TabStop = True
        Me.ObNewRange.Text = "Новый диапазон"
        Me.ObNewRange.UseVisualStyleBackColor = True
        '
        'CmbIntRangeName
        '
        Me.CmbIntRangeName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbIntRangeName.FormattingEnabled = True
        Me.CmbIntRangeName.Location = New System.Drawing.Point(141, 3)
        Me.CmbIntRangeName.Name = "CmbIntRangeName"
        Me.CmbIntRangeName.Size = New System.Drawing.Size(159, 21)
        Me.CmbIntRangeName.TabIndex = 2
        '
        'TbIntRangeName
        '
        Me.TbIntRangeName.Location = New System.Drawing.Point(141, 30)
        Me.TbIntRangeName.Name = "TbIntRangeName"
        Me.TbIntRangeName.Size = New System.Drawing.Size(159, 20)
        Me.TbIntRangeName.TabIndex = 3
        '
        'LblIntRangeName
        '
        Me.LblIntRangeName.Location = New System.Drawing.Point(138, 56)
        Me.LblIntRangeName.Name = "LblIntRangeName"
        Me.LblIntRangeName.Size = New System.Drawing.Size(320, 34)
        Me.LblIntRangeName.TabIndex = 4
        Me.LblIntRangeName.Text = "Название диапазона"
        '
        'FrameMortality
        '
        Me.FrameMortality.Controls.Add(Me.Label5)
        Me.FrameMortality.Controls.Add(Me.BtnSecImm)
        Me.FrameMortality.Controls.Add(Me.BtnSecDef)
        Me.FrameMortality.Controls.Add(Me.BtnPrmImm)
        Me.FrameMortality.Controls.Add(Me.BtnPrmDef)
        Me.FrameMortality.Controls.Add(Me.LblSec)
        Me.FrameMortality.Controls.Add(Me.LblPrm)
        Me.FrameMortality.Controls.Add(Me.LblImm)
        Me.FrameMortality.Controls.Add(Me.LblDef)
        Me.FrameMortality.Location = New System.Drawing.Point(6, 226)
        Me.FrameMortality.Name = "FrameMortality"
        Me.FrameMortality.Size = New System.Drawing.Size(529, 140)
        Me.FrameMortality.TabIndex = 1
        Me.FrameMortality.TabStop = False
        '
        'LblDef
        '
        Me.LblDef.AutoSize = True
        Me.LblDef.Location = New System.Drawing.Point(12, 44)
        Me.LblDef.Name = "LblDef"
        Me.LblDef.Size = New System.Drawing.Size(80, 13)
        Me.LblDef.TabIndex = 0
        Me.LblDef.Text = "Отказы (dekr)"
        '
        'LblImm
        '
        Me.LblImm.AutoSize = True
        Me.LblImm.Location = New System.Drawing.Point(12, 84)
        Me.LblImm.Name = "LblImm"
        Me.LblImm.Size = New System.Drawing.Size(87, 13)
        Me.LblImm.TabIndex = 1
        Me.LblImm.Text = "Смерть (mrtlx)"
        '
        'LblPrm
        '
        Me.LblPrm.Location = New System.Drawing.Point(148, 12)
        Me.LblPrm.Name = "LblPrm"
        Me.LblPrm.Size = New System.Drawing.Size(180, 23)
        Me.LblPrm.TabIndex = 2
        Me.LblPrm.Text = "Пр.код (otmen)"
        Me.LblPrm.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LblSec
        '
        Me.LblSec.Location = New System.Drawing.Point(336, 12)
        Me.LblSec.Name = "LblSec"
        Me.LblSec.Size = New System.Drawing.Size(180, 23)
        Me.LblSec.TabIndex = 3
        Me.LblSec.Text = "Вт.код (otmenv)"
        Me.LblSec.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BtnPrmDef
        '
        Me.BtnPrmDef.Location = New System.Drawing.Point(148, 36)
        Me.BtnPrmDef.Name = "BtnPrmDef"
        Me.BtnPrmDef.Size = New System.Drawing.Size(180, 36)
        Me.BtnPrmDef.TabIndex = 4
        Me.BtnPrmDef.UseVisualStyleBackColor = True
        '
        'BtnPrmImm
        '
        Me.BtnPrmImm.Location = New System.Drawing.Point(148, 76)
        Me.BtnPrmImm.Name = "BtnPrmImm"
        Me.BtnPrmImm.Size = New System.Drawing.Size(180, 36)
        Me.BtnPrmImm.TabIndex = 5
        Me.BtnPrmImm.UseVisualStyleBackColor = True
        '
        'BtnSecDef
        '
        Me.BtnSecDef.Location = New System.Drawing.Point(336, 36)
        Me.BtnSecDef.Name = "BtnSecDef"
        Me.BtnSecDef.Size = New System.Drawing.Size(180, 36)
        Me.BtnSecDef.TabIndex = 6
        Me.BtnSecDef.UseVisualStyleBackColor = True
        '
        'BtnSecImm
        '
        Me.BtnSecImm.Location = New System.Drawing.Point(336, 76)
        Me.BtnSecImm.Name = "BtnSecImm"
        Me.BtnSecImm.Size = New System.Drawing.Size(180, 36)
        Me.BtnSecImm.TabIndex = 7
        Me.BtnSecImm.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(148, 114)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(368, 14)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Пересчет"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BtnOk
        '
        Me.BtnOk.Location = New System.Drawing.Point(6, 370)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.Size = New System.Drawing.Size(75, 23)
        Me.BtnOk.TabIndex = 2
        Me.BtnOk.Text = "ОК"
        Me.BtnOk.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(460, 370)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 23)
        Me.BtnCancel.TabIndex = 3
        Me.BtnCancel.Text = "Отмена"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'FrmIntAndMort
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(544, 397)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOk)
        Me.Controls.Add(Me.FrameMortality)
        Me.Controls.Add(Me.FrameInterest)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmIntAndMort"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FrmIntAndMort"
        Me.FrameInterest.ResumeLayout(False)
        Me.FrameIntRange.ResumeLayout(False)
        Me.FrameIntRange.PerformLayout()
        Me.FrameMortality.ResumeLayout(False)
        Me.FrameMortality.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FrameInterest As System.Windows.Forms.GroupBox
    Friend WithEvents FrameIntRange As System.Windows.Forms.Panel
    Friend WithEvents LblIntRangeName As System.Windows.Forms.Label
    Friend WithEvents TbIntRangeName As System.Windows.Forms.TextBox
    Friend WithEvents CmbIntRangeName As System.Windows.Forms.ComboBox
    Friend WithEvents ObNewRange As System.Windows.Forms.RadioButton
    Friend WithEvents ObExistingRange As System.Windows.Forms.RadioButton
    Friend WithEvents LbIntRate As System.Windows.Forms.ListBox
    Friend WithEvents FrameMortality As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents BtnSecImm As System.Windows.Forms.Button
    Friend WithEvents BtnSecDef As System.Windows.Forms.Button
    Friend WithEvents BtnPrmImm As System.Windows.Forms.Button
    Friend WithEvents BtnPrmDef As System.Windows.Forms.Button
    Friend WithEvents LblSec As System.Windows.Forms.Label
    Friend WithEvents LblPrm As System.Windows.Forms.Label
    Friend WithEvents LblImm As System.Windows.Forms.Label
    Friend WithEvents LblDef As System.Windows.Forms.Label
    Friend WithEvents BtnOk As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
End Class
End Namespace
