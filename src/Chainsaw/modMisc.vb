''' <summary>
''' Holds the remoting proxy that the application creates at start and the web service methods
''' forward calls to.
''' </summary>
Module modMisc

    ''' <summary>
    ''' Shared by every request; it is Nothing until Application_Start runs.
    ''' </summary>
    Public RemoteLayer As Interfaces.RemoteBase

End Module
