<%-- Stand-in for the vendor's cloud portal service RequestPage.asmx, written from this project's callers (class in ../RequestPage.vb); see README.md. --%>
<%@ WebService Class="CloudPortal.RequestPage" %>
