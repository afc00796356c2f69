' Per-user preferences where every string defaults to empty except Language, which starts as "de";
' ViewType keeps its enum's default value.
Imports System.ComponentModel.DataAnnotations

Public Class UserProperties
    Public Property Username As String = String.Empty
    Public Property Email As String = String.Empty
    Public Property Language As String = "de"
    Public Property ColorScheme As String = String.Empty
    Public Property AutoUrl As String = String.Empty
    Public Property LastDelegateUser As String = String.Empty
    Public Property ViewType As UserViewType
    Public Property TimeZone As String = String.Empty
End Class
