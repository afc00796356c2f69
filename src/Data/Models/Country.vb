Namespace Data.Models
''' <summary>
''' The country of a customer (Customer.Country). Serializable because Customer.Clone copies it
''' with BinaryFormatter.
''' </summary>
<Serializable>
Public Class Country
End Class
End Namespace
