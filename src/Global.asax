<%@ Application Inherits="ASP._global_asax" %>
