<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormLap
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
        Me.LabelTPNumValue = New System.Windows.Forms.Label()
        Me.LabelDriver = New System.Windows.Forms.Label()
        Me.LabelDriverValue = New System.Windows.Forms.Label()
        Me.LabelStart = New System.Windows.Forms.Label()
        Me.LabelStartValue = New System.Windows.Forms.Label()
        Me.LabelLap = New System.Windows.Forms.Label()
        Me.LabelLapValue = New System.Windows.Forms.Label()
        Me.LabelLapTime = New System.Windows.Forms.Label()
        Me.LabelLapTimeValue = New System.Windows.Forms.Label()
        Me.RadioButtonOK = New System.Windows.Forms.RadioButton()
        Me.RadioButtonNG = New System.Windows.Forms.RadioButton()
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
        'LabelTPNumValue
        '
        Me.LabelTPNumValue.Location = New System.Drawing.Point(110, 18)
        Me.LabelTPNumValue.Name = "LabelTPNumValue"
        Me.LabelTPNumValue.Size = New System.Drawing.Size(200, 12)
        Me.LabelTPNumValue.TabIndex = 1
        '
        'LabelDriver
        '
        Me.LabelDriver.AutoSize = True
        Me.LabelDriver.Location = New System.Drawing.Point(12, 42)
        Me.LabelDriver.Name = "LabelDriver"
        Me.LabelDriver.Size = New System.Drawing.Size(40, 12)
        Me.LabelDriver.TabIndex = 2
        Me.LabelDriver.Text = "Driver"
        '
        'LabelDriverValue
        '
        Me.LabelDriverValue.Location = New System.Drawing.Point(110, 42)
        Me.LabelDriverValue.Name = "LabelDriverValue"
        Me.LabelDriverValue.Size = New System.Drawing.Size(200, 12)
        Me.LabelDriverValue.TabIndex = 3
        '
        'LabelStart
        '
        Me.LabelStart.AutoSize = True
        Me.LabelStart.Location = New System.Drawing.Point(12, 66)
        Me.LabelStart.Name = "LabelStart"
        Me.LabelStart.Size = New System.Drawing.Size(82, 12)
        Me.LabelStart.TabIndex = 4
        Me.LabelStart.Text = "Session Start"
        '
        'LabelStartValue
        '
        Me.LabelStartValue.Location = New System.Drawing.Point(110, 66)
        Me.LabelStartValue.Name = "LabelStartValue"
        Me.LabelStartValue.Size = New System.Drawing.Size(200, 12)
        Me.LabelStartValue.TabIndex = 5
        '
        'LabelLap
        '
        Me.LabelLap.AutoSize = True
        Me.LabelLap.Location = New System.Drawing.Point(12, 90)
        Me.LabelLap.Name = "LabelLap"
        Me.LabelLap.Size = New System.Drawing.Size(22, 12)
        Me.LabelLap.TabIndex = 6
        Me.LabelLap.Text = "Lap"
        '
        'LabelLapValue
        '
        Me.LabelLapValue.Location = New System.Drawing.Point(110, 90)
        Me.LabelLapValue.Name = "LabelLapValue"
        Me.LabelLapValue.Size = New System.Drawing.Size(200, 12)
        Me.LabelLapValue.TabIndex = 7
        '
        'LabelLapTime
        '
        Me.LabelLapTime.AutoSize = True
        Me.LabelLapTime.Location = New System.Drawing.Point(12, 114)
        Me.LabelLapTime.Name = "LabelLapTime"
        Me.LabelLapTime.Size = New System.Drawing.Size(52, 12)
        Me.LabelLapTime.TabIndex = 8
        Me.LabelLapTime.Text = "Lap Time"
        '
        'LabelLapTimeValue
        '
        Me.LabelLapTimeValue.Location = New System.Drawing.Point(110, 114)
        Me.LabelLapTimeValue.Name = "LabelLapTimeValue"
        Me.LabelLapTimeValue.Size = New System.Drawing.Size(200, 12)
        Me.LabelLapTimeValue.TabIndex = 9
        '
        'RadioButtonOK
        '
        Me.RadioButtonOK.AutoSize = True
        Me.RadioButtonOK.Location = New System.Drawing.Point(110, 140)
        Me.RadioButtonOK.Name = "RadioButtonOK"
        Me.RadioButtonOK.Size = New System.Drawing.Size(40, 16)
        Me.RadioButtonOK.TabIndex = 10
        Me.RadioButtonOK.Text = "OK"
        Me.RadioButtonOK.UseVisualStyleBackColor = True
        '
        'RadioButtonNG
        '
        Me.RadioButtonNG.AutoSize = True
        Me.RadioButtonNG.Location = New System.Drawing.Point(170, 140)
        Me.RadioButtonNG.Name = "RadioButtonNG"
        Me.RadioButtonNG.Size = New System.Drawing.Size(40, 16)
        Me.RadioButtonNG.TabIndex = 11
        Me.RadioButtonNG.Text = "NG"
        Me.RadioButtonNG.UseVisualStyleBackColor = True
        '
        'ButtonSave
        '
        Me.ButtonSave.Location = New System.Drawing.Point(154, 172)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(75, 23)
        Me.ButtonSave.TabIndex = 12
        Me.ButtonSave.Text = "Save"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(235, 172)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 13
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'FormLap
        '
        Me.AcceptButton = Me.ButtonSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(324, 207)
        Me.Controls.Add(Me.LabelTPNum)
        Me.Controls.Add(Me.LabelTPNumValue)
        Me.Controls.Add(Me.LabelDriver)
        Me.Controls.Add(Me.LabelDriverValue)
        Me.Controls.Add(Me.LabelStart)
        Me.Controls.Add(Me.LabelStartValue)
        Me.Controls.Add(Me.LabelLap)
        Me.Controls.Add(Me.LabelLapValue)
        Me.Controls.Add(Me.LabelLapTime)
        Me.Controls.Add(Me.LabelLapTimeValue)
        Me.Controls.Add(Me.RadioButtonOK)
        Me.Controls.Add(Me.RadioButtonNG)
        Me.Controls.Add(Me.ButtonSave)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormLap"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Edit Lap"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LabelTPNum As System.Windows.Forms.Label
    Friend WithEvents LabelTPNumValue As System.Windows.Forms.Label
    Friend WithEvents LabelDriver As System.Windows.Forms.Label
    Friend WithEvents LabelDriverValue As System.Windows.Forms.Label
    Friend WithEvents LabelStart As System.Windows.Forms.Label
    Friend WithEvents LabelStartValue As System.Windows.Forms.Label
    Friend WithEvents LabelLap As System.Windows.Forms.Label
    Friend WithEvents LabelLapValue As System.Windows.Forms.Label
    Friend WithEvents LabelLapTime As System.Windows.Forms.Label
    Friend WithEvents LabelLapTimeValue As System.Windows.Forms.Label
    Friend WithEvents RadioButtonOK As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonNG As System.Windows.Forms.RadioButton
    Friend WithEvents ButtonSave As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
