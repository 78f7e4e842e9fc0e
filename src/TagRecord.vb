' Tracks one tag seen by the reader: its RFID tag, an optional tag to write to it, and timestamps,
' status and last error. Update and the LastSeen setter refresh the timestamp that IsExpired
' measures. TagTID supplies the key the manager stores records under.
Imports NorthernApex.RFID.ThingMagic.C1G2

Public Class TagRecord
    Public Enum TagStatus
        None
        Read
        WriteError
        WriteSuccess
        Verified
        Expired
    End Enum

    Private Const MAX_TAG_LIFE_MILLISECS As Integer = 2500

    Private m_RFIDTag As RFIDTag
    Private m_NewTag As RFIDTag

    Private m_dtFirstSeen As DateTime
    Private m_dtLastSeen As DateTime

    Private m_strLastError As String
    Private m_Status As TagStatus = TagStatus.None

    ''' <summary>
    ''' Both constructors stamp the first and last seen times with the same moment and start in Read
    ''' status.
    ''' </summary>
    Public Sub New(ByVal RFIDTag As RFIDTag)

        m_RFIDTag = RFIDTag
        m_NewTag = Nothing

        m_dtFirstSeen = DateTime.Now
        m_dtLastSeen = DateTime.Now
        m_Status = TagStatus.Read
    End Sub

    ''' <summary>
    ''' NewTag is stored unchecked and is shown by ToString whenever it is not Nothing.
    ''' </summary>
    Public Sub New(ByVal RFIDTag As RFIDTag, ByVal NewTag As RFIDTag)


        m_RFIDTag = RFIDTag
        m_NewTag = NewTag

        m_dtFirstSeen = DateTime.Now
        m_dtLastSeen = DateTime.Now
        m_Status = TagStatus.Read
    End Sub

    Public Overrides Function ToString() As String
        ' The format is tag:status, with :newtag appended when a new tag is present.
        Dim strTR As String = String.Format("{0}:{1}", m_RFIDTag, m_Status)
        If Not m_NewTag Is Nothing Then
            strTR = String.Format("{0}:{1}", strTR, m_NewTag)
        End If
        Return strTR
    End Function

    ''' <summary>
    ''' Refreshing LastSeen here keeps a record alive as long as updates keep arriving within the
    ''' expiry window.
    ''' </summary>
    Public Sub Update(ByVal NewStatus As TagStatus)
        m_dtLastSeen = DateTime.Now
        m_Status = NewStatus
    End Sub

    Public ReadOnly Property IsExpired As Boolean
        Get
            ' Expired once more than 2500 ms pass since LastSeen. For example, a record last
            ' updated 3 seconds ago reports True.
            Return (DateTime.Now - m_dtLastSeen).TotalMilliseconds > MAX_TAG_LIFE_MILLISECS
        End Get
    End Property

    Public Property Status() As TagStatus
        Get
            Status = m_Status
        End Get
        Set(ByVal value As TagStatus)
            m_Status = value
        End Set
    End Property

    Public ReadOnly Property FirstSeen As Date
        Get
            Return m_dtFirstSeen
        End Get
    End Property

    Public Property LastSeen() As Date
        Get
            Return m_dtLastSeen
        End Get
        Set(ByVal value As Date)
            m_dtLastSeen = value
        End Set
    End Property

    Public Property LastError() As String
        Get
            LastError = m_strLastError
        End Get
        Set(ByVal value As String)
            m_strLastError = value
        End Set
    End Property

    Public ReadOnly Property RFIDTag As RFIDTag
        Get
            Return m_RFIDTag
        End Get
    End Property

    Public ReadOnly Property TagTID As String
        Get
            ' A record without a tag returns an empty string rather than Nothing. This avoids a
            ' null dictionary key.
            If m_RFIDTag Is Nothing Then
                Return ""
            Else
                Return m_RFIDTag.TID
            End If
        End Get
    End Property

    Public ReadOnly Property NewTag As RFIDTag
        Get
            Return m_NewTag
        End Get
    End Property

End Class
