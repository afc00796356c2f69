''' <summary>
''' Holds one mail message's summary fields and its Exchange item ID as plain settable properties,
''' with no validation or behavior.
''' </summary>
Public Class clsMessage
#Region " Properties "
	Public Property Subject As String
	Public Property FromName As String
	Public Property ToMail As String
	Public Property ReceivedTime As Date
	Public Property IsRead As Boolean
	Public Property HasAttachments As Boolean
	Public Property ItemID As Independentsoft.Exchange.ItemId
#End Region


End Class
