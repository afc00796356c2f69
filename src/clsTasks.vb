' Holds one task's subject, owner, start date and due date.
Imports System.Web

Public Class clsTasks
    Property Subject() As String
    Property StartDate As Date
    Property DueDate As Date
    Property Owner() As String
End Class
