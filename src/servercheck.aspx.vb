' Serves a fixed page whose body is just "OK.", so a request to ServerCheck.aspx shows whether the
' web application can build and run a page. The constructor caches the page's string resource and
' file dependency in shared fields the first time it runs. FrameworkInitialize then uses them and
' builds the control tree from literal text plus a head holding the title. ProcessRequest hands
' the request to the base page, where the page lifecycle runs.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports MicroFour.StrataFrame.Enterprise.Server

Namespace ASP
''' <summary>
''' Marking the page with IRequiresSessionState makes read-write session state available, so
''' requests that share a session are handled one at a time.
''' </summary>
Public Class servercheck_aspx
    Inherits ServerCheck
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Set by the first constructor run, so later instances skip reading the resource and wrapping
    ''' the dependency again.
    ''' </summary>
    Private Shared __initialized As Boolean
    Private Shared __stringResource As Object
    Private Shared __fileDependencies As Object

    Public Sub New()
        Me.AppRelativeVirtualPath = "~/ServerCheck.aspx"
        If Not __initialized Then
            __stringResource = Me.ReadStringResource()
            Dim dependencies As String() = New String(0) {}
            dependencies(0) = "~/ServerCheck.aspx"
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
        ' ScriptTimeout is in seconds, so this lets a request run far longer than the default
        ' before it is aborted.
        Me.Server.ScriptTimeout = 30000000
    End Sub

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' Returning False means handlers named like Page_Load are not wired to page events by name.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return False
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As _global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, _global_asax)
        End Get
    End Property

    Private Function __BuildControlTitle() As HtmlTitle
        Dim title As New HtmlTitle()
        Dim parser As IParserAccessor = title
        parser.AddParsedSubObject(New LiteralControl("Server Check Page"))
        Return title
    End Function

    Private Function __BuildControlHead() As HtmlHead
        Dim head As New HtmlHead("head")
        Dim title As HtmlTitle = __BuildControlTitle()
        Dim parser As IParserAccessor = head
        parser.AddParsedSubObject(title)
        Return head
    End Function

    ''' <summary>
    ''' Adds children in document order: the opening html literal, the head, then one literal
    ''' holding the whole body and the closing tags.
    ''' </summary>
    Private Sub __BuildControlTree(ByVal __ctrl As servercheck_aspx)
        Me.InitializeCulture()
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<html>" & vbCrLf))
        Dim head As HtmlHead = __BuildControlHead()
        parser.AddParsedSubObject(head)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "OK." & vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
    End Sub

    ''' <summary>
    ''' The resource pointer is registered before the tree is built, and request validation is
    ''' enabled so that form, query and cookie input read later is checked.
    ''' </summary>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.SetStringResourcePointer(__stringResource, 0)
        __BuildControlTree(Me)
        Me.AddWrappedFileDependencies(__fileDependencies)
        Me.Request.ValidateInput()
    End Sub

    Public Overrides Function GetTypeHashCode() As Integer
        Return 1238305174
    End Function

    Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
