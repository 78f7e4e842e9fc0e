<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMassTagClear
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMassTagClear))
        Me.CaptionLabel = New System.Windows.Forms.Label()
        Me.ReaderSerialLabel = New System.Windows.Forms.Label()
        Me.CaptionLabel2 = New System.Windows.Forms.Label()
        Me.ChipIdLabel = New System.Windows.Forms.Label()
        Me.ReaderStatusLabel = New System.Windows.Forms.Label()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.CaptionLabel7 = New System.Windows.Forms.Label()
        Me.FirmwareVersionLabel = New System.Windows.Forms.Label()
        Me.MassClearButton = New System.Windows.Forms.Button()
        Me.RescanPortsButton = New System.Windows.Forms.Button()
        Me.CaptionLabel1 = New System.Windows.Forms.Label()
        Me.TxPowerUpDown = New System.Windows.Forms.NumericUpDown()
        Me.PortComboBox = New System.Windows.Forms.ComboBox()
        Me.ConnectButton = New System.Windows.Forms.Button()
        Me.TagListView = New System.Windows.Forms.ListView()
        Me.TagTidColumn = New System.Windows.Forms.ColumnHeader()
        Me.NewTagEpcColumn = New System.Windows.Forms.ColumnHeader()
        Me.StatusColumn = New System.Windows.Forms.ColumnHeader()
        Me.CaptionLabel4 = New System.Windows.Forms.Label()
        Me.CountLabel = New System.Windows.Forms.Label()
        Me.UniqueEpcCheckBox = New System.Windows.Forms.CheckBox()
        Me.RowNumColumn = New System.Windows.Forms.ColumnHeader()
        CType(Me.TxPowerUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CaptionLabel
        '
        Me.CaptionLabel.AutoSize = True
        Me.CaptionLabel.BackColor = System.Drawing.Color.Transparent
        Me.CaptionLabel.Location = New System.Drawing.Point(15, 15)
        Me.CaptionLabel.Name = "Label3"
        Me.CaptionLabel.Size = New System.Drawing.Size(34, 13)
        Me.CaptionLabel.TabIndex = 39
        Me.CaptionLabel.Text = "Port :"
        '
        'ReaderSerialLabel
        '
        Me.ReaderSerialLabel.AutoSize = True
        Me.ReaderSerialLabel.BackColor = System.Drawing.Color.Transparent
        Me.ReaderSerialLabel.Location = New System.Drawing.Point(105, 140)
        Me.ReaderSerialLabel.Name = "lblReaderSN"
        Me.ReaderSerialLabel.Size = New System.Drawing.Size(16, 13)
        Me.ReaderSerialLabel.TabIndex = 52
        Me.ReaderSerialLabel.Text = "---"
        '
        'CaptionLabel2
        '
        Me.CaptionLabel2.AutoSize = True
        Me.CaptionLabel2.BackColor = System.Drawing.Color.Transparent
        Me.CaptionLabel2.Location = New System.Drawing.Point(15, 140)
        Me.CaptionLabel2.Name = "Label2"
        Me.CaptionLabel2.Size = New System.Drawing.Size(78, 13)
        Me.CaptionLabel2.TabIndex = 51
        Me.CaptionLabel2.Text = "Reader Serial:"
        '
        'ChipIdLabel
        '
        Me.ChipIdLabel.AutoSize = True
        Me.ChipIdLabel.BackColor = System.Drawing.Color.Transparent
        Me.ChipIdLabel.Location = New System.Drawing.Point(105, 158)
        Me.ChipIdLabel.Name = "lblChipId"
        Me.ChipIdLabel.Size = New System.Drawing.Size(16, 13)
        Me.ChipIdLabel.TabIndex = 50
        Me.ChipIdLabel.Text = "---"
        '
        'ReaderStatusLabel
        '
        Me.ReaderStatusLabel.AutoSize = True
        Me.ReaderStatusLabel.Location = New System.Drawing.Point(105, 176)
        Me.ReaderStatusLabel.Name = "lblReaderStatus"
        Me.ReaderStatusLabel.Size = New System.Drawing.Size(14, 13)
        Me.ReaderStatusLabel.TabIndex = 49
        Me.ReaderStatusLabel.Text = "--"
        '
        'StatusLabel
        '
        Me.StatusLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StatusLabel.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabel.Location = New System.Drawing.Point(15, 176)
        Me.StatusLabel.Name = "lblStatus"
        Me.StatusLabel.Size = New System.Drawing.Size(40, 13)
        Me.StatusLabel.TabIndex = 48
        Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CaptionLabel7
        '
        Me.CaptionLabel7.AutoSize = True
        Me.CaptionLabel7.BackColor = System.Drawing.Color.Transparent
        Me.CaptionLabel7.Location = New System.Drawing.Point(15, 158)
        Me.CaptionLabel7.Name = "Label7"
        Me.CaptionLabel7.Size = New System.Drawing.Size(62, 13)
        Me.CaptionLabel7.TabIndex = 47
        Me.CaptionLabel7.Text = "Reader Id:"
        '
        'FirmwareVersionLabel
        '
        Me.FirmwareVersionLabel.AutoSize = True
        Me.FirmwareVersionLabel.BackColor = System.Drawing.Color.Transparent
        Me.FirmwareVersionLabel.Location = New System.Drawing.Point(105, 194)
        Me.FirmwareVersionLabel.Name = "lblFWVersion"
        Me.FirmwareVersionLabel.Size = New System.Drawing.Size(16, 13)
        Me.FirmwareVersionLabel.TabIndex = 54
        Me.FirmwareVersionLabel.Text = "---"
        '
        'MassClearButton
        '
        Me.MassClearButton.Enabled = False
        Me.MassClearButton.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MassClearButton.Location = New System.Drawing.Point(18, 216)
        Me.MassClearButton.Name = "btnMassClear"
        Me.MassClearButton.Size = New System.Drawing.Size(426, 30)
        Me.MassClearButton.TabIndex = 55
        Me.MassClearButton.Text = "Start Mass Tag Clear"
        Me.MassClearButton.UseVisualStyleBackColor = True
        '
        'RescanPortsButton
        '
        Me.RescanPortsButton.Location = New System.Drawing.Point(18, 83)
        Me.RescanPortsButton.Name = "btnRescanCOMPorts"
        Me.RescanPortsButton.Size = New System.Drawing.Size(144, 30)
        Me.RescanPortsButton.TabIndex = 56
        Me.RescanPortsButton.Text = "Rescan COM Ports"
        Me.RescanPortsButton.UseVisualStyleBackColor = True
        '
        'CaptionLabel1
        '
        Me.CaptionLabel1.AutoSize = True
        Me.CaptionLabel1.Location = New System.Drawing.Point(332, 111)
        Me.CaptionLabel1.Name = "Label1"
        Me.CaptionLabel1.Size = New System.Drawing.Size(112, 13)
        Me.CaptionLabel1.TabIndex = 57
        Me.CaptionLabel1.Text = "Xmit Power (100mW):"
        '
        'TxPowerUpDown
        '
        Me.TxPowerUpDown.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxPowerUpDown.Location = New System.Drawing.Point(447, 109)
        Me.TxPowerUpDown.Maximum = New Decimal(New Integer() {30, 0, 0, 0})
        Me.TxPowerUpDown.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.TxPowerUpDown.Name = "nudTXPower"
        Me.TxPowerUpDown.Size = New System.Drawing.Size(96, 20)
        Me.TxPowerUpDown.TabIndex = 58
        Me.TxPowerUpDown.Value = New Decimal(New Integer() {15, 0, 0, 0})
        '
        'PortComboBox
        '
        Me.PortComboBox.FormattingEnabled = True
        Me.PortComboBox.Location = New System.Drawing.Point(15, 32)
        Me.PortComboBox.Name = "cboPort"
        Me.PortComboBox.Size = New System.Drawing.Size(527, 21)
        Me.PortComboBox.TabIndex = 59
        '
        'ConnectButton
        '
        Me.ConnectButton.Location = New System.Drawing.Point(174, 83)
        Me.ConnectButton.Name = "btnConnect"
        Me.ConnectButton.Size = New System.Drawing.Size(144, 30)
        Me.ConnectButton.TabIndex = 60
        Me.ConnectButton.Text = "Connect"
        Me.ConnectButton.UseVisualStyleBackColor = True
        '
        'TagListView
        '
        Me.TagListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TagListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.RowNumColumn, Me.TagTidColumn, Me.NewTagEpcColumn, Me.StatusColumn})
        Me.TagListView.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TagListView.Location = New System.Drawing.Point(15, 286)
        Me.TagListView.Name = "lsvTagList"
        Me.TagListView.Size = New System.Drawing.Size(530, 213)
        Me.TagListView.TabIndex = 61
        Me.TagListView.UseCompatibleStateImageBehavior = False
        Me.TagListView.View = System.Windows.Forms.View.Details
        '
        'TagTidColumn
        '
        Me.TagTidColumn.Text = "TID"
        Me.TagTidColumn.Width = 200
        '
        'NewTagEpcColumn
        '
        Me.NewTagEpcColumn.Text = "EPC"
        Me.NewTagEpcColumn.Width = 500
        '
        'StatusColumn
        '
        Me.StatusColumn.Text = "Status"
        Me.StatusColumn.Width = 306
        '
        'CaptionLabel4
        '
        Me.CaptionLabel4.AutoSize = True
        Me.CaptionLabel4.BackColor = System.Drawing.Color.Transparent
        Me.CaptionLabel4.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CaptionLabel4.Location = New System.Drawing.Point(332, 91)
        Me.CaptionLabel4.Name = "Label4"
        Me.CaptionLabel4.Size = New System.Drawing.Size(73, 13)
        Me.CaptionLabel4.TabIndex = 63
        Me.CaptionLabel4.Text = "Tags in Field:"
        '
        'CountLabel
        '
        Me.CountLabel.AutoSize = True
        Me.CountLabel.BackColor = System.Drawing.Color.Transparent
        Me.CountLabel.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CountLabel.Location = New System.Drawing.Point(445, 91)
        Me.CountLabel.Name = "lblCount"
        Me.CountLabel.Size = New System.Drawing.Size(28, 13)
        Me.CountLabel.TabIndex = 62
        Me.CountLabel.Text = "---"
        '
        'UniqueEpcCheckBox
        '
        Me.UniqueEpcCheckBox.AutoSize = True
        Me.UniqueEpcCheckBox.Location = New System.Drawing.Point(18, 262)
        Me.UniqueEpcCheckBox.Name = "cbUniqueEPC"
        Me.UniqueEpcCheckBox.Size = New System.Drawing.Size(119, 17)
        Me.UniqueEpcCheckBox.TabIndex = 64
        Me.UniqueEpcCheckBox.Text = "Unique Tags Only"
        Me.UniqueEpcCheckBox.UseVisualStyleBackColor = True
        '
        'RowNumColumn
        '
        Me.RowNumColumn.Text = "#"
        Me.RowNumColumn.Width = 65
        '
        'frmMassTagClear
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(559, 513)
        Me.Controls.Add(Me.UniqueEpcCheckBox)
        Me.Controls.Add(Me.CaptionLabel4)
        Me.Controls.Add(Me.CountLabel)
        Me.Controls.Add(Me.TagListView)
        Me.Controls.Add(Me.CaptionLabel)
        Me.Controls.Add(Me.ReaderSerialLabel)
        Me.Controls.Add(Me.CaptionLabel2)
        Me.Controls.Add(Me.ChipIdLabel)
        Me.Controls.Add(Me.ReaderStatusLabel)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.CaptionLabel7)
        Me.Controls.Add(Me.FirmwareVersionLabel)
        Me.Controls.Add(Me.MassClearButton)
        Me.Controls.Add(Me.RescanPortsButton)
        Me.Controls.Add(Me.CaptionLabel1)
        Me.Controls.Add(Me.TxPowerUpDown)
        Me.Controls.Add(Me.PortComboBox)
        Me.Controls.Add(Me.ConnectButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMassTagClear"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Mass Tag Clear"
        CType(Me.TxPowerUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CaptionLabel As System.Windows.Forms.Label
    Friend WithEvents ReaderSerialLabel As System.Windows.Forms.Label
    Friend WithEvents CaptionLabel2 As System.Windows.Forms.Label
    Friend WithEvents ChipIdLabel As System.Windows.Forms.Label
    Friend WithEvents ReaderStatusLabel As System.Windows.Forms.Label
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents CaptionLabel7 As System.Windows.Forms.Label
    Friend WithEvents FirmwareVersionLabel As System.Windows.Forms.Label
    Friend WithEvents MassClearButton As System.Windows.Forms.Button
    Friend WithEvents RescanPortsButton As System.Windows.Forms.Button
    Friend WithEvents CaptionLabel1 As System.Windows.Forms.Label
    Friend WithEvents TxPowerUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents PortComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ConnectButton As System.Windows.Forms.Button
    Friend WithEvents TagListView As System.Windows.Forms.ListView
    Friend WithEvents TagTidColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents StatusColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents CaptionLabel4 As System.Windows.Forms.Label
    Friend WithEvents CountLabel As System.Windows.Forms.Label
    Friend WithEvents NewTagEpcColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents UniqueEpcCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents RowNumColumn As System.Windows.Forms.ColumnHeader
End Class
