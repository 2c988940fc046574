Namespace ASP
''' <summary>
''' The application class; Global.asax makes ASP.NET create it for every request.
''' </summary>
Public Class _global_asax
    Inherits HttpApplication
End Class
End Namespace
