<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormConfig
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
        Me.LabelPort = New System.Windows.Forms.Label()
        Me.ComboBoxPort = New System.Windows.Forms.ComboBox()
        Me.LabelLapMin = New System.Windows.Forms.Label()
        Me.NumericUpDownLapMin = New System.Windows.Forms.NumericUpDown()
        Me.LabelLapMax = New System.Windows.Forms.Label()
        Me.NumericUpDownLapMax = New System.Windows.Forms.NumericUpDown()
        Me.LabelChartRange = New System.Windows.Forms.Label()
        Me.NumericUpDownChartRange = New System.Windows.Forms.NumericUpDown()
        Me.LabelDisplayData = New System.Windows.Forms.Label()
        Me.ComboBoxDisplayData = New System.Windows.Forms.ComboBox()
        Me.LabelAddInfo = New System.Windows.Forms.Label()
        Me.ComboBoxAddInfo = New System.Windows.Forms.ComboBox()
        Me.LabelAutoDeleteMonth = New System.Windows.Forms.Label()
        Me.NumericUpDownAutoDeleteMonth = New System.Windows.Forms.NumericUpDown()
        Me.LabelTrackName = New System.Windows.Forms.Label()
        Me.TextBoxTrackName = New System.Windows.Forms.TextBox()
        Me.LabelMailAddress = New System.Windows.Forms.Label()
        Me.TextBoxMailAddress = New System.Windows.Forms.TextBox()
        Me.LabelConfigPasswd = New System.Windows.Forms.Label()
        Me.TextBoxConfigPasswd = New System.Windows.Forms.TextBox()
        Me.CheckBoxLapMail = New System.Windows.Forms.CheckBox()
        Me.CheckBoxAdEnable = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSecretMode = New System.Windows.Forms.CheckBox()
        Me.CheckBoxShutdownPasswd = New System.Windows.Forms.CheckBox()
        Me.CheckBoxRegistNamePasswd = New System.Windows.Forms.CheckBox()
        Me.DataGridViewTP = New System.Windows.Forms.DataGridView()
        Me.ButtonDeleteAll = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        CType(Me.NumericUpDownLapMin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownLapMax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownChartRange, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownAutoDeleteMonth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridViewTP, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelPort
        '
        Me.LabelPort.AutoSize = True
        Me.LabelPort.Location = New System.Drawing.Point(12, 15)
        Me.LabelPort.Name = "LabelPort"
        Me.LabelPort.Size = New System.Drawing.Size(76, 12)
        Me.LabelPort.TabIndex = 0
        Me.LabelPort.Text = "Decoder Port"
        '
        'ComboBoxPort
        '
        Me.ComboBoxPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxPort.FormattingEnabled = True
        Me.ComboBoxPort.Location = New System.Drawing.Point(170, 12)
        Me.ComboBoxPort.Name = "ComboBoxPort"
        Me.ComboBoxPort.Size = New System.Drawing.Size(150, 20)
        Me.ComboBoxPort.TabIndex = 1
        '
        'LabelLapMin
        '
        Me.LabelLapMin.AutoSize = True
        Me.LabelLapMin.Location = New System.Drawing.Point(12, 42)
        Me.LabelLapMin.Name = "LabelLapMin"
        Me.LabelLapMin.Size = New System.Drawing.Size(70, 12)
        Me.LabelLapMin.TabIndex = 2
        Me.LabelLapMin.Text = "Lap Min (s)"
        '
        'NumericUpDownLapMin
        '
        Me.NumericUpDownLapMin.Location = New System.Drawing.Point(170, 39)
        Me.NumericUpDownLapMin.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.NumericUpDownLapMin.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.NumericUpDownLapMin.Name = "NumericUpDownLapMin"
        Me.NumericUpDownLapMin.Size = New System.Drawing.Size(80, 19)
        Me.NumericUpDownLapMin.TabIndex = 3
        '
        'LabelLapMax
        '
        Me.LabelLapMax.AutoSize = True
        Me.LabelLapMax.Location = New System.Drawing.Point(12, 69)
        Me.LabelLapMax.Name = "LabelLapMax"
        Me.LabelLapMax.Size = New System.Drawing.Size(70, 12)
        Me.LabelLapMax.TabIndex = 4
        Me.LabelLapMax.Text = "Lap Max (s)"
        '
        'NumericUpDownLapMax
        '
        Me.NumericUpDownLapMax.Location = New System.Drawing.Point(170, 66)
        Me.NumericUpDownLapMax.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.NumericUpDownLapMax.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDownLapMax.Name = "NumericUpDownLapMax"
        Me.NumericUpDownLapMax.Size = New System.Drawing.Size(80, 19)
        Me.NumericUpDownLapMax.TabIndex = 5
        '
        'LabelChartRange
        '
        Me.LabelChartRange.AutoSize = True
        Me.LabelChartRange.Location = New System.Drawing.Point(12, 96)
        Me.LabelChartRange.Name = "LabelChartRange"
        Me.LabelChartRange.Size = New System.Drawing.Size(112, 12)
        Me.LabelChartRange.TabIndex = 6
        Me.LabelChartRange.Text = "Chart Range (days)"
        '
        'NumericUpDownChartRange
        '
        Me.NumericUpDownChartRange.Location = New System.Drawing.Point(170, 93)
        Me.NumericUpDownChartRange.Maximum = New Decimal(New Integer() {3650, 0, 0, 0})
        Me.NumericUpDownChartRange.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDownChartRange.Name = "NumericUpDownChartRange"
        Me.NumericUpDownChartRange.Size = New System.Drawing.Size(80, 19)
        Me.NumericUpDownChartRange.TabIndex = 7
        '
        'LabelDisplayData
        '
        Me.LabelDisplayData.AutoSize = True
        Me.LabelDisplayData.Location = New System.Drawing.Point(12, 123)
        Me.LabelDisplayData.Name = "LabelDisplayData"
        Me.LabelDisplayData.Size = New System.Drawing.Size(52, 12)
        Me.LabelDisplayData.TabIndex = 8
        Me.LabelDisplayData.Text = "Today Is"
        '
        'ComboBoxDisplayData
        '
        Me.ComboBoxDisplayData.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxDisplayData.FormattingEnabled = True
        Me.ComboBoxDisplayData.Items.AddRange(New Object() {"Calendar Day", "Since Program Start"})
        Me.ComboBoxDisplayData.Location = New System.Drawing.Point(170, 120)
        Me.ComboBoxDisplayData.Name = "ComboBoxDisplayData"
        Me.ComboBoxDisplayData.Size = New System.Drawing.Size(150, 20)
        Me.ComboBoxDisplayData.TabIndex = 9
        '
        'LabelAddInfo
        '
        Me.LabelAddInfo.AutoSize = True
        Me.LabelAddInfo.Location = New System.Drawing.Point(12, 150)
        Me.LabelAddInfo.Name = "LabelAddInfo"
        Me.LabelAddInfo.Size = New System.Drawing.Size(94, 12)
        Me.LabelAddInfo.TabIndex = 10
        Me.LabelAddInfo.Text = "Additional Info"
        '
        'ComboBoxAddInfo
        '
        Me.ComboBoxAddInfo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxAddInfo.FormattingEnabled = True
        Me.ComboBoxAddInfo.Items.AddRange(New Object() {"Cont3", "AveLap"})
        Me.ComboBoxAddInfo.Location = New System.Drawing.Point(170, 147)
        Me.ComboBoxAddInfo.Name = "ComboBoxAddInfo"
        Me.ComboBoxAddInfo.Size = New System.Drawing.Size(150, 20)
        Me.ComboBoxAddInfo.TabIndex = 11
        '
        'LabelAutoDeleteMonth
        '
        Me.LabelAutoDeleteMonth.AutoSize = True
        Me.LabelAutoDeleteMonth.Location = New System.Drawing.Point(12, 177)
        Me.LabelAutoDeleteMonth.Name = "LabelAutoDeleteMonth"
        Me.LabelAutoDeleteMonth.Size = New System.Drawing.Size(124, 12)
        Me.LabelAutoDeleteMonth.TabIndex = 12
        Me.LabelAutoDeleteMonth.Text = "Auto Delete (months)"
        '
        'NumericUpDownAutoDeleteMonth
        '
        Me.NumericUpDownAutoDeleteMonth.Location = New System.Drawing.Point(170, 174)
        Me.NumericUpDownAutoDeleteMonth.Maximum = New Decimal(New Integer() {120, 0, 0, 0})
        Me.NumericUpDownAutoDeleteMonth.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.NumericUpDownAutoDeleteMonth.Name = "NumericUpDownAutoDeleteMonth"
        Me.NumericUpDownAutoDeleteMonth.Size = New System.Drawing.Size(80, 19)
        Me.NumericUpDownAutoDeleteMonth.TabIndex = 13
        '
        'LabelTrackName
        '
        Me.LabelTrackName.AutoSize = True
        Me.LabelTrackName.Location = New System.Drawing.Point(12, 204)
        Me.LabelTrackName.Name = "LabelTrackName"
        Me.LabelTrackName.Size = New System.Drawing.Size(64, 12)
        Me.LabelTrackName.TabIndex = 14
        Me.LabelTrackName.Text = "Track Name"
        '
        'TextBoxTrackName
        '
        Me.TextBoxTrackName.Location = New System.Drawing.Point(170, 201)
        Me.TextBoxTrackName.Name = "TextBoxTrackName"
        Me.TextBoxTrackName.Size = New System.Drawing.Size(180, 19)
        Me.TextBoxTrackName.TabIndex = 15
        '
        'LabelMailAddress
        '
        Me.LabelMailAddress.AutoSize = True
        Me.LabelMailAddress.Location = New System.Drawing.Point(12, 231)
        Me.LabelMailAddress.Name = "LabelMailAddress"
        Me.LabelMailAddress.Size = New System.Drawing.Size(76, 12)
        Me.LabelMailAddress.TabIndex = 16
        Me.LabelMailAddress.Text = "Mail Address"
        '
        'TextBoxMailAddress
        '
        Me.TextBoxMailAddress.Location = New System.Drawing.Point(170, 228)
        Me.TextBoxMailAddress.Name = "TextBoxMailAddress"
        Me.TextBoxMailAddress.Size = New System.Drawing.Size(180, 19)
        Me.TextBoxMailAddress.TabIndex = 17
        '
        'LabelConfigPasswd
        '
        Me.LabelConfigPasswd.AutoSize = True
        Me.LabelConfigPasswd.Location = New System.Drawing.Point(12, 258)
        Me.LabelConfigPasswd.Name = "LabelConfigPasswd"
        Me.LabelConfigPasswd.Size = New System.Drawing.Size(94, 12)
        Me.LabelConfigPasswd.TabIndex = 18
        Me.LabelConfigPasswd.Text = "Config Password"
        '
        'TextBoxConfigPasswd
        '
        Me.TextBoxConfigPasswd.Location = New System.Drawing.Point(170, 255)
        Me.TextBoxConfigPasswd.Name = "TextBoxConfigPasswd"
        Me.TextBoxConfigPasswd.Size = New System.Drawing.Size(180, 19)
        Me.TextBoxConfigPasswd.TabIndex = 19
        '
        'CheckBoxLapMail
        '
        Me.CheckBoxLapMail.AutoSize = True
        Me.CheckBoxLapMail.Location = New System.Drawing.Point(12, 284)
        Me.CheckBoxLapMail.Name = "CheckBoxLapMail"
        Me.CheckBoxLapMail.Size = New System.Drawing.Size(68, 16)
        Me.CheckBoxLapMail.TabIndex = 20
        Me.CheckBoxLapMail.Text = "Lap Mail"
        Me.CheckBoxLapMail.UseVisualStyleBackColor = True
        '
        'CheckBoxAdEnable
        '
        Me.CheckBoxAdEnable.AutoSize = True
        Me.CheckBoxAdEnable.Location = New System.Drawing.Point(12, 308)
        Me.CheckBoxAdEnable.Name = "CheckBoxAdEnable"
        Me.CheckBoxAdEnable.Size = New System.Drawing.Size(104, 16)
        Me.CheckBoxAdEnable.TabIndex = 21
        Me.CheckBoxAdEnable.Text = "Ads on Marquee"
        Me.CheckBoxAdEnable.UseVisualStyleBackColor = True
        '
        'CheckBoxSecretMode
        '
        Me.CheckBoxSecretMode.AutoSize = True
        Me.CheckBoxSecretMode.Location = New System.Drawing.Point(12, 332)
        Me.CheckBoxSecretMode.Name = "CheckBoxSecretMode"
        Me.CheckBoxSecretMode.Size = New System.Drawing.Size(86, 16)
        Me.CheckBoxSecretMode.TabIndex = 22
        Me.CheckBoxSecretMode.Text = "Secret Mode"
        Me.CheckBoxSecretMode.UseVisualStyleBackColor = True
        '
        'CheckBoxShutdownPasswd
        '
        Me.CheckBoxShutdownPasswd.AutoSize = True
        Me.CheckBoxShutdownPasswd.Location = New System.Drawing.Point(12, 356)
        Me.CheckBoxShutdownPasswd.Name = "CheckBoxShutdownPasswd"
        Me.CheckBoxShutdownPasswd.Size = New System.Drawing.Size(116, 16)
        Me.CheckBoxShutdownPasswd.TabIndex = 23
        Me.CheckBoxShutdownPasswd.Text = "Password to Quit"
        Me.CheckBoxShutdownPasswd.UseVisualStyleBackColor = True
        '
        'CheckBoxRegistNamePasswd
        '
        Me.CheckBoxRegistNamePasswd.AutoSize = True
        Me.CheckBoxRegistNamePasswd.Location = New System.Drawing.Point(12, 380)
        Me.CheckBoxRegistNamePasswd.Name = "CheckBoxRegistNamePasswd"
        Me.CheckBoxRegistNamePasswd.Size = New System.Drawing.Size(170, 16)
        Me.CheckBoxRegistNamePasswd.TabIndex = 24
        Me.CheckBoxRegistNamePasswd.Text = "Password to Register Name"
        Me.CheckBoxRegistNamePasswd.UseVisualStyleBackColor = True
        '
        'DataGridViewTP
        '
        Me.DataGridViewTP.AllowUserToAddRows = False
        Me.DataGridViewTP.AllowUserToDeleteRows = False
        Me.DataGridViewTP.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewTP.Location = New System.Drawing.Point(370, 12)
        Me.DataGridViewTP.MultiSelect = False
        Me.DataGridViewTP.Name = "DataGridViewTP"
        Me.DataGridViewTP.ReadOnly = True
        Me.DataGridViewTP.RowHeadersVisible = False
        Me.DataGridViewTP.RowTemplate.Height = 21
        Me.DataGridViewTP.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridViewTP.Size = New System.Drawing.Size(450, 370)
        Me.DataGridViewTP.TabIndex = 25
        '
        'ButtonDeleteAll
        '
        Me.ButtonDeleteAll.Location = New System.Drawing.Point(370, 392)
        Me.ButtonDeleteAll.Name = "ButtonDeleteAll"
        Me.ButtonDeleteAll.Size = New System.Drawing.Size(120, 23)
        Me.ButtonDeleteAll.TabIndex = 26
        Me.ButtonDeleteAll.Text = "Delete All Data"
        Me.ButtonDeleteAll.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(664, 430)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 27
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(745, 430)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 28
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'FormConfig
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(832, 465)
        Me.Controls.Add(Me.LabelPort)
        Me.Controls.Add(Me.ComboBoxPort)
        Me.Controls.Add(Me.LabelLapMin)
        Me.Controls.Add(Me.NumericUpDownLapMin)
        Me.Controls.Add(Me.LabelLapMax)
        Me.Controls.Add(Me.NumericUpDownLapMax)
        Me.Controls.Add(Me.LabelChartRange)
        Me.Controls.Add(Me.NumericUpDownChartRange)
        Me.Controls.Add(Me.LabelDisplayData)
        Me.Controls.Add(Me.ComboBoxDisplayData)
        Me.Controls.Add(Me.LabelAddInfo)
        Me.Controls.Add(Me.ComboBoxAddInfo)
        Me.Controls.Add(Me.LabelAutoDeleteMonth)
        Me.Controls.Add(Me.NumericUpDownAutoDeleteMonth)
        Me.Controls.Add(Me.LabelTrackName)
        Me.Controls.Add(Me.TextBoxTrackName)
        Me.Controls.Add(Me.LabelMailAddress)
        Me.Controls.Add(Me.TextBoxMailAddress)
        Me.Controls.Add(Me.LabelConfigPasswd)
        Me.Controls.Add(Me.TextBoxConfigPasswd)
        Me.Controls.Add(Me.CheckBoxLapMail)
        Me.Controls.Add(Me.CheckBoxAdEnable)
        Me.Controls.Add(Me.CheckBoxSecretMode)
        Me.Controls.Add(Me.CheckBoxShutdownPasswd)
        Me.Controls.Add(Me.CheckBoxRegistNamePasswd)
        Me.Controls.Add(Me.DataGridViewTP)
        Me.Controls.Add(Me.ButtonDeleteAll)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormConfig"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Config"
        CType(Me.NumericUpDownLapMin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownLapMax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownChartRange, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownAutoDeleteMonth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridViewTP, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LabelPort As System.Windows.Forms.Label
    Friend WithEvents ComboBoxPort As System.Windows.Forms.ComboBox
    Friend WithEvents LabelLapMin As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownLapMin As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelLapMax As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownLapMax As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelChartRange As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownChartRange As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelDisplayData As System.Windows.Forms.Label
    Friend WithEvents ComboBoxDisplayData As System.Windows.Forms.ComboBox
    Friend WithEvents LabelAddInfo As System.Windows.Forms.Label
    Friend WithEvents ComboBoxAddInfo As System.Windows.Forms.ComboBox
    Friend WithEvents LabelAutoDeleteMonth As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownAutoDeleteMonth As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelTrackName As System.Windows.Forms.Label
    Friend WithEvents TextBoxTrackName As System.Windows.Forms.TextBox
    Friend WithEvents LabelMailAddress As System.Windows.Forms.Label
    Friend WithEvents TextBoxMailAddress As System.Windows.Forms.TextBox
    Friend WithEvents LabelConfigPasswd As System.Windows.Forms.Label
    Friend WithEvents TextBoxConfigPasswd As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxLapMail As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAdEnable As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxSecretMode As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxShutdownPasswd As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxRegistNamePasswd As System.Windows.Forms.CheckBox
    Friend WithEvents DataGridViewTP As System.Windows.Forms.DataGridView
    Friend WithEvents ButtonDeleteAll As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
