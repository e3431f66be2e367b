<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogAbout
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
        Me.LabelTitle = New System.Windows.Forms.Label()
        Me.LabelLicense = New System.Windows.Forms.Label()
        Me.LabelPassCode = New System.Windows.Forms.Label()
        Me.TextBoxPassCode = New System.Windows.Forms.TextBox()
        Me.ButtonRegist = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LabelTitle
        '
        Me.LabelTitle.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold)
        Me.LabelTitle.Location = New System.Drawing.Point(12, 12)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.Size = New System.Drawing.Size(376, 22)
        Me.LabelTitle.TabIndex = 0
        Me.LabelTitle.Text = "Practice"
        '
        'LabelLicense
        '
        Me.LabelLicense.Location = New System.Drawing.Point(12, 42)
        Me.LabelLicense.Name = "LabelLicense"
        Me.LabelLicense.Size = New System.Drawing.Size(376, 20)
        Me.LabelLicense.TabIndex = 1
        '
        'LabelPassCode
        '
        Me.LabelPassCode.AutoSize = True
        Me.LabelPassCode.Location = New System.Drawing.Point(12, 83)
        Me.LabelPassCode.Name = "LabelPassCode"
        Me.LabelPassCode.Size = New System.Drawing.Size(58, 12)
        Me.LabelPassCode.TabIndex = 2
        Me.LabelPassCode.Text = "Pass Code"
        '
        'TextBoxPassCode
        '
        Me.TextBoxPassCode.Location = New System.Drawing.Point(90, 80)
        Me.TextBoxPassCode.Name = "TextBoxPassCode"
        Me.TextBoxPassCode.Size = New System.Drawing.Size(200, 19)
        Me.TextBoxPassCode.TabIndex = 3
        '
        'ButtonRegist
        '
        Me.ButtonRegist.Location = New System.Drawing.Point(300, 78)
        Me.ButtonRegist.Name = "ButtonRegist"
        Me.ButtonRegist.Size = New System.Drawing.Size(88, 23)
        Me.ButtonRegist.TabIndex = 4
        Me.ButtonRegist.Text = "Register"
        Me.ButtonRegist.UseVisualStyleBackColor = True
        '
        'OK_Button
        '
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Location = New System.Drawing.Point(313, 132)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 23)
        Me.OK_Button.TabIndex = 5
        Me.OK_Button.Text = "OK"
        Me.OK_Button.UseVisualStyleBackColor = True
        '
        'DialogAbout
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.OK_Button
        Me.ClientSize = New System.Drawing.Size(400, 170)
        Me.Controls.Add(Me.LabelTitle)
        Me.Controls.Add(Me.LabelLicense)
        Me.Controls.Add(Me.LabelPassCode)
        Me.Controls.Add(Me.TextBoxPassCode)
        Me.Controls.Add(Me.ButtonRegist)
        Me.Controls.Add(Me.OK_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogAbout"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "About"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LabelTitle As System.Windows.Forms.Label
    Friend WithEvents LabelLicense As System.Windows.Forms.Label
    Friend WithEvents LabelPassCode As System.Windows.Forms.Label
    Friend WithEvents TextBoxPassCode As System.Windows.Forms.TextBox
    Friend WithEvents ButtonRegist As System.Windows.Forms.Button
    Friend WithEvents OK_Button As System.Windows.Forms.Button
End Class
