''' <summary>
''' Declares two parameterless operations, StartService and StopService, neither returning a value.
''' </summary>
Public Interface IServiceBus
    Sub StartService()
    Sub StopService()
End Interface
