Namespace DorsaVan
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmList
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

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LblHeading = New System.Windows.Forms.Label()
        Me.LbInfo = New System.Windows.Forms.ListBox()
        Me.BtnList = New System.Windows.Forms.Button()
        Me.BtnExit = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LblHeading
        '
        Me.LblHeading.AutoSize = True
        Me.LblHeading.Location = New System.Drawing.Point(12, 12)
        Me.LblHeading.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblHeading.Name = "LblHeading"
        Me.LblHeading.Size = New System.Drawing.Size(61, 13)
        Me.LblHeading.TabIndex = 0
        Me.LblHeading.Text = "LblHeading"
        '
        'LbInfo
        '
        Me.LbInfo.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LbInfo.FormattingEnabled = True
        Me.LbInfo.ItemHeight = 14
        Me.LbInfo.Location = New System.Drawing.Point(15, 39)
        Me.LbInfo.Margin = New System.Windows.Forms.Padding(2)
        Me.LbInfo.Name = "LbInfo"
        Me.LbInfo.Size = New System.Drawing.Size(538, 340)
        Me.LbInfo.TabIndex = 1
        '
        'BtnList
        '
        Me.BtnList.Location = New System.Drawing.Point(12, 412)
        Me.BtnList.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnList.Name = "BtnList"
        Me.BtnList.Size = New System.Drawing.Size(75, 23)
        Me.BtnList.TabIndex = 2
        Me.BtnList.Text = "Печать"
        Me.BtnList.UseVisualStyleBackColor = True
        '
        'BtnExit
        '
        Me.BtnExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnExit.Location = New System.Drawing.Point(475, 412)
        Me.BtnExit.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnExit.Name = "BtnExit"
        Me.BtnExit.Size = New System.Drawing.Size(75, 23)
        Me.BtnExit.TabIndex = 3
        Me.BtnExit.Text = "Отмена"
        Me.BtnExit.UseVisualStyleBackColor = True
        '
        'FrmList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnExit
        Me.ClientSize = New System.Drawing.Size(561, 441)
        Me.Controls.Add(Me.BtnExit)
        Me.Controls.Add(Me.BtnList)
        Me.Controls.Add(Me.LbInfo)
        Me.Controls.Add(Me.LblHeading)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FrmList"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LblHeading As System.Windows.Forms.Label
    Friend WithEvents LbInfo As System.Windows.Forms.ListBox
    Friend WithEvents BtnList As System.Windows.Forms.Button
    Friend WithEvents BtnExit As System.Windows.Forms.Button
End Class
End Namespace
