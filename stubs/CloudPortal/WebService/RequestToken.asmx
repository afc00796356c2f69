<%@ WebService Class="CloudPortal.RequestToken" %>
