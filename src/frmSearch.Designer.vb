<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearch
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.CheckReaderTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TagListGrid = New System.Windows.Forms.DataGridView()
        Me.TagIdColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RssiColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ReaderStatusLabel = New System.Windows.Forms.Label()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.TxPowerUpDown = New System.Windows.Forms.NumericUpDown()
        CType(Me.TagListGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxPowerUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CheckReaderTimer
        '
        Me.CheckReaderTimer.Interval = 1000
        '
        'TagListGrid
        '
        Me.TagListGrid.AllowUserToAddRows = False
        Me.TagListGrid.AllowUserToDeleteRows = False
        Me.TagListGrid.AllowUserToResizeColumns = False
        Me.TagListGrid.AllowUserToResizeRows = False
        Me.TagListGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.TagListGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.TagListGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.TagListGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TagIdColumn, Me.RssiColumn})
        Me.TagListGrid.Location = New System.Drawing.Point(3, 3)
        Me.TagListGrid.Name = "dgvTagList"
        Me.TagListGrid.ReadOnly = True
        Me.TagListGrid.RowHeadersVisible = False
        Me.TagListGrid.RowTemplate.DefaultCellStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TagListGrid.RowTemplate.Height = 24
        Me.TagListGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.TagListGrid.Size = New System.Drawing.Size(279, 150)
        Me.TagListGrid.TabIndex = 0
        '
        'TagIdColumn
        '
        Me.TagIdColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.TagIdColumn.HeaderText = "Tag ID"
        Me.TagIdColumn.Name = "colTagId"
        Me.TagIdColumn.ReadOnly = True
        '
        'RssiColumn
        '
        Me.RssiColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.RssiColumn.HeaderText = "RSSI"
        Me.RssiColumn.Name = "colRSSI"
        Me.RssiColumn.ReadOnly = True
        Me.RssiColumn.Width = 60
        '
        'ReaderStatusLabel
        '
        Me.ReaderStatusLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ReaderStatusLabel.BackColor = System.Drawing.SystemColors.Control
        Me.ReaderStatusLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ReaderStatusLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReaderStatusLabel.Location = New System.Drawing.Point(2, 156)
        Me.ReaderStatusLabel.Name = "lblReaderStatus"
        Me.ReaderStatusLabel.Size = New System.Drawing.Size(153, 24)
        Me.ReaderStatusLabel.TabIndex = 3
        Me.ReaderStatusLabel.Text = "Connecting Reader"
        Me.ReaderStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'InfoLabel
        '
        Me.InfoLabel.AutoSize = True
        Me.InfoLabel.Location = New System.Drawing.Point(112, 15)
        Me.InfoLabel.Name = "Label1"
        Me.InfoLabel.Size = New System.Drawing.Size(48, 13)
        Me.InfoLabel.TabIndex = 4
        Me.InfoLabel.Text = "TX Power"
        '
        'TxPowerUpDown
        '
        Me.TxPowerUpDown.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxPowerUpDown.Location = New System.Drawing.Point(165, 13)
        Me.TxPowerUpDown.Maximum = New Decimal(New Integer() {113, 0, 0, 0})
        Me.TxPowerUpDown.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.TxPowerUpDown.Name = "nudTXPower"
        Me.TxPowerUpDown.Size = New System.Drawing.Size(110, 20)
        Me.TxPowerUpDown.TabIndex = 5
        Me.TxPowerUpDown.Value = New Decimal(New Integer() {113, 0, 0, 0})
        '
        'frmSearch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(285, 182)
        Me.Controls.Add(Me.InfoLabel)
        Me.Controls.Add(Me.TxPowerUpDown)
        Me.Controls.Add(Me.ReaderStatusLabel)
        Me.Controls.Add(Me.TagListGrid)
        Me.Name = "frmSearch"
        Me.Text = "frmSearch"
        CType(Me.TagListGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxPowerUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CheckReaderTimer As System.Windows.Forms.Timer
    Friend WithEvents TagListGrid As System.Windows.Forms.DataGridView
    Friend WithEvents TagIdColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RssiColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ReaderStatusLabel As System.Windows.Forms.Label
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents TxPowerUpDown As System.Windows.Forms.NumericUpDown
End Class
