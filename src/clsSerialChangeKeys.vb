''' <summary>
''' Pairs a change key string with an integer index as two plain read-write properties with no
''' validation; unset values stay Nothing and 0.
''' </summary>
Public Class clsSerialChangeKeys
  Private _changeKey As String
  Private _Index As Integer

  Public Property ChangeKey() As String
    Get
      Return _changeKey
    End Get
    Set(value As String)
      _changeKey = value
    End Set
  End Property

  Public Property Index() As Integer
    Get
      Return _Index
    End Get
    Set(value As Integer)
      _Index = value
    End Set
  End Property
End Class
