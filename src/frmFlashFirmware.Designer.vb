<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFlashFirmware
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFlashFirmware))
        Me.FindReaderTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MainStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.ReaderStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.FirmwareStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.FlashFirmwareButton = New System.Windows.Forms.Button()
        Me.MainStatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'FindReaderTimer
        '
        Me.FindReaderTimer.Interval = 1000
        '
        'MainStatusStrip
        '
        Me.MainStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReaderStatusLabel, Me.FirmwareStatusLabel})
        Me.MainStatusStrip.Location = New System.Drawing.Point(0, 95)
        Me.MainStatusStrip.Name = "StatusStrip1"
        Me.MainStatusStrip.Size = New System.Drawing.Size(386, 22)
        Me.MainStatusStrip.SizingGrip = False
        Me.MainStatusStrip.TabIndex = 49
        Me.MainStatusStrip.Text = "StatusStrip1"
        '
        'ReaderStatusLabel
        '
        Me.ReaderStatusLabel.Name = "ReaderStatus"
        Me.ReaderStatusLabel.Size = New System.Drawing.Size(114, 15)
        Me.ReaderStatusLabel.Spring = True
        '
        'FirmwareStatusLabel
        '
        Me.FirmwareStatusLabel.Name = "tsslFW"
        Me.FirmwareStatusLabel.Size = New System.Drawing.Size(23, 15)
        Me.FirmwareStatusLabel.Text = "FW"
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(12, 28)
        Me.StatusLabel.Name = "lblStatus"
        Me.StatusLabel.Size = New System.Drawing.Size(40, 13)
        Me.StatusLabel.TabIndex = 50
        Me.StatusLabel.Text = "Status:"
        '
        'FlashFirmwareButton
        '
        Me.FlashFirmwareButton.Enabled = False
        Me.FlashFirmwareButton.Location = New System.Drawing.Point(58, 56)
        Me.FlashFirmwareButton.Name = "btnFlashFirmware"
        Me.FlashFirmwareButton.Size = New System.Drawing.Size(268, 35)
        Me.FlashFirmwareButton.TabIndex = 51
        Me.FlashFirmwareButton.Text = "Rollback Firmware Version"
        Me.FlashFirmwareButton.UseVisualStyleBackColor = True
        '
        'frmFlashFirmware
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(386, 117)
        Me.Controls.Add(Me.FlashFirmwareButton)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.MainStatusStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmFlashFirmware"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Flash Firmware"
        Me.MainStatusStrip.ResumeLayout(False)
        Me.MainStatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FindReaderTimer As System.Windows.Forms.Timer
    Friend WithEvents MainStatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents ReaderStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents FirmwareStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents FlashFirmwareButton As System.Windows.Forms.Button


End Class
