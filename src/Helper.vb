Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Small general helpers.
''' </summary>
Public NotInheritable Class Helper

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A deep copy by binary round trip; obj and everything it holds must be Serializable.
    ''' </summary>
    Public Shared Function DeepClone(ByVal obj As Object) As Object
        Dim formatter As New BinaryFormatter
        Using stream As MemoryStream = MemoryUtils.GetMemoryStream()
            formatter.Serialize(stream, obj)
            stream.Position = 0
            Return formatter.Deserialize(stream)
        End Using
    End Function

End Class
