' Stand-in for the vendor's cloud portal services, written from this project's callers: the
' operations of WebService/RequestPage.asmx that src/WebRequestPage.vb calls (SOAP 1.1,
' http://tempuri.org/, element names and order as the client's message contracts in
' src/RequestPageHttp expect). Web code, customer id and password arrive in their sent form.
Imports System.Web.Services

Namespace CloudPortal

    <WebService(Namespace:="http://tempuri.org/")>
    <WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)>
    Public Class RequestPage
        Inherits WebService

        Private Const sDenied As String = "Wrong web code, customer or password."

        ''' <summary>
        ''' On a match, answers the customer id turned back from its sent form, which is what
        ''' WebRequestPage.ConnectPortal compares with.
        ''' </summary>
        <WebMethod()>
        Public Function Check(webcode As String, customer As String, pass As String) As returnString
            Try
                If Customers.Find(webcode, customer, pass) Is Nothing Then
                    Return New returnString With {.responseState = "error", .responseValue = sDenied}
                End If
                Return New returnString With {.responseState = "ok", .responseValue = String.Empty, .returnValue = Customers.Decode(customer)}
            Catch ex As Exception
                Return New returnString With {.responseState = "error", .responseValue = ex.Message}
            End Try
        End Function

        <WebMethod()>
        Public Function GetCustomerByWebCode(webcode As String, customer As String, pass As String) As returnCustomer
            Try
                Dim c As Dictionary(Of String, Object) = Customers.Find(webcode, customer, pass)
                If c Is Nothing Then
                    Return New returnCustomer With {.responseState = "error", .responseValue = sDenied}
                End If
                Return New returnCustomer With {.responseState = "ok", .responseValue = String.Empty,
                    .customer_id = CStr(c("customerId")), .customer_companyName = CStr(c("companyName")),
                    .customer_OfficeEndPoint = CStr(c("officeEndPoint"))}
            Catch ex As Exception
                Return New returnCustomer With {.responseState = "error", .responseValue = ex.Message}
            End Try
        End Function

        ''' <summary>
        ''' The customer's user as Graph-style user JSON. Photos are not kept, so the photo flags
        ''' and the additional properties change nothing.
        ''' </summary>
        <WebMethod()>
        Public Function GetCIUserFullFromCustomerByWebCode(webcode As String, customer As String, pass As String, userNameOrEmail As String, AdditionaPropertiesToLoadCSV As String, bthumbnailPhoto As Boolean, bjpegPhoto As Boolean) As returnString
            Try
                Dim c As Dictionary(Of String, Object) = Customers.Find(webcode, customer, pass)
                If c Is Nothing Then
                    Return New returnString With {.responseState = "error", .responseValue = sDenied}
                End If
                Dim sJson As String = Customers.FindUserJson(c, userNameOrEmail)
                If sJson Is Nothing Then
                    Return New returnString With {.responseState = "error", .responseValue = "User not found: " & userNameOrEmail}
                End If
                Return New returnString With {.responseState = "ok", .responseValue = String.Empty, .returnValue = sJson}
            Catch ex As Exception
                Return New returnString With {.responseState = "error", .responseValue = ex.Message}
            End Try
        End Function

        ''' <summary>
        ''' The licence server's call. This stand-in has no subscriptions: a known customer gets
        ''' "0|0" (no licensed service, quantity 0), anyone else an error. No setting changes that.
        ''' </summary>
        <WebMethod()>
        Public Function GetServiceStateAndLicences(webcode As String, customer As String, pass As String, ssService As String) As returnString
            Try
                If Customers.Find(webcode, customer, pass) Is Nothing Then
                    Return New returnString With {.responseState = "error", .responseValue = sDenied}
                End If
                Return New returnString With {.responseState = "ok", .responseValue = "No subscription.", .returnValue = "0|0"}
            Catch ex As Exception
                Return New returnString With {.responseState = "error", .responseValue = ex.Message}
            End Try
        End Function

    End Class

End Namespace
