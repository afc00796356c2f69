<%@ Application Inherits="galnetix.Global_asax" %>
