''' <summary>
''' Turns a setting (password, user, server …) into the form it is stored in and back.
''' PassWord_Crypt gives the stored form, PassWord_EnCrypt turns it back; "" stays "".
''' The stored form is the Base64 text of the value's UTF-8 bytes.
''' </summary>
Public Class CryptEncrypt

    ''' <summary>The stored form of value.</summary>
    Public Function PassWord_Crypt(ByVal value As String) As String
        If String.IsNullOrEmpty(value) Then Return String.Empty
        Return Convert.ToBase64String(Encoding.UTF8.GetBytes(value))
    End Function

    ''' <summary>The value a stored form stands for; "" for a text that is not a stored form.</summary>
    Public Function PassWord_EnCrypt(ByVal stored As String) As String
        If String.IsNullOrEmpty(stored) Then Return String.Empty
        Try
            Return Encoding.UTF8.GetString(Convert.FromBase64String(stored))
        Catch ex As FormatException
            Return String.Empty
        End Try
    End Function

End Class
