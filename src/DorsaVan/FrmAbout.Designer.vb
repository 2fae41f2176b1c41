Namespace DorsaVan
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.ComponentModel.LicenseProviderAttribute(GetType(Global.LicenseHost.AppLicenseProvider))> _
Partial Class FrmAbout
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
        Me.LblSoftwareName = New System.Windows.Forms.Label()
        Me.LblBackdoor = New System.Windows.Forms.Label()
        Me.LblCopyright = New System.Windows.Forms.Label()
        Me.LblTelnerenName = New System.Windows.Forms.Label()
        Me.LblRights = New System.Windows.Forms.Label()
        Me.LblLicenseLine = New System.Windows.Forms.Label()
        Me.LblClientName = New System.Windows.Forms.Label()
        Me.LblRegNumber = New System.Windows.Forms.Label()
        Me.LblExceedsCopiesAllowed = New System.Windows.Forms.Label()
        Me.FrameTechSupport = New System.Windows.Forms.GroupBox()
        Me.LblHardwareID = New System.Windows.Forms.Label()
        Me.BtnCopyID = New System.Windows.Forms.Button()
        Me.LblEmail = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LblTelnerenTest = New System.Windows.Forms.Label()
        Me.BtnInfo = New System.Windows.Forms.Button()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.FrameTechSupport.SuspendLayout()
        Me.SuspendLayout()
        '
        'LblSoftwareName
        '
        Me.LblSoftwareName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSoftwareName.Location = New System.Drawing.Point(12, 10)
        Me.LblSoftwareName.Name = "LblSoftwareName"
        Me.LblSoftwareName.Size = New System.Drawing.Size(180, 24)
        Me.LblSoftwareName.TabIndex = 0
        Me.LblSoftwareName.Text = "LblSoftwareName"
        Me.LblSoftwareName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblBackdoor
        '
        Me.LblBackdoor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblBackdoor.Location = New System.Drawing.Point(192, 10)
        Me.LblBackdoor.Name = "LblBackdoor"
        Me.LblBackdoor.Size = New System.Drawing.Size(180, 24)
        Me.LblBackdoor.TabIndex = 1
        Me.LblBackdoor.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblCopyright
        '
        Me.LblCopyright.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCopyright.Location = New System.Drawing.Point(12, 40)
        Me.LblCopyright.Name = "LblCopyright"
        Me.LblCopyright.Size = New System.Drawing.Size(360, 24)
        Me.LblCopyright.TabIndex = 2
        Me.LblCopyright.Text = "LblCopyright"
        Me.LblCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblTelnerenName
        '
        Me.LblTelnerenName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTelnerenName.Location = New System.Drawing.Point(12, 60)
        Me.LblTelnerenName.Name = "LblTelnerenName"
        Me.LblTelnerenName.Size = New System.Drawing.Size(360, 24)
        Me.LblTelnerenName.TabIndex = 3
        Me.LblTelnerenName.Text = "LblTelnerenName"
        Me.LblTelnerenName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblRights
        '
        Me.LblRights.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblRights.Location = New System.Drawing.Point(12, 80)
        Me.LblRights.Name = "LblRights"
        Me.LblRights.Size = New System.Drawing.Size(360, 24)
        Me.LblRights.TabIndex = 4
        Me.LblRights.Text = "All rights reserved"
        Me.LblRights.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblLicenseLine
        '
        Me.LblLicenseLine.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblLicenseLine.Location = New System.Drawing.Point(12, 120)
        Me.LblLicenseLine.Name = "LblLicenseLine"
        Me.LblLicenseLine.Size = New System.Drawing.Size(360, 24)
        Me.LblLicenseLine.TabIndex = 5
        Me.LblLicenseLine.Text = "This product is licensed to"
        Me.LblLicenseLine.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblClientName
        '
        Me.LblClientName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblClientName.Location = New System.Drawing.Point(30, 140)
        Me.LblClientName.Name = "LblClientName"
        Me.LblClientName.Size = New System.Drawing.Size(342, 24)
        Me.LblClientName.TabIndex = 6
        Me.LblClientName.Text = "LblClientName"
        Me.LblClientName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblRegNumber
        '
        Me.LblRegNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblRegNumber.Location = New System.Drawing.Point(30, 160)
        Me.LblRegNumber.Name = "LblRegNumber"
        Me.LblRegNumber.Size = New System.Drawing.Size(342, 24)
        Me.LblRegNumber.TabIndex = 7
        Me.LblRegNumber.Text = "LblRegNumber"
        Me.LblRegNumber.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblExceedsCopiesAllowed
        '
        Me.LblExceedsCopiesAllowed.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblExceedsCopiesAllowed.ForeColor = System.Drawing.Color.Red
        Me.LblExceedsCopiesAllowed.Location = New System.Drawing.Point(12, 195)
        Me.LblExceedsCopiesAllowed.Name = "LblExceedsCopiesAllowed"
        Me.LblExceedsCopiesAllowed.Size = New System.Drawing.Size(360, 24)
        Me.LblExceedsCopiesAllowed.TabIndex = 8
        Me.LblExceedsCopiesAllowed.Text = "LblExceedsCopiesAllowed"
        Me.LblExceedsCopiesAllowed.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FrameTechSupport
        '
        Me.FrameTechSupport.Controls.Add(Me.LblHardwareID)
        Me.FrameTechSupport.Controls.Add(Me.BtnCopyID)
        Me.FrameTechSupport.Controls.Add(Me.LblEmail)
        Me.FrameTechSupport.Controls.Add(Me.Label1)
        Me.FrameTechSupport.Location = New System.Drawing.Point(12, 230)
        Me.FrameTechSupport.Name = "FrameTechSupport"
        Me.FrameTechSupport.Size = New System.Drawing.Size(360, 79)
        Me.FrameTechSupport.TabIndex = 9
        Me.FrameTechSupport.TabStop = False
        Me.FrameTechSupport.Text = "Technical Support"
        '
        'LblHardwareID
        '
        Me.LblHardwareID.Location = New System.Drawing.Point(70, 46)
        Me.LblHardwareID.Name = "LblHardwareID"
        Me.LblHardwareID.Size = New System.Drawing.Size(280, 24)
        Me.LblHardwareID.TabIndex = 3
        Me.LblHardwareID.Text = "LblHardwareID"
        Me.LblHardwareID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BtnCopyID
        '
        Me.BtnCopyID.Location = New System.Drawing.Point(9, 46)
        Me.BtnCopyID.Name = "BtnCopyID"
        Me.BtnCopyID.Size = New System.Drawing.Size(50, 23)
        Me.BtnCopyID.TabIndex = 2
        Me.BtnCopyID.Text = "Copy"
        Me.BtnCopyID.UseVisualStyleBackColor = True
        '
        'LblEmail
        '
        Me.LblEmail.Location = New System.Drawing.Point(70, 20)
        Me.LblEmail.Name = "LblEmail"
        Me.LblEmail.Size = New System.Drawing.Size(280, 24)
        Me.LblEmail.TabIndex = 1
        Me.LblEmail.Text = "LblEmail"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "E-mail"
        '
        'LblTelnerenTest
        '
        Me.LblTelnerenTest.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTelnerenTest.ForeColor = System.Drawing.Color.Red
        Me.LblTelnerenTest.Location = New System.Drawing.Point(93, 312)
        Me.LblTelnerenTest.Name = "LblTelnerenTest"
        Me.LblTelnerenTest.Size = New System.Drawing.Size(198, 24)
        Me.LblTelnerenTest.TabIndex = 10
        Me.LblTelnerenTest.Text = "LblTelnerenTest"
        Me.LblTelnerenTest.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BtnInfo
        '
        Me.BtnInfo.Location = New System.Drawing.Point(12, 315)
        Me.BtnInfo.Name = "BtnInfo"
        Me.BtnInfo.Size = New System.Drawing.Size(75, 24)
        Me.BtnInfo.TabIndex = 11
        Me.BtnInfo.Text = "Info"
        Me.BtnInfo.UseVisualStyleBackColor = True
        '
        'BtnOK
        '
        Me.BtnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnOK.Location = New System.Drawing.Point(297, 315)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(75, 24)
        Me.BtnOK.TabIndex = 12
        Me.BtnOK.Text = "OK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'FrmAbout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnOK
        Me.ClientSize = New System.Drawing.Size(379, 344)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.BtnInfo)
        Me.Controls.Add(Me.LblTelnerenTest)
        Me.Controls.Add(Me.FrameTechSupport)
        Me.Controls.Add(Me.LblExceedsCopiesAllowed)
        Me.Controls.Add(Me.LblRegNumber)
        Me.Controls.Add(Me.LblClientName)
        Me.Controls.Add(Me.LblLicenseLine)
        Me.Controls.Add(Me.LblRights)
        Me.Controls.Add(Me.LblTelnerenName)
        Me.Controls.Add(Me.LblCopyright)
        Me.Controls.Add(Me.LblBackdoor)
        Me.Controls.Add(Me.LblSoftwareName)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmAbout"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "About"
        Me.FrameTechSupport.ResumeLayout(False)
        Me.FrameTechSupport.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LblSoftwareName As System.Windows.Forms.Label
    Friend WithEvents LblBackdoor As System.Windows.Forms.Label
    Friend WithEvents LblCopyright As System.Windows.Forms.Label
    Friend WithEvents LblTelnerenName As System.Windows.Forms.Label
    Friend WithEvents LblRights As System.Windows.Forms.Label
    Friend WithEvents LblLicenseLine As System.Windows.Forms.Label
    Friend WithEvents LblClientName As System.Windows.Forms.Label
    Friend WithEvents LblRegNumber As System.Windows.Forms.Label
    Friend WithEvents LblExceedsCopiesAllowed As System.Windows.Forms.Label
    Friend WithEvents FrameTechSupport As System.Windows.Forms.GroupBox
    Friend WithEvents LblHardwareID As System.Windows.Forms.Label
    Friend WithEvents BtnCopyID As System.Windows.Forms.Button
    Friend WithEvents LblEmail As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LblTelnerenTest As System.Windows.Forms.Label
    Friend WithEvents BtnInfo As System.Windows.Forms.Button
    Friend WithEvents BtnOK As System.Windows.Forms.Button
End Class
End Namespace
