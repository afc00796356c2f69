' Stand-in for the commercial Telerik UI for ASP.NET AJAX controls, written from this project's callers.
Namespace Telerik.Web.UI
End Namespace
