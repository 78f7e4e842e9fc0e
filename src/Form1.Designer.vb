<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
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
        Me.cboPort = New System.Windows.Forms.ComboBox()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.tsslReaderStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblBLVersion = New System.Windows.Forms.Label()
        Me.lblFWVersion = New System.Windows.Forms.Label()
        Me.lblApplicationFWDate = New System.Windows.Forms.Label()
        Me.lblHWVersion = New System.Windows.Forms.Label()
        Me.lblSupportedProtocols = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.grpTagRead = New System.Windows.Forms.GroupBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btnReadTagSingle = New System.Windows.Forms.Button()
        Me.btnReadTID = New System.Windows.Forms.Button()
        Me.btnClearTagBuffer = New System.Windows.Forms.Button()
        Me.lblNumTags = New System.Windows.Forms.Label()
        Me.lsvTags = New System.Windows.Forms.ListView()
        Me.colEPC = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colReadCount = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colRSSI = New System.Windows.Forms.ColumnHeader()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiKillTag = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnGetTags = New System.Windows.Forms.Button()
        Me.btnReadMultiple = New System.Windows.Forms.Button()
        Me.cbAutoIncrement = New System.Windows.Forms.CheckBox()
        Me.btnIncrement = New System.Windows.Forms.Button()
        Me.txtTagID = New System.Windows.Forms.MaskedTextBox()
        Me.btnWriteID = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.StatusStrip1.SuspendLayout()
        Me.grpTagRead.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cboPort
        '
        Me.cboPort.FormattingEnabled = True
        Me.cboPort.Location = New System.Drawing.Point(8, 8)
        Me.cboPort.Name = "cboPort"
        Me.cboPort.Size = New System.Drawing.Size(160, 21)
        Me.cboPort.TabIndex = 0
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(176, 8)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(112, 23)
        Me.btnConnect.TabIndex = 1
        Me.btnConnect.Text = "Connect"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsslReaderStatus})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 156)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(296, 22)
        Me.StatusStrip1.TabIndex = 2
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'tsslReaderStatus
        '
        Me.tsslReaderStatus.Name = "tsslReaderStatus"
        Me.tsslReaderStatus.Size = New System.Drawing.Size(0, 17)
        Me.tsslReaderStatus.Text = "Not connected"
        '
        'lblBLVersion
        '
        Me.lblBLVersion.AutoSize = True
        Me.lblBLVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblBLVersion.Location = New System.Drawing.Point(176, 40)
        Me.lblBLVersion.Name = "lblBLVersion"
        Me.lblBLVersion.Size = New System.Drawing.Size(112, 16)
        Me.lblBLVersion.TabIndex = 3
        Me.lblBLVersion.Text = " "
        '
        'lblFWVersion
        '
        Me.lblFWVersion.AutoSize = True
        Me.lblFWVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblFWVersion.Location = New System.Drawing.Point(176, 56)
        Me.lblFWVersion.Name = "lblFWVersion"
        Me.lblFWVersion.Size = New System.Drawing.Size(112, 16)
        Me.lblFWVersion.TabIndex = 4
        Me.lblFWVersion.Text = " "
        '
        'lblApplicationFWDate
        '
        Me.lblApplicationFWDate.AutoSize = True
        Me.lblApplicationFWDate.BackColor = System.Drawing.Color.Transparent
        Me.lblApplicationFWDate.Location = New System.Drawing.Point(176, 72)
        Me.lblApplicationFWDate.Name = "lblApplicationFWDate"
        Me.lblApplicationFWDate.Size = New System.Drawing.Size(112, 16)
        Me.lblApplicationFWDate.TabIndex = 5
        Me.lblApplicationFWDate.Text = " "
        '
        'lblHWVersion
        '
        Me.lblHWVersion.AutoSize = True
        Me.lblHWVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblHWVersion.Location = New System.Drawing.Point(176, 88)
        Me.lblHWVersion.Name = "lblHWVersion"
        Me.lblHWVersion.Size = New System.Drawing.Size(112, 16)
        Me.lblHWVersion.TabIndex = 6
        Me.lblHWVersion.Text = " "
        '
        'lblSupportedProtocols
        '
        Me.lblSupportedProtocols.AutoSize = True
        Me.lblSupportedProtocols.BackColor = System.Drawing.Color.Transparent
        Me.lblSupportedProtocols.Location = New System.Drawing.Point(176, 104)
        Me.lblSupportedProtocols.Name = "lblSupportedProtocols"
        Me.lblSupportedProtocols.Size = New System.Drawing.Size(112, 16)
        Me.lblSupportedProtocols.TabIndex = 7
        Me.lblSupportedProtocols.Text = " "
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(8, 120)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(160, 16)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "Supported Protocols: "
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(8, 104)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(160, 16)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "HW Version: "
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(8, 72)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(160, 16)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "App. FW Build Date: "
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(8, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(160, 16)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "App. FW Version:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(8, 40)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(160, 16)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Bootloader Version: "
        '
        'grpTagRead
        '
        Me.grpTagRead.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpTagRead.Controls.Add(Me.Button2)
        Me.grpTagRead.Controls.Add(Me.Button1)
        Me.grpTagRead.Controls.Add(Me.btnReadTagSingle)
        Me.grpTagRead.Controls.Add(Me.btnReadTID)
        Me.grpTagRead.Controls.Add(Me.btnClearTagBuffer)
        Me.grpTagRead.Controls.Add(Me.lblNumTags)
        Me.grpTagRead.Controls.Add(Me.lsvTags)
        Me.grpTagRead.Controls.Add(Me.btnGetTags)
        Me.grpTagRead.Controls.Add(Me.btnReadMultiple)
        Me.grpTagRead.Enabled = False
        Me.grpTagRead.Location = New System.Drawing.Point(8, 224)
        Me.grpTagRead.Name = "grpTagRead"
        Me.grpTagRead.Size = New System.Drawing.Size(280, 200)
        Me.grpTagRead.TabIndex = 14
        Me.grpTagRead.TabStop = False
        Me.grpTagRead.Text = "Read Multiple Tags"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(152, 40)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(16, 23)
        Me.Button1.TabIndex = 15
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'btnReadTagSingle
        '
        Me.btnReadTagSingle.Location = New System.Drawing.Point(144, 40)
        Me.btnReadTagSingle.Name = "btnReadTagSingle"
        Me.btnReadTagSingle.Size = New System.Drawing.Size(128, 23)
        Me.btnReadTagSingle.TabIndex = 13
        Me.btnReadTagSingle.Text = "Read Tag (Single)"
        Me.btnReadTagSingle.UseVisualStyleBackColor = True
        '
        'btnReadTID
        '
        Me.btnReadTID.Location = New System.Drawing.Point(8, 40)
        Me.btnReadTID.Name = "btnReadTID"
        Me.btnReadTID.Size = New System.Drawing.Size(128, 23)
        Me.btnReadTID.TabIndex = 14
        Me.btnReadTID.Text = "Read TID"
        Me.btnReadTID.UseVisualStyleBackColor = True
        '
        'btnClearTagBuffer
        '
        Me.btnClearTagBuffer.Location = New System.Drawing.Point(8, 128)
        Me.btnClearTagBuffer.Name = "btnClearTagBuffer"
        Me.btnClearTagBuffer.Size = New System.Drawing.Size(128, 23)
        Me.btnClearTagBuffer.TabIndex = 19
        Me.btnClearTagBuffer.Text = "Clear Tag Buffer"
        Me.btnClearTagBuffer.UseVisualStyleBackColor = True
        '
        'lblNumTags
        '
        Me.lblNumTags.AutoSize = True
        Me.lblNumTags.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNumTags.Location = New System.Drawing.Point(144, 152)
        Me.lblNumTags.Name = "lblNumTags"
        Me.lblNumTags.Size = New System.Drawing.Size(128, 16)
        Me.lblNumTags.TabIndex = 0
        Me.lblNumTags.Text = "0"
        '
        'lsvTags
        '
        Me.lsvTags.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lsvTags.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colEPC, Me.colReadCount, Me.colRSSI})
        Me.lsvTags.ContextMenuStrip = Me.ContextMenuStrip1
        Me.lsvTags.Location = New System.Drawing.Point(8, 168)
        Me.lsvTags.Name = "lsvTags"
        Me.lsvTags.Size = New System.Drawing.Size(264, 120)
        Me.lsvTags.TabIndex = 15
        Me.lsvTags.UseCompatibleStateImageBehavior = False
        Me.lsvTags.View = System.Windows.Forms.View.Details
        '
        'colEPC
        '
        Me.colEPC.Text = "EPC"
        Me.colEPC.Width = 150
        '
        'colReadCount
        '
        Me.colReadCount.Text = "ReadCnt"
        '
        'colRSSI
        '
        Me.colRSSI.Text = "RSSI"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiKillTag})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(100, 26)
        '
        'tsmiKillTag
        '
        Me.tsmiKillTag.Name = "tsmiKillTag"
        Me.tsmiKillTag.Size = New System.Drawing.Size(99, 22)
        Me.tsmiKillTag.Text = "Kill Tag"
        '
        'btnGetTags
        '
        Me.btnGetTags.Location = New System.Drawing.Point(8, 16)
        Me.btnGetTags.Name = "btnGetTags"
        Me.btnGetTags.Size = New System.Drawing.Size(112, 23)
        Me.btnGetTags.TabIndex = 15
        Me.btnGetTags.Text = "Read Multiple"
        Me.btnGetTags.UseVisualStyleBackColor = True
        '
        'btnReadMultiple
        '
        Me.btnReadMultiple.Location = New System.Drawing.Point(8, 96)
        Me.btnReadMultiple.Name = "btnReadMultiple"
        Me.btnReadMultiple.Size = New System.Drawing.Size(128, 23)
        Me.btnReadMultiple.TabIndex = 20
        Me.btnReadMultiple.Text = "Read Multiple (Async)"
        Me.btnReadMultiple.UseVisualStyleBackColor = True
        '
        'cbAutoIncrement
        '
        Me.cbAutoIncrement.AutoSize = True
        Me.cbAutoIncrement.Location = New System.Drawing.Point(144, 20)
        Me.cbAutoIncrement.Name = "cbAutoIncrement"
        Me.cbAutoIncrement.Size = New System.Drawing.Size(120, 16)
        Me.cbAutoIncrement.TabIndex = 9
        Me.cbAutoIncrement.Text = "Auto Increment"
        Me.cbAutoIncrement.UseVisualStyleBackColor = True
        '
        'btnIncrement
        '
        Me.btnIncrement.Location = New System.Drawing.Point(8, 144)
        Me.btnIncrement.Name = "btnIncrement"
        Me.btnIncrement.Size = New System.Drawing.Size(128, 23)
        Me.btnIncrement.TabIndex = 18
        Me.btnIncrement.Text = "Set EPC To Increment"
        Me.btnIncrement.UseVisualStyleBackColor = True
        '
        'txtTagID
        '
        Me.txtTagID.CutCopyMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        Me.txtTagID.Location = New System.Drawing.Point(144, 120)
        Me.txtTagID.Mask = ">AA AA AA AA AA AA AA AA AA AA AA AA"
        Me.txtTagID.Name = "txtTagID"
        Me.txtTagID.Size = New System.Drawing.Size(128, 26)
        Me.txtTagID.TabIndex = 17
        '
        'btnWriteID
        '
        Me.btnWriteID.Enabled = False
        Me.btnWriteID.Location = New System.Drawing.Point(144, 96)
        Me.btnWriteID.Name = "btnWriteID"
        Me.btnWriteID.Size = New System.Drawing.Size(128, 23)
        Me.btnWriteID.TabIndex = 16
        Me.btnWriteID.Text = "Set EPC"
        Me.btnWriteID.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(152, 72)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(16, 23)
        Me.Button2.TabIndex = 15
        Me.Button2.Text = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(5.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(296, 178)
        Me.Controls.Add(Me.cbAutoIncrement)
        Me.Controls.Add(Me.btnIncrement)
        Me.Controls.Add(Me.txtTagID)
        Me.Controls.Add(Me.btnWriteID)
        Me.Controls.Add(Me.grpTagRead)
        Me.Controls.Add(Me.lblBLVersion)
        Me.Controls.Add(Me.lblFWVersion)
        Me.Controls.Add(Me.lblApplicationFWDate)
        Me.Controls.Add(Me.lblHWVersion)
        Me.Controls.Add(Me.lblSupportedProtocols)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.cboPort)
        Me.Controls.Add(Me.btnConnect)
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.grpTagRead.ResumeLayout(False)
        Me.grpTagRead.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cboPort As System.Windows.Forms.ComboBox
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents tsslReaderStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblBLVersion As System.Windows.Forms.Label
    Friend WithEvents lblFWVersion As System.Windows.Forms.Label
    Friend WithEvents lblApplicationFWDate As System.Windows.Forms.Label
    Friend WithEvents lblHWVersion As System.Windows.Forms.Label
    Friend WithEvents lblSupportedProtocols As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents grpTagRead As System.Windows.Forms.GroupBox
    Friend WithEvents lsvTags As System.Windows.Forms.ListView
    Friend WithEvents btnGetTags As System.Windows.Forms.Button
    Friend WithEvents btnReadMultiple As System.Windows.Forms.Button
    Friend WithEvents lblNumTags As System.Windows.Forms.Label
    Friend WithEvents colEPC As System.Windows.Forms.ColumnHeader
    Friend WithEvents colReadCount As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnClearTagBuffer As System.Windows.Forms.Button
    Friend WithEvents cbAutoIncrement As System.Windows.Forms.CheckBox
    Friend WithEvents btnIncrement As System.Windows.Forms.Button
    Friend WithEvents txtTagID As System.Windows.Forms.MaskedTextBox
    Friend WithEvents btnWriteID As System.Windows.Forms.Button
    Friend WithEvents btnReadTID As System.Windows.Forms.Button
    Friend WithEvents btnReadTagSingle As System.Windows.Forms.Button
    Friend WithEvents colRSSI As System.Windows.Forms.ColumnHeader
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiKillTag As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button

End Class
