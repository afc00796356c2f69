''' <summary>
''' Interface with one fill method for each object kind (ADObject, ADUser, ADOrganizationalPerson,
''' ADGroup), each taking the object to populate.
''' </summary>
Public Interface IADSource
    Sub FetchADObject(obj As ActiveDirectory.ADObject)
    Sub FetchADUser(obj As ActiveDirectory.ADUser)
    Sub FetchADOrganizationalPerson(obj As ActiveDirectory.ADOrganizationalPerson)
    Sub FetchADGroup(obj As ActiveDirectory.ADGroup)
End Interface
