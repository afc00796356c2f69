''' <summary>
''' One group of the groups table: the group name, the OOF template its members get, the priority
''' among groups (checked from the lowest number up) and whether its absences are left open-ended.
''' </summary>
Public Class GroupModel
    Public Property Id As String = String.Empty
    Public Property Groupname As String = String.Empty
    Public Property OOFTemplate As String = String.Empty
    Public Property Priority As Integer
    Public Property openEnd As Boolean
End Class
