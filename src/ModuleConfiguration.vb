''' <summary>
''' The reader settings frmInitialize loads in OnLoad and stores when it closes. Each one reads and
''' writes the user-scoped My.Settings value of the same name; Sub Main saves them on exit.
''' </summary>
Friend Module ModuleConfiguration

    Public Property AutoDetect() As Boolean
        Get
            Return My.Settings.AutoDetect
        End Get
        Set(ByVal value As Boolean)
            My.Settings.AutoDetect = value
        End Set
    End Property

    Public Property LastSerialNumber() As String
        Get
            Return My.Settings.LastSerialNumber
        End Get
        Set(ByVal value As String)
            My.Settings.LastSerialNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Read power in hundredths, so 100 shows as 1 in frmInitialize's PowerUpDown.
    ''' </summary>
    Public Property AntennaPortReadPower() As Integer
        Get
            Return My.Settings.AntennaPortReadPower
        End Get
        Set(ByVal value As Integer)
            My.Settings.AntennaPortReadPower = value
        End Set
    End Property

    Public ReadOnly Property KillPassword() As String
        Get
            Return My.Settings.KillPassword
        End Get
    End Property

    Public ReadOnly Property AccessPassword() As String
        Get
            Return My.Settings.AccessPassword
        End Get
    End Property

End Module
