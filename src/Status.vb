Namespace MicroFour.StrataFrame.Enterprise.Server
''' <summary>
''' Base class of Status.aspx: the controls that status_aspx builds, and the two flags that decide
''' which of its sections are rendered.
''' </summary>
Public Class Status
    Inherits Page

    Protected form1 As HtmlForm
    Protected lblSiteName As Label
    Protected lblRegisteredName As Label
    Protected lblRegisteredCompany As Label
    Protected lblSerialNumber As Label
    Protected lblHostname As Label
    Protected lblExpirationDate As Label
    Protected lblAllowedClients As Label
    Protected lblActivationLink As Label
    Protected lblAllowedStatusHosts As Label
    Protected pnlOtherServers As Panel
    Protected lblSmtpServerAndPort As Label
    Protected lblSmtpFrom As Label
    Protected lblSmtpTo As Label
    Protected lblSmtpAuth As Label
    Protected pnlDataSourceTables As Panel
    Protected lblConnectedClients As Label
    Protected lblUniqueMacs As Label

    ''' <summary>True when a licence is loaded: the licence rows are shown instead of the activation row.</summary>
    Protected _LicenseLoaded As Boolean
    ''' <summary>True when the farm has other servers: their table is shown.</summary>
    Protected _AreOtherServers As Boolean
End Class
End Namespace
