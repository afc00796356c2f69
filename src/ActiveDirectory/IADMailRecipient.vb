' Interface for a mail recipient: a read-only LegacyExchangeDN plus a writable comment and
' telephone number.
Namespace ActiveDirectory
Public Interface IADMailRecipient

    ReadOnly Property LegacyExchangeDN As String
    Property Comment As String
    Property TelephoneNumber As String
End Interface
End Namespace
