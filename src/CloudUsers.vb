''' <summary>
''' Holds a user's display name and e-mail address as two plain properties.
''' </summary>
Public Class CloudUsers
    Public Property Name As String
    Public Property EMail As String
End Class
