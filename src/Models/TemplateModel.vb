' A plain data holder for a template: its file name, description and body text.
Namespace Models
Public Class TemplateModel
    Public Property File As String
    Public Property Description As String
    Public Property Body As String
End Class
End Namespace
