''' <summary>
''' Read-only record of customer, application and email; each instance gets a fresh random Guid as
''' its Id when constructed.
''' </summary>
Public Class UserOpeningToken

    Public ReadOnly Id As Guid
    Public ReadOnly CustomerId As String
    Public ReadOnly Application As String
    Public ReadOnly Email As String

    Public Sub New(customerId As String, application As String, email As String)
        Id = Guid.NewGuid()
        Me.CustomerId = customerId
        Me.Application = application
        Me.Email = email
    End Sub

End Class
