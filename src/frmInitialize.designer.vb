Imports Holders

Partial Class frmInitialize
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Me.HeaderLabel = New System.Windows.Forms.Label()
        Me.AutoConnectCheckBox = New System.Windows.Forms.CheckBox()
        Me.MainStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.FirstStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SecondStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ThirdStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.FourthStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.FifthStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SixthStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SeventhStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.DetailLabel = New System.Windows.Forms.Label()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.ReadButton = New System.Windows.Forms.Button()
        Me.TagListBox = New System.Windows.Forms.ListBox()
        Me.PollTimer = New System.Windows.Forms.Timer(Me._components)
        Me.SecondaryButton = New System.Windows.Forms.Button()
        Me.RetryTimer = New System.Windows.Forms.Timer(Me._components)
        Me.NoteLabel = New System.Windows.Forms.Label()
        Me.PowerUpDown = New System.Windows.Forms.NumericUpDown()
        Me.PortComboBox = New System.Windows.Forms.ComboBox()
        Me.ConnectButton = New System.Windows.Forms.Button()
        Me.QuaternaryButton = New System.Windows.Forms.Button()
        Me.EpcTextBox = New System.Windows.Forms.MaskedTextBox()
        Me.WriteEpcButton = New System.Windows.Forms.Button()
        Me.CaptionLabel = New System.Windows.Forms.Label()
        Me.SixthButton = New System.Windows.Forms.Button()
        Me.SeventhButton = New System.Windows.Forms.Button()
        Me.ProgressLabel = New System.Windows.Forms.Label()
        Me.ChipIdLabel = New System.Windows.Forms.Label()
        Me.StopButton = New System.Windows.Forms.Button()
        Me.EnableCheckBox = New System.Windows.Forms.CheckBox()
        Me.NinthButton = New System.Windows.Forms.Button()
        Me.TenthButton = New System.Windows.Forms.Button()
        Me.FooterLabel = New System.Windows.Forms.Label()
        Me.VersionLabel = New System.Windows.Forms.Label()
        Me.DataMaskBox = New System.Windows.Forms.MaskedTextBox()
        Me.RegionCheckBox = New System.Windows.Forms.CheckBox()
        Me.MainStatusStrip.SuspendLayout()
        CType(Me.PowerUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Anchor = CType(BlobReader.ReadInt32(2828), System.Windows.Forms.AnchorStyles)
        Me.HeaderLabel.Font = New System.Drawing.Font(StringBlob.ReadString(3321), BlobReader.ReadSingle(2832), CType(BlobReader.ReadInt32(2836), System.Drawing.FontStyle), CType(BlobReader.ReadInt32(2840), System.Drawing.GraphicsUnit), CType(BlobReader.ReadInt32(2844), Byte))
        Me.HeaderLabel.Location = New System.Drawing.Point(BlobReader.ReadInt32(2848), BlobReader.ReadInt32(2852))
        Me.HeaderLabel.Name = StringBlob.ReadString(4398)
        Me.HeaderLabel.Size = New System.Drawing.Size(BlobReader.ReadInt32(2856), BlobReader.ReadInt32(2860))
        Me.HeaderLabel.TabIndex = BlobReader.ReadInt32(2864)
        Me.HeaderLabel.TextAlign = CType(BlobReader.ReadInt32(2868), System.Drawing.ContentAlignment)
        '
        'AutoConnectCheckBox
        '
        Me.AutoConnectCheckBox.AutoSize = BlobReader.ReadInt32(2872) <> 0
        Me.AutoConnectCheckBox.Location = New System.Drawing.Point(BlobReader.ReadInt32(2876), BlobReader.ReadInt32(2880))
        Me.AutoConnectCheckBox.Name = StringBlob.ReadString(3607)
        Me.AutoConnectCheckBox.Size = New System.Drawing.Size(BlobReader.ReadInt32(2884), BlobReader.ReadInt32(2888))
        Me.AutoConnectCheckBox.TabIndex = BlobReader.ReadInt32(2892)
        Me.AutoConnectCheckBox.Text = StringBlob.ReadString(3638)
        Me.AutoConnectCheckBox.UseVisualStyleBackColor = BlobReader.ReadInt32(2896) <> 0
        '
        'MainStatusStrip
        '
        Me.MainStatusStrip.AutoSize = BlobReader.ReadInt32(2900) <> 0
        Me.MainStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FirstStatusLabel, Me.SecondStatusLabel, Me.ThirdStatusLabel, Me.FourthStatusLabel, Me.FifthStatusLabel, Me.SixthStatusLabel, Me.SeventhStatusLabel})
        Me.MainStatusStrip.Location = New System.Drawing.Point(BlobReader.ReadInt32(2936), BlobReader.ReadInt32(2940))
        Me.MainStatusStrip.Name = StringBlob.ReadString(2576)
        Me.MainStatusStrip.Size = New System.Drawing.Size(BlobReader.ReadInt32(2944), BlobReader.ReadInt32(2948))
        Me.MainStatusStrip.SizingGrip = BlobReader.ReadInt32(2952) <> 0
        Me.MainStatusStrip.TabIndex = BlobReader.ReadInt32(2956)
        Me.MainStatusStrip.Text = StringBlob.ReadString(2576)
        '
        'FirstStatusLabel
        '
        Me.FirstStatusLabel.Name = StringBlob.ReadString(4286)
        Me.FirstStatusLabel.Size = New System.Drawing.Size(BlobReader.ReadInt32(2960), BlobReader.ReadInt32(2964))
        Me.FirstStatusLabel.Spring = BlobReader.ReadInt32(2968) <> 0
        '
        'SecondStatusLabel
        '
        Me.SecondStatusLabel.Name = StringBlob.ReadString(6567)
        Me.SecondStatusLabel.Size = New System.Drawing.Size(BlobReader.ReadInt32(2972), BlobReader.ReadInt32(2976))
        Me.SecondStatusLabel.Text = StringBlob.ReadString(6582)
        '
        'ThirdStatusLabel
        '
        Me.ThirdStatusLabel.Name = StringBlob.ReadString(6597)
        Me.ThirdStatusLabel.Size = New System.Drawing.Size(BlobReader.ReadInt32(2980), BlobReader.ReadInt32(2984))
        Me.ThirdStatusLabel.Text = StringBlob.ReadString(6614)
        '
        'FourthStatusLabel
        '
        Me.FourthStatusLabel.Name = StringBlob.ReadString(6631)
        Me.FourthStatusLabel.Size = New System.Drawing.Size(BlobReader.ReadInt32(2988), BlobReader.ReadInt32(2992))
        Me.FourthStatusLabel.Text = StringBlob.ReadString(6662)
        '
        'FifthStatusLabel
        '
        Me.FifthStatusLabel.Name = StringBlob.ReadString(6675)
        Me.FifthStatusLabel.Size = New System.Drawing.Size(BlobReader.ReadInt32(2996), BlobReader.ReadInt32(3000))
        Me.FifthStatusLabel.Text = StringBlob.ReadString(6716)
        '
        'SixthStatusLabel
        '
        Me.SixthStatusLabel.Name = StringBlob.ReadString(6739)
        Me.SixthStatusLabel.Size = New System.Drawing.Size(BlobReader.ReadInt32(3004), BlobReader.ReadInt32(3008))
        Me.SixthStatusLabel.Text = StringBlob.ReadString(6766)
        '
        'SeventhStatusLabel
        '
        Me.SeventhStatusLabel.Name = StringBlob.ReadString(6793)
        Me.SeventhStatusLabel.Size = New System.Drawing.Size(BlobReader.ReadInt32(3012), BlobReader.ReadInt32(3016))
        Me.SeventhStatusLabel.Text = StringBlob.ReadString(6812)
        '
        'DetailLabel
        '
        Me.DetailLabel.Anchor = CType(BlobReader.ReadInt32(3020), System.Windows.Forms.AnchorStyles)
        Me.DetailLabel.AutoSize = BlobReader.ReadInt32(3024) <> 0
        Me.DetailLabel.BackColor = System.Drawing.SystemColors.Window
        Me.DetailLabel.Location = New System.Drawing.Point(BlobReader.ReadInt32(3028), BlobReader.ReadInt32(3032))
        Me.DetailLabel.Name = StringBlob.ReadString(2875)
        Me.DetailLabel.Size = New System.Drawing.Size(BlobReader.ReadInt32(3036), BlobReader.ReadInt32(3040))
        Me.DetailLabel.TabIndex = BlobReader.ReadInt32(3044)
        Me.DetailLabel.Text = StringBlob.ReadString(6831)
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Anchor = CType(BlobReader.ReadInt32(3048), System.Windows.Forms.AnchorStyles)
        Me.DescriptionLabel.AutoSize = BlobReader.ReadInt32(3052) <> 0
        Me.DescriptionLabel.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionLabel.Location = New System.Drawing.Point(BlobReader.ReadInt32(3056), BlobReader.ReadInt32(3060))
        Me.DescriptionLabel.Name = StringBlob.ReadString(2689)
        Me.DescriptionLabel.Size = New System.Drawing.Size(BlobReader.ReadInt32(3064), BlobReader.ReadInt32(3068))
        Me.DescriptionLabel.TabIndex = BlobReader.ReadInt32(3072)
        Me.DescriptionLabel.Text = StringBlob.ReadString(2686)
        '
        'ReadButton
        '
        Me.ReadButton.Anchor = CType(BlobReader.ReadInt32(3076), System.Windows.Forms.AnchorStyles)
        Me.ReadButton.Enabled = BlobReader.ReadInt32(3080) <> 0
        Me.ReadButton.Location = New System.Drawing.Point(BlobReader.ReadInt32(3084), BlobReader.ReadInt32(3088))
        Me.ReadButton.Name = StringBlob.ReadString(6838)
        Me.ReadButton.Size = New System.Drawing.Size(BlobReader.ReadInt32(3092), BlobReader.ReadInt32(3096))
        Me.ReadButton.TabIndex = BlobReader.ReadInt32(3100)
        Me.ReadButton.Text = StringBlob.ReadString(6863)
        Me.ReadButton.UseVisualStyleBackColor = BlobReader.ReadInt32(3104) <> 0
        '
        'TagListBox
        '
        Me.TagListBox.Anchor = CType(BlobReader.ReadInt32(3108), System.Windows.Forms.AnchorStyles)
        Me.TagListBox.FormattingEnabled = BlobReader.ReadInt32(3112) <> 0
        Me.TagListBox.Location = New System.Drawing.Point(BlobReader.ReadInt32(3116), BlobReader.ReadInt32(3120))
        Me.TagListBox.Name = StringBlob.ReadString(6894)
        Me.TagListBox.Size = New System.Drawing.Size(BlobReader.ReadInt32(3124), BlobReader.ReadInt32(3128))
        Me.TagListBox.TabIndex = BlobReader.ReadInt32(3132)
        '
        'PollTimer
        '
        Me.PollTimer.Interval = BlobReader.ReadInt32(3136)
        '
        'SecondaryButton
        '
        Me.SecondaryButton.Location = New System.Drawing.Point(BlobReader.ReadInt32(3140), BlobReader.ReadInt32(3144))
        Me.SecondaryButton.Name = StringBlob.ReadString(6915)
        Me.SecondaryButton.Size = New System.Drawing.Size(BlobReader.ReadInt32(3148), BlobReader.ReadInt32(3152))
        Me.SecondaryButton.TabIndex = BlobReader.ReadInt32(3156)
        Me.SecondaryButton.Text = StringBlob.ReadString(6950)
        Me.SecondaryButton.UseVisualStyleBackColor = BlobReader.ReadInt32(3160) <> 0
        '
        'RetryTimer
        '
        Me.RetryTimer.Interval = BlobReader.ReadInt32(3164)
        '
        'NoteLabel
        '
        Me.NoteLabel.AutoSize = BlobReader.ReadInt32(3168) <> 0
        Me.NoteLabel.Location = New System.Drawing.Point(BlobReader.ReadInt32(3172), BlobReader.ReadInt32(3176))
        Me.NoteLabel.Name = StringBlob.ReadString(4335)
        Me.NoteLabel.Size = New System.Drawing.Size(BlobReader.ReadInt32(3180), BlobReader.ReadInt32(3184))
        Me.NoteLabel.TabIndex = BlobReader.ReadInt32(3188)
        Me.NoteLabel.Text = StringBlob.ReadString(4348)
        '
        'PowerUpDown
        '
        Me.PowerUpDown.Font = New System.Drawing.Font(StringBlob.ReadString(3321), BlobReader.ReadSingle(3192), CType(BlobReader.ReadInt32(3196), System.Drawing.FontStyle), CType(BlobReader.ReadInt32(3200), System.Drawing.GraphicsUnit), CType(BlobReader.ReadInt32(3204), Byte))
        Me.PowerUpDown.Location = New System.Drawing.Point(BlobReader.ReadInt32(3208), BlobReader.ReadInt32(3212))
        Me.PowerUpDown.Maximum = New Decimal(New Integer() {BlobReader.ReadInt32(3224), BlobReader.ReadInt32(3232), BlobReader.ReadInt32(3240), BlobReader.ReadInt32(3248)})
        Me.PowerUpDown.Minimum = New Decimal(New Integer() {BlobReader.ReadInt32(3260), BlobReader.ReadInt32(3268), BlobReader.ReadInt32(3276), BlobReader.ReadInt32(3284)})
        Me.PowerUpDown.Name = StringBlob.ReadString(4377)
        Me.PowerUpDown.Size = New System.Drawing.Size(BlobReader.ReadInt32(3288), BlobReader.ReadInt32(3292))
        Me.PowerUpDown.TabIndex = BlobReader.ReadInt32(3296)
        Me.PowerUpDown.Value = New Decimal(New Integer() {BlobReader.ReadInt32(3308), BlobReader.ReadInt32(3316), BlobReader.ReadInt32(3324), BlobReader.ReadInt32(3332)})
        '
        'PortComboBox
        '
        Me.PortComboBox.FormattingEnabled = BlobReader.ReadInt32(3336) <> 0
        Me.PortComboBox.Location = New System.Drawing.Point(BlobReader.ReadInt32(3340), BlobReader.ReadInt32(3344))
        Me.PortComboBox.Name = StringBlob.ReadString(2525)
        Me.PortComboBox.Size = New System.Drawing.Size(BlobReader.ReadInt32(3348), BlobReader.ReadInt32(3352))
        Me.PortComboBox.TabIndex = BlobReader.ReadInt32(3356)
        '
        'ConnectButton
        '
        Me.ConnectButton.Location = New System.Drawing.Point(BlobReader.ReadInt32(3360), BlobReader.ReadInt32(3364))
        Me.ConnectButton.Name = StringBlob.ReadString(2540)
        Me.ConnectButton.Size = New System.Drawing.Size(BlobReader.ReadInt32(3368), BlobReader.ReadInt32(3372))
        Me.ConnectButton.TabIndex = BlobReader.ReadInt32(3376)
        Me.ConnectButton.Text = StringBlob.ReadString(2561)
        Me.ConnectButton.UseVisualStyleBackColor = BlobReader.ReadInt32(3380) <> 0
        '
        'QuaternaryButton
        '
        Me.QuaternaryButton.Location = New System.Drawing.Point(BlobReader.ReadInt32(3384), BlobReader.ReadInt32(3388))
        Me.QuaternaryButton.Name = StringBlob.ReadString(3667)
        Me.QuaternaryButton.Size = New System.Drawing.Size(BlobReader.ReadInt32(3392), BlobReader.ReadInt32(3396))
        Me.QuaternaryButton.TabIndex = BlobReader.ReadInt32(3400)
        Me.QuaternaryButton.Text = StringBlob.ReadString(3692)
        Me.QuaternaryButton.UseVisualStyleBackColor = BlobReader.ReadInt32(3404) <> 0
        '
        'EpcTextBox
        '
        Me.EpcTextBox.CutCopyMaskFormat = CType(BlobReader.ReadInt32(3408), System.Windows.Forms.MaskFormat)
        Me.EpcTextBox.Location = New System.Drawing.Point(BlobReader.ReadInt32(3412), BlobReader.ReadInt32(3416))
        Me.EpcTextBox.Mask = StringBlob.ReadString(3711)
        Me.EpcTextBox.Name = StringBlob.ReadString(3784)
        Me.EpcTextBox.Size = New System.Drawing.Size(BlobReader.ReadInt32(3420), BlobReader.ReadInt32(3424))
        Me.EpcTextBox.TabIndex = BlobReader.ReadInt32(3428)
        '
        'WriteEpcButton
        '
        Me.WriteEpcButton.Enabled = BlobReader.ReadInt32(3432) <> 0
        Me.WriteEpcButton.Location = New System.Drawing.Point(BlobReader.ReadInt32(3436), BlobReader.ReadInt32(3440))
        Me.WriteEpcButton.Name = StringBlob.ReadString(3801)
        Me.WriteEpcButton.Size = New System.Drawing.Size(BlobReader.ReadInt32(3444), BlobReader.ReadInt32(3448))
        Me.WriteEpcButton.TabIndex = BlobReader.ReadInt32(3452)
        Me.WriteEpcButton.Text = StringBlob.ReadString(3822)
        Me.WriteEpcButton.UseVisualStyleBackColor = BlobReader.ReadInt32(3456) <> 0
        '
        'CaptionLabel
        '
        Me.CaptionLabel.AutoSize = BlobReader.ReadInt32(3460) <> 0
        Me.CaptionLabel.Location = New System.Drawing.Point(BlobReader.ReadInt32(3464), BlobReader.ReadInt32(3468))
        Me.CaptionLabel.Name = StringBlob.ReadString(6975)
        Me.CaptionLabel.Size = New System.Drawing.Size(BlobReader.ReadInt32(3472), BlobReader.ReadInt32(3476))
        Me.CaptionLabel.TabIndex = BlobReader.ReadInt32(3480)
        Me.CaptionLabel.Text = StringBlob.ReadString(4417)
        '
        'SixthButton
        '
        Me.SixthButton.Location = New System.Drawing.Point(BlobReader.ReadInt32(3484), BlobReader.ReadInt32(3488))
        Me.SixthButton.Name = StringBlob.ReadString(7006)
        Me.SixthButton.Size = New System.Drawing.Size(BlobReader.ReadInt32(3492), BlobReader.ReadInt32(3496))
        Me.SixthButton.TabIndex = BlobReader.ReadInt32(3500)
        Me.SixthButton.Text = StringBlob.ReadString(7025)
        Me.SixthButton.UseVisualStyleBackColor = BlobReader.ReadInt32(3504) <> 0
        '
        'SeventhButton
        '
        Me.SeventhButton.Location = New System.Drawing.Point(BlobReader.ReadInt32(3508), BlobReader.ReadInt32(3512))
        Me.SeventhButton.Name = StringBlob.ReadString(7038)
        Me.SeventhButton.Size = New System.Drawing.Size(BlobReader.ReadInt32(3516), BlobReader.ReadInt32(3520))
        Me.SeventhButton.TabIndex = BlobReader.ReadInt32(3524)
        Me.SeventhButton.Text = StringBlob.ReadString(7057)
        Me.SeventhButton.UseVisualStyleBackColor = BlobReader.ReadInt32(3528) <> 0
        '
        'ProgressLabel
        '
        Me.ProgressLabel.Anchor = CType(BlobReader.ReadInt32(3532), System.Windows.Forms.AnchorStyles)
        Me.ProgressLabel.AutoSize = BlobReader.ReadInt32(3536) <> 0
        Me.ProgressLabel.BackColor = System.Drawing.SystemColors.Window
        Me.ProgressLabel.Location = New System.Drawing.Point(BlobReader.ReadInt32(3540), BlobReader.ReadInt32(3544))
        Me.ProgressLabel.Name = StringBlob.ReadString(7070)
        Me.ProgressLabel.Size = New System.Drawing.Size(BlobReader.ReadInt32(3548), BlobReader.ReadInt32(3552))
        Me.ProgressLabel.TabIndex = BlobReader.ReadInt32(3556)
        Me.ProgressLabel.Text = StringBlob.ReadString(7083)
        '
        'ChipIdLabel
        '
        Me.ChipIdLabel.Anchor = CType(BlobReader.ReadInt32(3560), System.Windows.Forms.AnchorStyles)
        Me.ChipIdLabel.AutoSize = BlobReader.ReadInt32(3564) <> 0
        Me.ChipIdLabel.BackColor = System.Drawing.SystemColors.Window
        Me.ChipIdLabel.Location = New System.Drawing.Point(BlobReader.ReadInt32(3568), BlobReader.ReadInt32(3572))
        Me.ChipIdLabel.Name = StringBlob.ReadString(7090)
        Me.ChipIdLabel.Size = New System.Drawing.Size(BlobReader.ReadInt32(3576), BlobReader.ReadInt32(3580))
        Me.ChipIdLabel.TabIndex = BlobReader.ReadInt32(3584)
        Me.ChipIdLabel.Text = StringBlob.ReadString(2686)
        '
        'StopButton
        '
        Me.StopButton.Anchor = CType(BlobReader.ReadInt32(3588), System.Windows.Forms.AnchorStyles)
        Me.StopButton.Enabled = BlobReader.ReadInt32(3592) <> 0
        Me.StopButton.Location = New System.Drawing.Point(BlobReader.ReadInt32(3596), BlobReader.ReadInt32(3600))
        Me.StopButton.Name = StringBlob.ReadString(7109)
        Me.StopButton.Size = New System.Drawing.Size(BlobReader.ReadInt32(3604), BlobReader.ReadInt32(3608))
        Me.StopButton.TabIndex = BlobReader.ReadInt32(3612)
        Me.StopButton.Text = StringBlob.ReadString(6863)
        Me.StopButton.UseVisualStyleBackColor = BlobReader.ReadInt32(3616) <> 0
        '
        'EnableCheckBox
        '
        Me.EnableCheckBox.AutoSize = BlobReader.ReadInt32(3620) <> 0
        Me.EnableCheckBox.Location = New System.Drawing.Point(BlobReader.ReadInt32(3624), BlobReader.ReadInt32(3628))
        Me.EnableCheckBox.Name = StringBlob.ReadString(7142)
        Me.EnableCheckBox.Size = New System.Drawing.Size(BlobReader.ReadInt32(3632), BlobReader.ReadInt32(3636))
        Me.EnableCheckBox.TabIndex = BlobReader.ReadInt32(3640)
        Me.EnableCheckBox.Text = StringBlob.ReadString(7159)
        Me.EnableCheckBox.UseVisualStyleBackColor = BlobReader.ReadInt32(3644) <> 0
        '
        'NinthButton
        '
        Me.NinthButton.Anchor = CType(BlobReader.ReadInt32(3648), System.Windows.Forms.AnchorStyles)
        Me.NinthButton.Enabled = BlobReader.ReadInt32(3652) <> 0
        Me.NinthButton.Location = New System.Drawing.Point(BlobReader.ReadInt32(3656), BlobReader.ReadInt32(3660))
        Me.NinthButton.Name = StringBlob.ReadString(3131)
        Me.NinthButton.Size = New System.Drawing.Size(BlobReader.ReadInt32(3664), BlobReader.ReadInt32(3668))
        Me.NinthButton.TabIndex = BlobReader.ReadInt32(3672)
        Me.NinthButton.Text = StringBlob.ReadString(7174)
        Me.NinthButton.UseVisualStyleBackColor = BlobReader.ReadInt32(3676) <> 0
        '
        'TenthButton
        '
        Me.TenthButton.Anchor = CType(BlobReader.ReadInt32(3680), System.Windows.Forms.AnchorStyles)
        Me.TenthButton.Enabled = BlobReader.ReadInt32(3684) <> 0
        Me.TenthButton.Location = New System.Drawing.Point(BlobReader.ReadInt32(3688), BlobReader.ReadInt32(3692))
        Me.TenthButton.Name = StringBlob.ReadString(7209)
        Me.TenthButton.Size = New System.Drawing.Size(BlobReader.ReadInt32(3696), BlobReader.ReadInt32(3700))
        Me.TenthButton.TabIndex = BlobReader.ReadInt32(3704)
        Me.TenthButton.Text = StringBlob.ReadString(7246)
        Me.TenthButton.UseVisualStyleBackColor = BlobReader.ReadInt32(3708) <> 0
        '
        'FooterLabel
        '
        Me.FooterLabel.Anchor = CType(BlobReader.ReadInt32(3712), System.Windows.Forms.AnchorStyles)
        Me.FooterLabel.AutoSize = BlobReader.ReadInt32(3716) <> 0
        Me.FooterLabel.BackColor = System.Drawing.SystemColors.Window
        Me.FooterLabel.Location = New System.Drawing.Point(BlobReader.ReadInt32(3720), BlobReader.ReadInt32(3724))
        Me.FooterLabel.Name = StringBlob.ReadString(3037)
        Me.FooterLabel.Size = New System.Drawing.Size(BlobReader.ReadInt32(3728), BlobReader.ReadInt32(3732))
        Me.FooterLabel.TabIndex = BlobReader.ReadInt32(3736)
        Me.FooterLabel.Text = StringBlob.ReadString(7281)
        '
        'VersionLabel
        '
        Me.VersionLabel.Anchor = CType(BlobReader.ReadInt32(3740), System.Windows.Forms.AnchorStyles)
        Me.VersionLabel.AutoSize = BlobReader.ReadInt32(3744) <> 0
        Me.VersionLabel.BackColor = System.Drawing.SystemColors.Window
        Me.VersionLabel.Location = New System.Drawing.Point(BlobReader.ReadInt32(3748), BlobReader.ReadInt32(3752))
        Me.VersionLabel.Name = StringBlob.ReadString(7288)
        Me.VersionLabel.Size = New System.Drawing.Size(BlobReader.ReadInt32(3756), BlobReader.ReadInt32(3760))
        Me.VersionLabel.TabIndex = BlobReader.ReadInt32(3764)
        Me.VersionLabel.Text = StringBlob.ReadString(2686)
        '
        'DataMaskBox
        '
        Me.DataMaskBox.CutCopyMaskFormat = CType(BlobReader.ReadInt32(3768), System.Windows.Forms.MaskFormat)
        Me.DataMaskBox.Location = New System.Drawing.Point(BlobReader.ReadInt32(3772), BlobReader.ReadInt32(3776))
        Me.DataMaskBox.Mask = StringBlob.ReadString(7311)
        Me.DataMaskBox.Name = StringBlob.ReadString(7324)
        Me.DataMaskBox.Size = New System.Drawing.Size(BlobReader.ReadInt32(3780), BlobReader.ReadInt32(3784))
        Me.DataMaskBox.TabIndex = BlobReader.ReadInt32(3788)
        '
        'RegionCheckBox
        '
        Me.RegionCheckBox.AutoSize = BlobReader.ReadInt32(3792) <> 0
        Me.RegionCheckBox.Location = New System.Drawing.Point(BlobReader.ReadInt32(3796), BlobReader.ReadInt32(3800))
        Me.RegionCheckBox.Name = StringBlob.ReadString(7335)
        Me.RegionCheckBox.Size = New System.Drawing.Size(BlobReader.ReadInt32(3804), BlobReader.ReadInt32(3808))
        Me.RegionCheckBox.TabIndex = BlobReader.ReadInt32(3812)
        Me.RegionCheckBox.Text = StringBlob.ReadString(7346)
        Me.RegionCheckBox.UseVisualStyleBackColor = BlobReader.ReadInt32(3816) <> 0
        '
        'frmInitialize
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(BlobReader.ReadSingle(3820), BlobReader.ReadSingle(3824))
        Me.AutoScaleMode = CType(BlobReader.ReadInt32(3828), System.Windows.Forms.AutoScaleMode)
        Me.ClientSize = New System.Drawing.Size(BlobReader.ReadInt32(3832), BlobReader.ReadInt32(3836))
        Me.Controls.Add(Me.RegionCheckBox)
        Me.Controls.Add(Me.DataMaskBox)
        Me.Controls.Add(Me.FooterLabel)
        Me.Controls.Add(Me.VersionLabel)
        Me.Controls.Add(Me.TenthButton)
        Me.Controls.Add(Me.NinthButton)
        Me.Controls.Add(Me.EnableCheckBox)
        Me.Controls.Add(Me.StopButton)
        Me.Controls.Add(Me.ProgressLabel)
        Me.Controls.Add(Me.ChipIdLabel)
        Me.Controls.Add(Me.SeventhButton)
        Me.Controls.Add(Me.SixthButton)
        Me.Controls.Add(Me.CaptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.Controls.Add(Me.AutoConnectCheckBox)
        Me.Controls.Add(Me.MainStatusStrip)
        Me.Controls.Add(Me.DetailLabel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.ReadButton)
        Me.Controls.Add(Me.TagListBox)
        Me.Controls.Add(Me.SecondaryButton)
        Me.Controls.Add(Me.NoteLabel)
        Me.Controls.Add(Me.PowerUpDown)
        Me.Controls.Add(Me.PortComboBox)
        Me.Controls.Add(Me.ConnectButton)
        Me.Controls.Add(Me.QuaternaryButton)
        Me.Controls.Add(Me.EpcTextBox)
        Me.Controls.Add(Me.WriteEpcButton)
        Me.Name = StringBlob.ReadString(7353)
        Me.StartPosition = CType(BlobReader.ReadInt32(3840), System.Windows.Forms.FormStartPosition)
        Me.Text = StringBlob.ReadString(7353)
        Me.MainStatusStrip.ResumeLayout(BlobReader.ReadInt32(3844) <> 0)
        Me.MainStatusStrip.PerformLayout()
        CType(Me.PowerUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(BlobReader.ReadInt32(3848) <> 0)
        Me.PerformLayout()

    End Sub

#End Region

End Class
