' Stand-in for the vendor's cloud portal services, written from this project's callers: the reply
' types of the operations they call, in the element order their message contracts read
' (src/RequestPageHttp/returnString.vb, Reference.vb; src/RequestPageHttp/Reference.SoapClient.vb for the
' token service's returnString). Sent in http://tempuri.org/ by the services.
Imports System.Xml.Serialization

Namespace CloudPortal

    Public Enum rtype
        rtString
        rtCustomer
    End Enum

    Public Class returnString
        <XmlElement(Order:=0)>
        Public responseType As rtype = rtype.rtString
        <XmlElement(Order:=1)>
        Public responseState As String
        <XmlElement(Order:=2)>
        Public responseValue As String
        <XmlElement(Order:=3)>
        Public returnValue As String
    End Class

    Public Class returnCustomer
        <XmlElement(Order:=0)>
        Public responseType As rtype = rtype.rtCustomer
        <XmlElement(Order:=1)>
        Public responseState As String
        <XmlElement(Order:=2)>
        Public responseValue As String
        <XmlElement(Order:=3)>
        Public customer_id As String
        <XmlElement(Order:=4)>
        Public customer_companyName As String
        <XmlElement(Order:=5)>
        Public customer_OfficeEndPoint As String
    End Class

End Namespace
