Namespace DorsaVan
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTest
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
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Me.BtnReset = New System.Windows.Forms.Button()
    Me.BtnShowPaths = New System.Windows.Forms.Button()
    Me.BtnMrdInfo = New System.Windows.Forms.Button()
    Me.BtnClientInfo = New System.Windows.Forms.Button()
    Me.BtnNrInfo = New System.Windows.Forms.Button()
    Me.BtnReserved06 = New System.Windows.Forms.Button()
    Me.BtnReserved07 = New System.Windows.Forms.Button()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.Label5 = New System.Windows.Forms.Label()
    Me.Label6 = New System.Windows.Forms.Label()
    Me.Label7 = New System.Windows.Forms.Label()
    Me.LblTelneren = New System.Windows.Forms.Label()
    Me.BtnExit = New System.Windows.Forms.Button()
    Me.SuspendLayout()
    '
    'BtnReset
    '
    Me.BtnReset.Location = New System.Drawing.Point(12, 12)
    Me.BtnReset.Name = "BtnReset"
    Me.BtnReset.Size = New System.Drawing.Size(32, 23)
    Me.BtnReset.TabIndex = 0
    Me.BtnReset.UseVisualStyleBackColor = True
    '
    'BtnShowPaths
    '
    Me.BtnShowPaths.Location = New System.Drawing.Point(12, 39)
    Me.BtnShowPaths.Name = "BtnShowPaths"
    Me.BtnShowPaths.Size = New System.Drawing.Size(32, 23)
    Me.BtnShowPaths.TabIndex = 1
    Me.BtnShowPaths.UseVisualStyleBackColor = True
    '
    'BtnMrdInfo
    '
    Me.BtnMrdInfo.Location = New System.Drawing.Point(12, 66)
    Me.BtnMrdInfo.Name = "BtnMrdInfo"
    Me.BtnMrdInfo.Size = New System.Drawing.Size(32, 23)
    Me.BtnMrdInfo.TabIndex = 2
    Me.BtnMrdInfo.UseVisualStyleBackColor = True
    '
    'BtnClientInfo
    '
    Me.BtnClientInfo.Location = New System.Drawing.Point(12, 93)
    Me.BtnClientInfo.Name = "BtnClientInfo"
    Me.BtnClientInfo.Size = New System.Drawing.Size(32, 23)
    Me.BtnClientInfo.TabIndex = 3
    Me.BtnClientInfo.UseVisualStyleBackColor = True
    '
    'BtnNrInfo
    '
    Me.BtnNrInfo.Location = New System.Drawing.Point(12, 120)
    Me.BtnNrInfo.Name = "BtnNrInfo"
    Me.BtnNrInfo.Size = New System.Drawing.Size(32, 23)
    Me.BtnNrInfo.TabIndex = 4
    Me.BtnNrInfo.UseVisualStyleBackColor = True
    '
    'BtnReserved06
    '
    Me.BtnReserved06.Location = New System.Drawing.Point(12, 147)
    Me.BtnReserved06.Name = "BtnReserved06"
    Me.BtnReserved06.Size = New System.Drawing.Size(32, 23)
    Me.BtnReserved06.TabIndex = 5
    Me.BtnReserved06.UseVisualStyleBackColor = True
    '
    'BtnReserved07
    '
    Me.BtnReserved07.Location = New System.Drawing.Point(12, 174)
    Me.BtnReserved07.Name = "BtnReserved07"
    Me.BtnReserved07.Size = New System.Drawing.Size(32, 23)
    Me.BtnReserved07.TabIndex = 6
    Me.BtnReserved07.UseVisualStyleBackColor = True
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(50, 17)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(35, 13)
    Me.Label1.TabIndex = 7
    Me.Label1.Text = "Сброс"
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Location = New System.Drawing.Point(50, 44)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(63, 13)
    Me.Label2.TabIndex = 8
    Me.Label2.Text = "Пути отчета"
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.Location = New System.Drawing.Point(50, 71)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(123, 13)
    Me.Label3.TabIndex = 9
    Me.Label3.Text = "Информация по смете"
    '
    'Label4
    '
    Me.Label4.AutoSize = True
    Me.Label4.Location = New System.Drawing.Point(50, 98)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(127, 13)
    Me.Label4.TabIndex = 10
    Me.Label4.Text = "Информация по клиенту"
    '
    'Label5
    '
    Me.Label5.AutoSize = True
    Me.Label5.Location = New System.Drawing.Point(50, 125)
    Me.Label5.Name = "Label5"
    Me.Label5.Size = New System.Drawing.Size(103, 13)
    Me.Label5.TabIndex = 11
    Me.Label5.Text = "Информация по НР"
    '
    'Label6
    '
    Me.Label6.AutoSize = True
    Me.Label6.Location = New System.Drawing.Point(50, 152)
    Me.Label6.Name = "Label6"
    Me.Label6.Size = New System.Drawing.Size(53, 13)
    Me.Label6.TabIndex = 12
    Me.Label6.Text = "Резерв 06"
    '
    'Label7
    '
    Me.Label7.AutoSize = True
    Me.Label7.Location = New System.Drawing.Point(50, 179)
    Me.Label7.Name = "Label7"
    Me.Label7.Size = New System.Drawing.Size(53, 13)
    Me.Label7.TabIndex = 13
    Me.Label7.Text = "Резерв 06"
    '
    'LblTelneren
    '
    Me.LblTelneren.AutoSize = True
    Me.LblTelneren.Location = New System.Drawing.Point(12, 216)
    Me.LblTelneren.Name = "LblTelneren"
    Me.LblTelneren.Size = New System.Drawing.Size(139, 13)
    Me.LblTelneren.TabIndex = 14
    Me.LblTelneren.Text = "ИНФОРМАЦИЯ"
    '
    'BtnExit
    '
    Me.BtnExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.BtnExit.Location = New System.Drawing.Point(175, 213)
    Me.BtnExit.Name = "BtnExit"
    Me.BtnExit.Size = New System.Drawing.Size(54, 23)
    Me.BtnExit.TabIndex = 15
    Me.BtnExit.Text = "Выход"
    Me.BtnExit.UseVisualStyleBackColor = True
    '
    'FrmTest
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.BtnExit
    Me.ClientSize = New System.Drawing.Size(237, 244)
    Me.Controls.Add(Me.BtnExit)
    Me.Controls.Add(Me.LblTelneren)
    Me.Controls.Add(Me.Label7)
    Me.Controls.Add(Me.Label6)
    Me.Controls.Add(Me.Label5)
    Me.Controls.Add(Me.Label4)
    Me.Controls.Add(Me.Label3)
    Me.Controls.Add(Me.Label2)
    Me.Controls.Add(Me.Label1)
    Me.Controls.Add(Me.BtnReserved07)
    Me.Controls.Add(Me.BtnReserved06)
    Me.Controls.Add(Me.BtnNrInfo)
    Me.Controls.Add(Me.BtnClientInfo)
    Me.Controls.Add(Me.BtnMrdInfo)
    Me.Controls.Add(Me.BtnShowPaths)
    Me.Controls.Add(Me.BtnReset)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "FrmTest"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "FrmTest"
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

  Friend WithEvents BtnReset As Button
  Friend WithEvents BtnShowPaths As Button
  Friend WithEvents BtnMrdInfo As Button
  Friend WithEvents BtnClientInfo As Button
  Friend WithEvents BtnNrInfo As Button
  Friend WithEvents BtnReserved06 As Button
  Friend WithEvents BtnReserved07 As Button
  Friend WithEvents Label1 As Label
  Friend WithEvents Label2 As Label
  Friend WithEvents Label3 As Label
  Friend WithEvents Label4 As Label
  Friend WithEvents Label5 As Label
  Friend WithEvents Label6 As Label
  Friend WithEvents Label7 As Label
  Friend WithEvents LblTelneren As Label
  Friend WithEvents BtnExit As Button
End Class
End Namespace
