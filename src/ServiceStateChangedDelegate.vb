''' <summary>
''' Describes a handler that takes one ServiceStatus value and returns nothing.
''' </summary>
Public Delegate Sub ServiceStateChangedDelegate(ByVal Status As ServiceStatus)
