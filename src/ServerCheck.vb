Namespace MicroFour.StrataFrame.Enterprise.Server
''' <summary>
''' Base class of ServerCheck.aspx. The page body is fixed, so there is nothing to fill in.
''' </summary>
Public Class ServerCheck
    Inherits Page
End Class
End Namespace
