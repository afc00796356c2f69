' Defines an exception that carries a message and, optionally, the inner exception that caused it.
Namespace ActiveDirectory
	Public Class ActiveDirectoryException
		Inherits Exception

		Public Sub New(ByVal message As String)
			MyBase.New(message)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As Exception)
			MyBase.New(message, innerException)
		End Sub

	End Class
End Namespace
