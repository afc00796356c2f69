' Interface for finding a directory object by e-mail or logon name and reading a sender object's
' Exchange extension attribute values.
Namespace ActiveDirectory
Public Interface IADController

    Function GetObjectByEmail(emailOrLogonName As String) As ActiveDirectory.ADObject
    Function GetExchangeExtensionAttributes(senderAdObject As ActiveDirectory.ADObject) As String()
End Interface
End Namespace
