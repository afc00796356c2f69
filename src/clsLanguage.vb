''' <summary>
''' Pairs a language's recognition string with its description; both start as Nothing.
''' </summary>
Public Class clsLanguage
#Region "PublicVariables"

    Public Property Recognition As String
    Public Property Description As String

#End Region

End Class
