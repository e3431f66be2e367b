<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormTP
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
        Me.LabelTPNum = New System.Windows.Forms.Label()
        Me.TextBoxTPNum = New System.Windows.Forms.TextBox()
        Me.LabelClass = New System.Windows.Forms.Label()
        Me.TextBoxClass = New System.Windows.Forms.TextBox()
        Me.LabelDriverName = New System.Windows.Forms.Label()
        Me.TextBoxDriverName = New System.Windows.Forms.TextBox()
        Me.LabelDriverNameSub = New System.Windows.Forms.Label()
        Me.TextBoxDriverNameSub = New System.Windows.Forms.TextBox()
        Me.LabelTeam = New System.Windows.Forms.Label()
        Me.TextBoxTeam = New System.Windows.Forms.TextBox()
        Me.CheckBoxHide = New System.Windows.Forms.CheckBox()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LabelTPNum
        '
        Me.LabelTPNum.AutoSize = True
        Me.LabelTPNum.Location = New System.Drawing.Point(12, 18)
        Me.LabelTPNum.Name = "LabelTPNum"
        Me.LabelTPNum.Size = New System.Drawing.Size(40, 12)
        Me.LabelTPNum.TabIndex = 0
        Me.LabelTPNum.Text = "TP No."
        '
        'TextBoxTPNum
        '
        Me.TextBoxTPNum.Location = New System.Drawing.Point(120, 15)
        Me.TextBoxTPNum.Name = "TextBoxTPNum"
        Me.TextBoxTPNum.ReadOnly = True
        Me.TextBoxTPNum.Size = New System.Drawing.Size(200, 19)
        Me.TextBoxTPNum.TabIndex = 1
        '
        'LabelClass
        '
        Me.LabelClass.AutoSize = True
        Me.LabelClass.Location = New System.Drawing.Point(12, 45)
        Me.LabelClass.Name = "LabelClass"
        Me.LabelClass.Size = New System.Drawing.Size(34, 12)
        Me.LabelClass.TabIndex = 2
        Me.LabelClass.Text = "Class"
        '
        'TextBoxClass
        '
        Me.TextBoxClass.Location = New System.Drawing.Point(120, 42)
        Me.TextBoxClass.Name = "TextBoxClass"
        Me.TextBoxClass.Size = New System.Drawing.Size(200, 19)
        Me.TextBoxClass.TabIndex = 3
        '
        'LabelDriverName
        '
        Me.LabelDriverName.AutoSize = True
        Me.LabelDriverName.Location = New System.Drawing.Point(12, 72)
        Me.LabelDriverName.Name = "LabelDriverName"
        Me.LabelDriverName.Size = New System.Drawing.Size(70, 12)
        Me.LabelDriverName.TabIndex = 4
        Me.LabelDriverName.Text = "Driver Name"
        '
        'TextBoxDriverName
        '
        Me.TextBoxDriverName.Location = New System.Drawing.Point(120, 69)
        Me.TextBoxDriverName.Name = "TextBoxDriverName"
        Me.TextBoxDriverName.Size = New System.Drawing.Size(200, 19)
        Me.TextBoxDriverName.TabIndex = 5
        '
        'LabelDriverNameSub
        '
        Me.LabelDriverNameSub.AutoSize = True
        Me.LabelDriverNameSub.Location = New System.Drawing.Point(12, 99)
        Me.LabelDriverNameSub.Name = "LabelDriverNameSub"
        Me.LabelDriverNameSub.Size = New System.Drawing.Size(94, 12)
        Me.LabelDriverNameSub.TabIndex = 6
        Me.LabelDriverNameSub.Text = "Driver Name Sub"
        '
        'TextBoxDriverNameSub
        '
        Me.TextBoxDriverNameSub.Location = New System.Drawing.Point(120, 96)
        Me.TextBoxDriverNameSub.Name = "TextBoxDriverNameSub"
        Me.TextBoxDriverNameSub.Size = New System.Drawing.Size(200, 19)
        Me.TextBoxDriverNameSub.TabIndex = 7
        '
        'LabelTeam
        '
        Me.LabelTeam.AutoSize = True
        Me.LabelTeam.Location = New System.Drawing.Point(12, 126)
        Me.LabelTeam.Name = "LabelTeam"
        Me.LabelTeam.Size = New System.Drawing.Size(28, 12)
        Me.LabelTeam.TabIndex = 8
        Me.LabelTeam.Text = "Team"
        '
        'TextBoxTeam
        '
        Me.TextBoxTeam.Location = New System.Drawing.Point(120, 123)
        Me.TextBoxTeam.Name = "TextBoxTeam"
        Me.TextBoxTeam.Size = New System.Drawing.Size(200, 19)
        Me.TextBoxTeam.TabIndex = 9
        '
        'CheckBoxHide
        '
        Me.CheckBoxHide.AutoSize = True
        Me.CheckBoxHide.Location = New System.Drawing.Point(120, 152)
        Me.CheckBoxHide.Name = "CheckBoxHide"
        Me.CheckBoxHide.Size = New System.Drawing.Size(128, 16)
        Me.CheckBoxHide.TabIndex = 10
        Me.CheckBoxHide.Text = "Hide (secret mode)"
        Me.CheckBoxHide.UseVisualStyleBackColor = True
        '
        'ButtonSave
        '
        Me.ButtonSave.Location = New System.Drawing.Point(164, 185)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(75, 23)
        Me.ButtonSave.TabIndex = 11
        Me.ButtonSave.Text = "Save"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(245, 185)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 12
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'FormTP
        '
        Me.AcceptButton = Me.ButtonSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(334, 220)
        Me.Controls.Add(Me.LabelTPNum)
        Me.Controls.Add(Me.TextBoxTPNum)
        Me.Controls.Add(Me.LabelClass)
        Me.Controls.Add(Me.TextBoxClass)
        Me.Controls.Add(Me.LabelDriverName)
        Me.Controls.Add(Me.TextBoxDriverName)
        Me.Controls.Add(Me.LabelDriverNameSub)
        Me.Controls.Add(Me.TextBoxDriverNameSub)
        Me.Controls.Add(Me.LabelTeam)
        Me.Controls.Add(Me.TextBoxTeam)
        Me.Controls.Add(Me.CheckBoxHide)
        Me.Controls.Add(Me.ButtonSave)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormTP"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Register Name"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LabelTPNum As System.Windows.Forms.Label
    Friend WithEvents TextBoxTPNum As System.Windows.Forms.TextBox
    Friend WithEvents LabelClass As System.Windows.Forms.Label
    Friend WithEvents TextBoxClass As System.Windows.Forms.TextBox
    Friend WithEvents LabelDriverName As System.Windows.Forms.Label
    Friend WithEvents TextBoxDriverName As System.Windows.Forms.TextBox
    Friend WithEvents LabelDriverNameSub As System.Windows.Forms.Label
    Friend WithEvents TextBoxDriverNameSub As System.Windows.Forms.TextBox
    Friend WithEvents LabelTeam As System.Windows.Forms.Label
    Friend WithEvents TextBoxTeam As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxHide As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonSave As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
