' Renders the server status page: a head with a title and markup from the string resource, then a
' form with seventeen child controls (fifteen labels and two panels) written into table rows by a
' custom render method. The constructor caches the string resource and file dependency once per
' type in shared fields. FrameworkInitialize points the page at that resource and builds the tree,
' and the form's render delegate then writes resource chunks and literal row markup around
' children picked by index. The flags _LicenseLoaded and _AreOtherServers decide which rows and
' tables appear, and each control can be reached through its field, such as lblSiteName.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports MicroFour.StrataFrame.Enterprise.Server

Namespace ASP
''' <summary>
''' Marking the page with IRequiresSessionState makes read-write session state available, so
''' requests from the same session run one after another.
''' </summary>
Public Class status_aspx
    Inherits Status
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Shared across all requests: the first instance reads the string resource and wraps the page
    ''' file as a dependency, and every later instance reuses both.
    ''' </summary>
    Private Shared __initialized As Boolean
    Private Shared __stringResource As Object
    Private Shared __fileDependencies As Object

    Public Sub New()
        Me.AppRelativeVirtualPath = "~/Status.aspx"
        If Not __initialized Then
            __stringResource = Me.ReadStringResource()
            Dim dependencies As String() = New String(0) {}
            dependencies(0) = "~/Status.aspx"
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
        ' ScriptTimeout is in seconds, so this value keeps long status requests from being cut off
        ' at the default timeout.
        Me.Server.ScriptTimeout = 30000000
    End Sub

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' False means methods named like Page_Load are not hooked to page events by name.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' CType raises InvalidCastException if the running application instance is not a _global_asax.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance() As _global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, _global_asax)
        End Get
    End Property

    Private Function __BuildControlTitle() As HtmlTitle
        Dim title As New HtmlTitle()
        Dim parser As IParserAccessor = title
        parser.AddParsedSubObject(New LiteralControl("StrataFrame Enterprise Server Status"))
        Return title
    End Function

    Private Function __BuildControlHead() As HtmlHead
        Dim head As New HtmlHead("head")
        Dim title As HtmlTitle = __BuildControlTitle()
        Dim parser As IParserAccessor = head
        parser.AddParsedSubObject(title)
        ' Appends the string resource from offset 0 for 1094 units. The render method continues at
        ' offset 1094, so the chunks are read back to back: 1094 + 489 = 1583, 1583 + 298 = 1881,
        ' 1881 + 338 = 2219, 2219 + 396 = 2615.
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 1094, True))
        Return head
    End Function

    ''' <summary>
    ''' Each label builder creates the control, stores it in its page field, and applies the
    ''' stylesheet skin before setting ID and Text so that those explicit values override the skin.
    ''' It then returns the label for the form to add.
    ''' </summary>
    Private Function __BuildControllblSiteName() As Label
        Dim label As New Label()
        lblSiteName = label
        label.ApplyStyleSheetSkin(Me)
        label.ID = "lblSiteName"
        ' Placeholder text; it is what renders unless Text is replaced before the form renders.
        label.Text = "[server name]"
        Return label
    End Function

    Private Function __BuildControllblRegisteredName() As Label
        Dim label As New Label()
        lblRegisteredName = label
        label.ApplyStyleSheetSkin(Me)
        label.ID = "lblRegisteredName"
        label.Text = "[registered name]"
        Return label
    End Function

    Private Function __BuildControllblRegisteredCompany() As Label
        Dim label As New Label()
        lblRegisteredCompany = label
        label.ApplyStyleSheetSkin(Me)
        label.ID = "lblRegisteredCompany"
        label.Text = "[registered company]"
        Return label
    End Function

    Private Function __BuildControllblSerialNumber() As Label
        Dim label As New Label()
        lblSerialNumber = label
        label.ApplyStyleSheetSkin(Me)
        label.ID = "lblSerialNumber"
        label.Text = "[serial number]"
        Return label
    End Function

    Private Function __BuildControllblHostname() As Label
        Dim label As New Label()
        lblHostname = label
        label.ApplyStyleSheetSkin(Me)
        label.ID = "lblHostname"
        label.Text = "[hostname]"
        Return label
    End Function

    Private Function __BuildControllblExpirationDate() As Label
        Dim label As New Label()
        lblExpirationDate = label
        label.ApplyStyleSheetSkin(Me)
        label.ID = "lblExpirationDate"
        label.Text = "[hostname]"
        Return label
    End Function

    Private Function __BuildControllblAllowedClients() As Label
        Dim label As New Label()
        lblAllowedClients = label
        label.ApplyStyleSheetSkin(Me)
        label.ID = "lblAllowedClients"
        label.Text = "[allowed clients]"
        Return label
    End Function

    Private Function __BuildControllblActivationLink() As Label
        Dim label As New Label()
        lblActivationLink = label
        label.ApplyStyleSheetSkin(Me)
        label.ID = "lblActivationLink"
        label.Text = "[activation link]"
        Return label
    End Function

    Private Function __BuildControllblAllowedStatusHosts() As Label
        Dim label As New Label()
        lblAllowedStatusHosts = label
        label.ApplyStyleSheetSkin(Me)
        label.ID = "lblAllowedStatusHosts"
        label.Text = "[allowed hosts to status.aspx]"
        Return label
    End Function

    ''' <summary>
    ''' Both panels are set to full width and contain only a whitespace literal. Anything else they
    ''' show has to be added as child controls before rendering.
    ''' </summary>
    Private Function __BuildControlpnlOtherServers() As Panel
        Dim panel As New Panel()
        pnlOtherServers = panel
        panel.ApplyStyleSheetSkin(Me)
        panel.ID = "pnlOtherServers"
        panel.Width = New Unit(100.0R, UnitType.Percentage)
        Dim parser As IParserAccessor = panel
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
        Return panel
    End Function

    Private Function __BuildControllblSmtpServerAndPort() As Label
        Dim label As New Label()
        lblSmtpServerAndPort = label
        label.ApplyStyleSheetSkin(Me)
        label.ID = "lblSmtpServerAndPort"
        label.Text = "[SMTP Server : Port]"
        Return label
    End Function

    Private Function __BuildControllblSmtpFrom() As Label
        Dim label As New Label()
        lblSmtpFrom = label
        label.ApplyStyleSheetSkin(Me)
        label.ID = "lblSmtpFrom"
        label.Text = "[email from address]"
        Return label
    End Function

    Private Function __BuildControllblSmtpTo() As Label
        Dim label As New Label()
        lblSmtpTo = label
        label.ApplyStyleSheetSkin(Me)
        label.ID = "lblSmtpTo"
        label.Text = "[email to addresses]"
        Return label
    End Function

    Private Function __BuildControllblSmtpAuth() As Label
        Dim label As New Label()
        lblSmtpAuth = label
        label.ApplyStyleSheetSkin(Me)
        label.ID = "lblSmtpAuth"
        label.Text = "[serial number]"
        Return label
    End Function

    Private Function __BuildControlpnlDataSourceTables() As Panel
        Dim panel As New Panel()
        pnlDataSourceTables = panel
        panel.ApplyStyleSheetSkin(Me)
        panel.ID = "pnlDataSourceTables"
        panel.Width = New Unit(100.0R, UnitType.Percentage)
        Dim parser As IParserAccessor = panel
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
        Return panel
    End Function

    Private Function __BuildControllblConnectedClients() As Label
        Dim label As New Label()
        lblConnectedClients = label
        label.ApplyStyleSheetSkin(Me)
        label.ID = "lblConnectedClients"
        label.Text = "[server name]"
        Return label
    End Function

    Private Function __BuildControllblUniqueMacs() As Label
        Dim label As New Label()
        lblUniqueMacs = label
        label.ApplyStyleSheetSkin(Me)
        label.ID = "lblUniqueMacs"
        label.Text = "[registered name]"
        Return label
    End Function

    ''' <summary>
    ''' Adds the seventeen controls in a fixed order with no literals between them, so their
    ''' positions in form.Controls are 0 through 16. __Renderform1 reads them by those positions, so
    ''' inserting or reordering a child here shifts every index after it and renders the wrong
    ''' control in a row.
    ''' </summary>
    Private Function __BuildControlform1() As HtmlForm
        Dim form As New HtmlForm()
        form1 = form
        form.ID = "form1"
        Dim siteNameLabel As Label = __BuildControllblSiteName()
        Dim parser As IParserAccessor = form
        parser.AddParsedSubObject(siteNameLabel)
        Dim registeredNameLabel As Label = __BuildControllblRegisteredName()
        parser.AddParsedSubObject(registeredNameLabel)
        Dim registeredCompanyLabel As Label = __BuildControllblRegisteredCompany()
        parser.AddParsedSubObject(registeredCompanyLabel)
        Dim serialNumberLabel As Label = __BuildControllblSerialNumber()
        parser.AddParsedSubObject(serialNumberLabel)
        Dim hostnameLabel As Label = __BuildControllblHostname()
        parser.AddParsedSubObject(hostnameLabel)
        Dim expirationDateLabel As Label = __BuildControllblExpirationDate()
        parser.AddParsedSubObject(expirationDateLabel)
        Dim allowedClientsLabel As Label = __BuildControllblAllowedClients()
        parser.AddParsedSubObject(allowedClientsLabel)
        Dim activationLinkLabel As Label = __BuildControllblActivationLink()
        parser.AddParsedSubObject(activationLinkLabel)
        Dim allowedStatusHostsLabel As Label = __BuildControllblAllowedStatusHosts()
        parser.AddParsedSubObject(allowedStatusHostsLabel)
        Dim otherServersPanel As Panel = __BuildControlpnlOtherServers()
        parser.AddParsedSubObject(otherServersPanel)
        Dim smtpServerAndPortLabel As Label = __BuildControllblSmtpServerAndPort()
        parser.AddParsedSubObject(smtpServerAndPortLabel)
        Dim smtpFromLabel As Label = __BuildControllblSmtpFrom()
        parser.AddParsedSubObject(smtpFromLabel)
        Dim smtpToLabel As Label = __BuildControllblSmtpTo()
        parser.AddParsedSubObject(smtpToLabel)
        Dim smtpAuthLabel As Label = __BuildControllblSmtpAuth()
        parser.AddParsedSubObject(smtpAuthLabel)
        Dim dataSourceTablesPanel As Panel = __BuildControlpnlDataSourceTables()
        parser.AddParsedSubObject(dataSourceTablesPanel)
        Dim connectedClientsLabel As Label = __BuildControllblConnectedClients()
        parser.AddParsedSubObject(connectedClientsLabel)
        Dim uniqueMacsLabel As Label = __BuildControllblUniqueMacs()
        parser.AddParsedSubObject(uniqueMacsLabel)
        ' The delegate replaces the form's default child rendering, so a child appears inside the
        ' form tag only if the delegate renders it explicitly.
        form.SetRenderMethodDelegate(New RenderMethod(AddressOf __Renderform1))
        Return form
    End Function

    ''' <summary>
    ''' Writes the form's inner HTML from resource chunks, literal row markup and labels rendered
    ''' into the value cells. parameterContainer is the form, so Controls(n) is the nth control
    ''' added in __BuildControlform1.
    ''' </summary>
    Private Sub __Renderform1(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
        ' Continues the resource where the head's chunk ended, at offset 1094, and writes 489
        ' units.
        Me.WriteUTF8ResourceString(__w, 1094, 489, True)
        ' With a license loaded, rows for controls 0 to 6 render and the activation label (7) is
        ' skipped. Otherwise only the activation row appears. Skipped labels stay in the tree but
        ' produce no output.
        If _LicenseLoaded Then
            __w.Write(vbCrLf & "                                <tr><td class=""LeftColumn"">Server Name (site name):</td><td>")
            parameterContainer.Controls(0).RenderControl(__w)
            __w.Write("</td></tr>" & vbCrLf & "                                <tr><td class=""LeftColumn"">Registered Name:</td><td>")
            parameterContainer.Controls(1).RenderControl(__w)
            __w.Write("</td></tr>" & vbCrLf & "                                <tr><td class=""LeftColumn"">Registered Company:</td><td>")
            parameterContainer.Controls(2).RenderControl(__w)
            __w.Write("</td></tr>" & vbCrLf & "                                <tr><td class=""LeftColumn"">Serial Number:</td><td>")
            parameterContainer.Controls(3).RenderControl(__w)
            __w.Write("</td></tr>" & vbCrLf & "                                <tr><td class=""LeftColumn"">Server Hostname:</td><td>")
            parameterContainer.Controls(4).RenderControl(__w)
            __w.Write("</td></tr>" & vbCrLf & "                                <tr><td class=""LeftColumn"">License Expiration Date:</td><td>")
            parameterContainer.Controls(5).RenderControl(__w)
            __w.Write("</td></tr>" & vbCrLf & "                                <tr><td class=""LeftColumn"">Allowed Clients:</td><td>")
            parameterContainer.Controls(6).RenderControl(__w)
            __w.Write("</td></tr>" & vbCrLf & "                                ")
        Else
            __w.Write(vbCrLf & "                                <tr><td class=""LeftColumn"">Activate Server:</td><td>")
            parameterContainer.Controls(7).RenderControl(__w)
            __w.Write("</td></tr>" & vbCrLf & "                                ")
        End If
        ' Rendered in both cases: the allowed-hosts row (8), after which the literal closes the
        ' tables that hold the first block of rows.
        __w.Write(vbCrLf & "                                <tr><td class=""LeftColumn"">Allowed Hosts to Status.aspx:</td><td>")
        parameterContainer.Controls(8).RenderControl(__w)
        __w.Write("</td></tr>" & vbCrLf & "                            </table>                    " & vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                </table>" & vbCrLf & "                ")
        ' The other-servers panel (9) and the table around it render only when _AreOtherServers is
        ' set. Otherwise nothing at all is written for them.
        If _AreOtherServers Then
            __w.Write(vbCrLf & "                <table class=""OuterTable"">" & vbCrLf & "                    <tr><th>Other Enterprise Servers in Farm</th></tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td>" & vbCrLf & "                            ")
            parameterContainer.Controls(9).RenderControl(__w)
            __w.Write(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                </table>" & vbCrLf & "                ")
        End If
        ' The next chunk starts at 1094 + 489 = 1583, and the SMTP server label (10) is rendered
        ' directly after it.
        Me.WriteUTF8ResourceString(__w, 1583, 298, True)
        parameterContainer.Controls(10).RenderControl(__w)
        __w.Write("</td></tr>" & vbCrLf & "                                <tr><td class=""LeftColumn"">Email From Address:</td><td>")
        parameterContainer.Controls(11).RenderControl(__w)
        __w.Write("</td></tr>" & vbCrLf & "                                <tr><td class=""LeftColumn"">Email To Addresses:</td><td>")
        parameterContainer.Controls(12).RenderControl(__w)
        __w.Write("</td></tr>" & vbCrLf & "                                <tr><td class=""LeftColumn"">SMTP Auth</td><td>")
        parameterContainer.Controls(13).RenderControl(__w)
        ' The chunk at 1583 + 298 = 1881 runs straight after the SMTP Auth label (13). No
        ' row-closing literal is written between them.
        Me.WriteUTF8ResourceString(__w, 1881, 338, True)
        parameterContainer.Controls(14).RenderControl(__w)
        ' The last chunk starts at 1881 + 338 = 2219 and sits between the data source tables panel
        ' (14) and the connected clients label (15).
        Me.WriteUTF8ResourceString(__w, 2219, 396, True)
        parameterContainer.Controls(15).RenderControl(__w)
        __w.Write("</td></tr>" & vbCrLf & "                                <tr><td class=""LeftColumn"">Unique Client MAC Addresses:</td><td>")
        parameterContainer.Controls(16).RenderControl(__w)
        ' Closes the nested tables around the final rows. The form control itself still writes its
        ' own end tag after this delegate returns.
        __w.Write("</td></tr>" & vbCrLf & "                            </table>                    " & vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                </table>            " & vbCrLf & "            </td>" & vbCrLf & "        </tr>" & vbCrLf & "    </table>" & vbCrLf)
    End Sub

    ''' <summary>
    ''' Builds the page in document order: the leading literal, head, body opening, form, then the
    ''' closing body and html literal.
    ''' </summary>
    Private Sub __BuildControlTree(ByVal __ctrl As status_aspx)
        Me.InitializeCulture()
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<html>" & vbCrLf))
        Dim head As HtmlHead = __BuildControlHead()
        parser.AddParsedSubObject(head)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf))
        Dim form As HtmlForm = __BuildControlform1()
        parser.AddParsedSubObject(form)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
    End Sub

    ''' <summary>
    ''' The resource pointer must be set before the tree is built, because the head's resource-based
    ''' literal reads from it. ValidateInput then makes later reads of form, query and cookie values
    ''' subject to request validation.
    ''' </summary>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.SetStringResourcePointer(__stringResource, 0)
        __BuildControlTree(Me)
        Me.AddWrappedFileDependencies(__fileDependencies)
        Me.Request.ValidateInput()
    End Sub

    ''' <summary>
    ''' Returns a fixed hash that identifies this page type; ASP.NET uses it when validating view
    ''' state posted back to the page.
    ''' </summary>
    Public Overrides Function GetTypeHashCode() As Integer
        Return 564703317
    End Function

    ''' <summary>
    ''' Passes the request to the base page, where the full page lifecycle, including rendering
    ''' through the form delegate, takes place.
    ''' </summary>
    Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
