' Maps a row of the Users table to an entity keyed by Id and linked through CustomerId to its
' Customer. That Customer property is excluded from JSON output, so a serialized profile carries
' only the customer id.
Imports galnetix.Data
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports Newtonsoft.Json

Namespace Data.Models
<Table("Users")>
Public Class UserBasicProfile
    <Key>
    Public Property Id As Integer

    Public Property CustomerId As Integer
    ''' <summary>
    ''' JSON ingore for API call
    ''' </summary>
    <JsonIgnore>
    Public Overridable Property Customer As Customer
    Public Property Email As String
    Public Property EmailVerified As Boolean
    Public Property EmailVerifyKey As Guid
    Public Property Password As String
    Public Property PasswordRestoreKey As Guid
    Public Property FirstName As String
    Public Property LastName As String
    Public Property Phone As String
    Public Property IsMaster As Boolean

    Public Overrides Function ToString() As String
        Return $"{FirstName} {LastName} ({Email})"
    End Function
End Class
End Namespace
