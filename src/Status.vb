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

    Private Const DataSourceTable As String = "<table class=""InnerTable"">" &
        "<tr><td class=""LeftColumn"">Name:</td><td>{0}</td></tr>" &
        "<tr><td class=""LeftColumn"">Provider:</td><td>{1}</td></tr>" &
        "<tr><td class=""LeftColumn"">Connection String:</td><td>{2}</td></tr></table>"

    ''' <summary>The data sources that machine.config adds to web.config's, read once.</summary>
    Private Shared ReadOnly MachineSources As ConnectionStringSettingsCollection =
        ConfigurationManager.OpenMachineConfiguration().ConnectionStrings.ConnectionStrings

    ''' <summary>
    ''' Fills the page from web.config and the licence on every request. A client whose address is
    ''' not in AllowedStatusHosts gets 403 and no status.
    ''' </summary>
    Private Sub Status_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim allowedHosts = ListSetting("AllowedStatusHosts")
        If Not allowedHosts.Contains(Request.UserHostAddress) Then
            Response.StatusCode = 403
            Response.End()
        End If
        lblAllowedStatusHosts.Text = HttpUtility.HtmlEncode(String.Join(", ", allowedHosts))

        Dim license = ServerLicense.Load()
        _LicenseLoaded = license IsNot Nothing
        If _LicenseLoaded Then
            lblSiteName.Text = HttpUtility.HtmlEncode(license.SiteName)
            lblRegisteredName.Text = HttpUtility.HtmlEncode(license.RegisteredName)
            lblRegisteredCompany.Text = HttpUtility.HtmlEncode(license.RegisteredCompany)
            lblSerialNumber.Text = HttpUtility.HtmlEncode(license.SerialNumber)
            lblHostname.Text = HttpUtility.HtmlEncode(license.Hostname)
            lblExpirationDate.Text = license.ExpirationDate.ToShortDateString()
            lblAllowedClients.Text = license.AllowedClients.ToString()
        Else
            lblActivationLink.Text = String.Format("<a href=""{0}"">Activate this server</a>",
                HttpUtility.HtmlAttributeEncode(WebConfigurationManager.AppSettings("ActivationUrl")))
        End If

        Dim otherServers = ListSetting("OtherServers")
        _AreOtherServers = otherServers.Length > 0
        For Each otherServer In otherServers
            pnlOtherServers.Controls.Add(New LiteralControl(HttpUtility.HtmlEncode(otherServer) & "<br />"))
        Next

        Dim smtp = CType(WebConfigurationManager.GetSection("system.net/mailSettings/smtp"), Net.Configuration.SmtpSection)
        lblSmtpServerAndPort.Text = HttpUtility.HtmlEncode(smtp.Network.Host & " : " & smtp.Network.Port)
        lblSmtpFrom.Text = HttpUtility.HtmlEncode(smtp.From)
        lblSmtpTo.Text = HttpUtility.HtmlEncode(String.Join(", ", ListSetting("SmtpTo")))
        lblSmtpAuth.Text = If(String.IsNullOrEmpty(smtp.Network.UserName), "No", "Yes")

        ' Only the data sources of web.config: machine.config adds its own to the same list.
        For Each source As ConnectionStringSettings In WebConfigurationManager.ConnectionStrings
            If MachineSources(source.Name) Is Nothing Then
                pnlDataSourceTables.Controls.Add(New LiteralControl(String.Format(DataSourceTable,
                    HttpUtility.HtmlEncode(source.Name), HttpUtility.HtmlEncode(source.ProviderName),
                    HttpUtility.HtmlEncode(source.ConnectionString))))
            End If
        Next

        Dim clientMacs = ServerLicense.AdmittedClientMacs()
        lblConnectedClients.Text = clientMacs.Length.ToString()
        lblUniqueMacs.Text = clientMacs.Distinct(StringComparer.OrdinalIgnoreCase).Count().ToString()
    End Sub

    ''' <summary>The entries of a list setting, separated by commas, semicolons or spaces.</summary>
    Private Shared Function ListSetting(key As String) As String()
        Return WebConfigurationManager.AppSettings(key).Split(New Char() {","c, ";"c, " "c}, StringSplitOptions.RemoveEmptyEntries)
    End Function
End Class
End Namespace
