' Stand-in for the vendor's cloud portal services, written from this project's callers: the
' customers the services know, read from App_Data/customers.json (web codes, customer id,
' password, company name, office endpoint, access token, users as Graph-style user objects).
' The callers send web code, customer id and password in their sent form
' (galnetix.SecurityCI.CryptEncryptCI.CryptString); Decode turns them back as EnCryptString does.
Imports System.IO
Imports System.Text
Imports System.Web.Hosting
Imports System.Web.Script.Serialization

Namespace CloudPortal

    Public Class Customers

        ''' <summary>
        ''' The sent form is the Base64 text of the value's UTF-8 bytes; "" stays "".
        ''' </summary>
        Public Shared Function Decode(ByVal value As String) As String
            If String.IsNullOrEmpty(value) Then Return String.Empty
            Return Encoding.UTF8.GetString(Convert.FromBase64String(value))
        End Function

        ''' <summary>
        ''' The customer whose web codes, id and password match the decoded values, else Nothing.
        ''' </summary>
        Public Shared Function Find(ByVal webcode As String, ByVal customer As String, ByVal pass As String) As Dictionary(Of String, Object)
            Dim sWebCode As String = Decode(webcode)
            Dim sCustomer As String = Decode(customer)
            Dim sPass As String = Decode(pass)
            If sWebCode = "" OrElse sCustomer = "" Then Return Nothing
            For Each c As Dictionary(Of String, Object) In Load()("customers")
                If CStr(c("customerId")) = sCustomer AndAlso CStr(c("password")) = sPass AndAlso
                   CType(c("webCodes"), ArrayList).Cast(Of String).Contains(sWebCode) Then
                    Return c
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The customer's user whose userPrincipalName, mail or mailNickname is the given name
        ''' (case-insensitive), as Graph-style user JSON; Nothing when there is none.
        ''' </summary>
        Public Shared Function FindUserJson(ByVal c As Dictionary(Of String, Object), ByVal userNameOrEmail As String) As String
            If String.IsNullOrEmpty(userNameOrEmail) OrElse Not c.ContainsKey("users") Then Return Nothing
            For Each u As Dictionary(Of String, Object) In c("users")
                For Each key As String In {"userPrincipalName", "mail", "mailNickname"}
                    If u.ContainsKey(key) AndAlso u(key) IsNot Nothing AndAlso
                       String.Equals(CStr(u(key)), userNameOrEmail, StringComparison.OrdinalIgnoreCase) Then
                        Return New JavaScriptSerializer().Serialize(u)
                    End If
                Next
            Next
            Return Nothing
        End Function

        Private Shared Function Load() As Dictionary(Of String, Object)
            Dim sFile As String = HostingEnvironment.MapPath("~/App_Data/customers.json")
            Return New JavaScriptSerializer().Deserialize(Of Dictionary(Of String, Object))(File.ReadAllText(sFile, Encoding.UTF8))
        End Function

    End Class

End Namespace
