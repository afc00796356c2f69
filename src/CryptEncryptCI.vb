Namespace SecurityCI

    ''' <summary>
    ''' The transform for the values sent to the CI-Cloud-Portal (password, web code, customer ID,
    ''' mail, domain). CryptString gives the sent form, EnCryptString turns it back; the portal
    ''' applies EnCryptString to what it receives and answers Check with the customer ID so turned
    ''' back. The sent form is the Base64 text of the value's UTF-8 bytes; "" stays "".
    ''' </summary>
    Public Class CryptEncryptCI

        Public Shared Function CryptString(ByVal value As String) As String
            If String.IsNullOrEmpty(value) Then Return String.Empty
            Return Convert.ToBase64String(Encoding.UTF8.GetBytes(value))
        End Function

        Public Shared Function EnCryptString(ByVal value As String) As String
            If String.IsNullOrEmpty(value) Then Return String.Empty
            Return Encoding.UTF8.GetString(Convert.FromBase64String(value))
        End Function

    End Class

End Namespace
