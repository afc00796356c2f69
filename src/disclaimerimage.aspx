<%@ Page AutoEventWireup="false" CodeBehind="OOTemplates.aspx.vb" Inherits="galnetix.DisclaimerImagePage" %>
