' Holds a subject text with its recognition value and category.
Imports System.Web

Public Class clsSubject
    Property Recognition() As String
    Property Subject() As String
    Property Category() As String
End Class
