<%@ WebService Class="CloudPortal.RequestPage" %>
