' Holds a serializable snapshot of a service's status, dates, licence count and pricing. Every
' value field is nullable, so an unset value stays distinct from zero or a default date.
Namespace Data.Models
<Serializable>
Public Class ServiceState
    Public Property State As Nullable(Of ServiceStateType)
    Public Property RegistrationDate As Nullable(Of Date)
    Public Property EndOfTrialDate As Nullable(Of Date)
    Public Property ServiceStopAtDate As Nullable(Of Date)
    Public Property LicenseCount As Nullable(Of Integer)
    Public Property Discount As Nullable(Of Integer)
    Public Property UnitPrice As Nullable(Of Double)
    Public Property [Group] As String
End Class
End Namespace
