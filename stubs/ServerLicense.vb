' STAND-IN for the licence component and its activation server, which are not part of this code
' base and are not rebuilt here. It always refuses: no licence is ever loaded and no client is ever
' admitted.
Namespace Licensing
Public Class ServerLicense
    Public ReadOnly Property SiteName As String
    Public ReadOnly Property RegisteredName As String
    Public ReadOnly Property RegisteredCompany As String
    Public ReadOnly Property SerialNumber As String
    Public ReadOnly Property Hostname As String
    Public ReadOnly Property ExpirationDate As Date
    Public ReadOnly Property AllowedClients As Integer

    ''' <summary>The server's licence, or Nothing when none is loaded: always Nothing here.</summary>
    Public Shared Function Load() As ServerLicense
        Return Nothing
    End Function

    ''' <summary>The MAC address of each client admitted: none here.</summary>
    Public Shared Function AdmittedClientMacs() As String()
        Return New String() {}
    End Function
End Class
End Namespace
