Public Enum ErrorCode
    Success = 0
    NotAuthorized = 1
    InvalidActivationKey = 2
    DatabaseError = 3
    OrderDoesNotExist = 4
    ServerFault = 5
    NoResponse = 6
    BaseNotAuthorized = 7
    ''' <summary>
    ''' Unknown is fixed at 255, kept apart from the consecutive codes 0 to 7.
    ''' </summary>
    Unknown = 255
End Enum
