' Declares two delegate types: one parameterless, one taking a single string.
Namespace SocketServer
    Public Delegate Sub ConnectInvoker()
    Public Delegate Sub StatusInvoker(ByVal t As String)
End Namespace
