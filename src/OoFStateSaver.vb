' Plain data record holding an email address, an out-of-office state and a date.
Imports System.Security
Imports Independentsoft.Exchange

Public Class OoFStateSaver
    Public Property email() As String
    Public Property oofstate() As OutOfOfficeState
    Public Property doneat() As Date

End Class
