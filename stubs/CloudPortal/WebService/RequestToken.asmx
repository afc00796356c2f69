<%-- Stand-in for the vendor's cloud portal service RequestToken.asmx, written from this project's callers (class in ../RequestToken.vb); see README.md. --%>
<%@ WebService Class="CloudPortal.RequestToken" %>
