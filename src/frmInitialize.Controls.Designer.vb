Partial Class frmInitialize
    Inherits System.Windows.Forms.Form

    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents AutoConnectCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MainStatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents FirstStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SecondStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ThirdStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents FourthStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents FifthStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SixthStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SeventhStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents DetailLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents ReadButton As System.Windows.Forms.Button
    Friend WithEvents TagListBox As System.Windows.Forms.ListBox
    Friend WithEvents PollTimer As System.Windows.Forms.Timer
    Friend WithEvents SecondaryButton As System.Windows.Forms.Button
    Friend WithEvents RetryTimer As System.Windows.Forms.Timer
    Friend WithEvents NoteLabel As System.Windows.Forms.Label
    Friend WithEvents PowerUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents PortComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ConnectButton As System.Windows.Forms.Button
    Friend WithEvents QuaternaryButton As System.Windows.Forms.Button
    Friend WithEvents EpcTextBox As System.Windows.Forms.MaskedTextBox
    Friend WithEvents WriteEpcButton As System.Windows.Forms.Button
    Friend WithEvents CaptionLabel As System.Windows.Forms.Label
    Friend WithEvents SixthButton As System.Windows.Forms.Button
    Friend WithEvents SeventhButton As System.Windows.Forms.Button
    Friend WithEvents ProgressLabel As System.Windows.Forms.Label
    Friend WithEvents ChipIdLabel As System.Windows.Forms.Label
    Friend WithEvents StopButton As System.Windows.Forms.Button
    Friend WithEvents EnableCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents NinthButton As System.Windows.Forms.Button
    Friend WithEvents TenthButton As System.Windows.Forms.Button
    Friend WithEvents FooterLabel As System.Windows.Forms.Label
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
    Friend WithEvents DataMaskBox As System.Windows.Forms.MaskedTextBox
    Friend WithEvents RegionCheckBox As System.Windows.Forms.CheckBox
End Class
