''' <summary>
''' Holds a forwarding mail address and a flag, false by default, for forwarding in a rule as
''' attachment.
''' </summary>
Public Class clsForwardInfo

    Public Property Mail As String
    Public Property ForwardInRuleAsAttachent As Boolean = False

End Class
