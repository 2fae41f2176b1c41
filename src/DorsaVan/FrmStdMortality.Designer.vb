Namespace DorsaVan
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmStdMortality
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

    'NOTE: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LblSelect = New System.Windows.Forms.Label()
        Me.BtnList = New System.Windows.Forms.Button()
        Me.LbQxTables = New System.Windows.Forms.ListBox()
        Me.FramePasteWhere = New System.Windows.Forms.Panel()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.ObActiveBook = New System.Windows.Forms.RadioButton()
        Me.ObNewBook = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LblRightClick = New System.Windows.Forms.Label()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.FramePasteWhere.SuspendLayout()
        Me.SuspendLayout()
        '
        'LblSelect
        '
        Me.LblSelect.AutoSize = True
        Me.LblSelect.Location = New System.Drawing.Point(12, 12)
        Me.LblSelect.Name = "LblSelect"
        Me.LblSelect.Size = New System.Drawing.Size(134, 13)
        Me.LblSelect.TabIndex = 0
        Me.LblSelect.Text = "Select Morality Table(s)."
        '
        'BtnList
        '
        Me.BtnList.Location = New System.Drawing.Point(478, 9)
        Me.BtnList.Name = "BtnList"
        Me.BtnList.Size = New System.Drawing.Size(75, 23)
        Me.BtnList.TabIndex = 1
        Me.BtnList.Text = "List"
        Me.BtnList.UseVisualStyleBackColor = True
        '
        'LbQxTables
        '
        Me.LbQxTables.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LbQxTables.FormattingEnabled = True
        Me.LbQxTables.ItemHeight = 14
        Me.LbQxTables.Location = New System.Drawing.Point(15, 39)
        Me.LbQxTables.Name = "LbQxTables"
        Me.LbQxTables.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.LbQxTables.Size = New System.Drawing.Size(538, 284)
        Me.LbQxTables.TabIndex = 2
        '
        'FramePasteWhere
        '
        Me.FramePasteWhere.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FramePasteWhere.Controls.Add(Me.BtnOK)
        Me.FramePasteWhere.Controls.Add(Me.ObActiveBook)
        Me.FramePasteWhere.Controls.Add(Me.ObNewBook)
        Me.FramePasteWhere.Controls.Add(Me.Label2)
        Me.FramePasteWhere.Location = New System.Drawing.Point(12, 343)
        Me.FramePasteWhere.Name = "FramePasteWhere"
        Me.FramePasteWhere.Size = New System.Drawing.Size(272, 95)
        Me.FramePasteWhere.TabIndex = 3
        '
        'BtnOK
        '
        Me.BtnOK.Location = New System.Drawing.Point(186, 59)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(75, 23)
        Me.BtnOK.TabIndex = 3
        Me.BtnOK.Text = "OK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'ObActiveBook
        '
        Me.ObActiveBook.AutoSize = True
        Me.ObActiveBook.Location = New System.Drawing.Point(6, 65)
        Me.ObActiveBook.Name = "ObActiveBook"
        Me.ObActiveBook.Size = New System.Drawing.Size(126, 17)
        Me.ObActiveBook.TabIndex = 2
        Me.ObActiveBook.TabStop = True
        Me.ObActiveBook.Text = "Paste in Active Book"
        Me.ObActiveBook.UseVisualStyleBackColor = True
        '
        'ObNewBook
        '
        Me.ObNewBook.AutoSize = True
        Me.ObNewBook.Location = New System.Drawing.Point(6, 40)
        Me.ObNewBook.Name = "ObNewBook"
        Me.ObNewBook.Size = New System.Drawing.Size(105, 17)
        Me.ObNewBook.TabIndex = 1
        Me.ObNewBook.TabStop = True
        Me.ObNewBook.Text = "Paste in New Book"
        Me.ObNewBook.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(6, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(258, 35)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "If you want to paste the table in the other book, check ""New Book"". Default is cu" & _
    "rrent book."
        '
        'LblRightClick
        '
        Me.LblRightClick.Location = New System.Drawing.Point(333, 337)
        Me.LblRightClick.Name = "LblRightClick"
        Me.LblRightClick.Size = New System.Drawing.Size(220, 13)
        Me.LblRightClick.TabIndex = 4
        Me.LblRightClick.Text = "Right click to paste Qx into actuarial formula."
        Me.LblRightClick.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'BtnCancel
        '
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(478, 409)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 23)
        Me.BtnCancel.TabIndex = 5
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'FrmStdMortality
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(561, 441)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.LblRightClick)
        Me.Controls.Add(Me.FramePasteWhere)
        Me.Controls.Add(Me.LbQxTables)
        Me.Controls.Add(Me.BtnList)
        Me.Controls.Add(Me.LblSelect)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmStdMortality"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FrmStdMortality"
        Me.FramePasteWhere.ResumeLayout(False)
        Me.FramePasteWhere.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LblSelect As System.Windows.Forms.Label
    Friend WithEvents BtnList As System.Windows.Forms.Button
    Friend WithEvents LbQxTables As System.Windows.Forms.ListBox
    Friend WithEvents FramePasteWhere As System.Windows.Forms.Panel
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents ObActiveBook As System.Windows.Forms.RadioButton
    Friend WithEvents ObNewBook As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LblRightClick As System.Windows.Forms.Label
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
End Class
End Namespace
