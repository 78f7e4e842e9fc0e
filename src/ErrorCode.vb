Public Enum ErrorCode
    ''' <summary>
    ''' The general error code. It ranks below every other code, so CoreMessage.IsTxError is True
    ''' only for codes under it.
    ''' </summary>
    E_ERROR = -1
    Success = 0
    E_NO_ERROR = Success
    NotAuthorized = 1
    InvalidActivationKey = 2
    DatabaseError = 3
    OrderDoesNotExist = 4
    ServerFault = 5
    NoResponse = 6
    BaseNotAuthorized = 7
    DatabaseNotUpdated = 8
    DatabaseNotConnected = 9
    ''' <summary>
    ''' Unknown is fixed at 255, kept apart from the consecutive codes 0 to 9.
    ''' </summary>
    Unknown = 255
    E_NOT_SET = Unknown
End Enum
