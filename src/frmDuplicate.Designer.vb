<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDuplicate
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDuplicate))
        Me.TmrFindReader = New System.Windows.Forms.Timer(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ReaderStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.TsslFW = New System.Windows.Forms.ToolStripStatusLabel
        Me.Label1 = New System.Windows.Forms.Label
        Me.NudTXPower = New System.Windows.Forms.NumericUpDown
        Me.LblStatus = New System.Windows.Forms.Label
        Me.BtnWriteTag = New System.Windows.Forms.Button
        Me.BtnScanForTag = New System.Windows.Forms.Button
        Me.LblTagID = New System.Windows.Forms.Label
        Me.StatusStrip1.SuspendLayout()
        CType(Me.NudTXPower, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tmrFindReader
        '
        Me.TmrFindReader.Interval = 1000
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReaderStatus, Me.TsslFW})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 0)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(292, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 0
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ReaderStatus
        '
        Me.ReaderStatus.Name = "ReaderStatus"
        Me.ReaderStatus.Size = New System.Drawing.Size(22, 17)
        Me.ReaderStatus.Spring = True
        '
        'tsslFW
        '
        Me.TsslFW.Name = "tsslFW"
        Me.TsslFW.Size = New System.Drawing.Size(69, 17)
        Me.TsslFW.Text = "Firmware:  "
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 155)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 13)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "TX Power (dBm)"
        '
        'nudTXPower
        '
        Me.NudTXPower.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NudTXPower.Location = New System.Drawing.Point(114, 153)
        Me.NudTXPower.Maximum = New Decimal(New Integer() {300, 0, 0, 0})
        Me.NudTXPower.Minimum = New Decimal(New Integer() {500, 0, 0, -2147483648})
        Me.NudTXPower.Name = "nudTXPower"
        Me.NudTXPower.Size = New System.Drawing.Size(43, 20)
        Me.NudTXPower.TabIndex = 17
        Me.NudTXPower.Value = New Decimal(New Integer() {50, 0, 0, 131072})
        '
        'lblStatus
        '
        Me.LblStatus.AutoSize = True
        Me.LblStatus.Location = New System.Drawing.Point(110, 19)
        Me.LblStatus.Name = "lblStatus"
        Me.LblStatus.Size = New System.Drawing.Size(170, 23)
        Me.LblStatus.TabIndex = 2
        Me.LblStatus.Text = "Status"
        '
        'btnWriteTag
        '
        Me.BtnWriteTag.Enabled = False
        Me.BtnWriteTag.Location = New System.Drawing.Point(188, 200)
        Me.BtnWriteTag.Name = "btnWriteTag"
        Me.BtnWriteTag.Size = New System.Drawing.Size(92, 54)
        Me.BtnWriteTag.TabIndex = 1
        Me.BtnWriteTag.Text = "Write"
        Me.BtnWriteTag.UseVisualStyleBackColor = True
        '
        'btnScanForTag
        '
        Me.BtnScanForTag.Enabled = False
        Me.BtnScanForTag.Location = New System.Drawing.Point(12, 200)
        Me.BtnScanForTag.Name = "btnScanForTag"
        Me.BtnScanForTag.Size = New System.Drawing.Size(92, 54)
        Me.BtnScanForTag.TabIndex = 0
        Me.BtnScanForTag.Text = "Read"
        Me.BtnScanForTag.UseVisualStyleBackColor = True
        '
        'lblTagID
        '
        Me.LblTagID.BackColor = System.Drawing.SystemColors.Control
        Me.LblTagID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblTagID.Location = New System.Drawing.Point(12, 77)
        Me.LblTagID.Name = "lblTagID"
        Me.LblTagID.Size = New System.Drawing.Size(268, 44)
        Me.LblTagID.TabIndex = 13
        Me.LblTagID.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmDuplicate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.LblTagID)
        Me.Controls.Add(Me.BtnScanForTag)
        Me.Controls.Add(Me.BtnWriteTag)
        Me.Controls.Add(Me.LblStatus)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NudTXPower)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmDuplicate"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Duplicate"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.NudTXPower, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TmrFindReader As System.Windows.Forms.Timer
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ReaderStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TsslFW As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NudTXPower As System.Windows.Forms.NumericUpDown
    Friend WithEvents LblStatus As System.Windows.Forms.Label
    Friend WithEvents BtnWriteTag As System.Windows.Forms.Button
    Friend WithEvents BtnScanForTag As System.Windows.Forms.Button
    Friend WithEvents LblTagID As System.Windows.Forms.Label
End Class
