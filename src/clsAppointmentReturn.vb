' Carries one calendar appointment's subject, start and end times, Exchange item id and category
' names.
Imports Independentsoft.Exchange

Public Class clsAppointmentReturn
    Public Property Subject As String
    Public Property EndTime As DateTime
    Public Property StartTime As DateTime
    Public Property ItemID As ItemId
    Public Property Categories As IList(Of String)
End Class
