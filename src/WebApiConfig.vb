' Sets up Web API attribute routing and enables cross-origin support.
Imports System.Web.Http
Imports System.Web.Http.Cors

Public Class WebApiConfig
    Public Shared Sub Register(config As HttpConfiguration)
        config.MapHttpAttributeRoutes()
        config.EnableCors()
    End Sub
End Class
