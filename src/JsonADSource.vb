Imports galnetix.ActiveDirectory
Imports Newtonsoft.Json.Linq

''' <summary>
''' Fills directory objects from one entry of the customer's Graph users cache file
''' (ad_users_msgraph.json). Values are stored under the directory attribute names the ADObject
''' getters read; a Graph name is tried where it differs from the directory name. Names are
''' matched without regard to case. memberOf holds plain group names.
''' </summary>
Public Class JsonADSource
    Implements IADSource

    Private ReadOnly _item As JObject

    Public Sub New(item As JObject)
        _item = item
    End Sub

    Public Sub FetchADObject(obj As ADObject) Implements IADSource.FetchADObject
        Dim sId As String = GetString("id", "objectId")
        Dim gId As Guid
        If Guid.TryParse(sId, gId) Then obj.SetObjectProperty("objectGUID", gId)

        Dim sDisplayName As String = GetString("displayName")
        obj.SetStringProperty("displayName", sDisplayName)
        obj.SetStringProperty("cn", If(GetString("cn"), sDisplayName))
        obj.SetStringProperty("name", If(GetString("name"), sDisplayName))
        obj.SetStringProperty("distinguishedName", GetString("onPremisesDistinguishedName", "distinguishedName"))

        Dim sType As String = If(GetString("objectType", "@odata.type"), "user")
        obj.SetObjectProperty("objectClass", New String() {sType.Substring(sType.LastIndexOf(".") + 1).ToLower})
        obj.SetObjectProperty("proxyAddresses", GetStrings("proxyAddresses"))
        obj.SetObjectProperty("memberOf", GetStrings("memberOf"))
    End Sub

    Public Sub FetchADOrganizationalPerson(obj As ADOrganizationalPerson) Implements IADSource.FetchADOrganizationalPerson
        For Each attr In ADOrganizationalPerson.StringAttributeList
            obj.SetStringProperty(attr, GetString(attr))
        Next
        For Each attr In ADOrganizationalPerson.MultiStringAttributeList
            obj.SetObjectProperty(attr, GetStrings(attr))
        Next

        ' Graph names of the same attributes
        obj.SetStringProperty("company", GetString("companyName", "company"))
        obj.SetStringProperty("l", GetString("city", "l"))
        obj.SetStringProperty("st", GetString("state", "st"))
        obj.SetStringProperty("CO", GetString("country", "CO"))
        obj.SetStringProperty("c", GetString("c", "usageLocation"))
        obj.SetStringProperty("sn", GetString("surname", "sn"))
        obj.SetStringProperty("title", GetString("jobTitle", "title"))
        obj.SetStringProperty("mobile", GetString("mobilePhone", "mobile"))
        obj.SetStringProperty("facsimileTelephoneNumber", GetString("faxNumber", "facsimileTelephoneNumber"))
        obj.SetStringProperty("physicalDeliveryOfficeName", GetString("officeLocation", "physicalDeliveryOfficeName"))
        obj.SetStringProperty("telephoneNumber", GetString("businessPhones", "telephoneNumber"))

        ' The primary SMTP proxy address wins over mail, as CIUserHelper.FetchJsonUser reads it.
        Dim sPrimary As String = GetStrings("proxyAddresses").FirstOrDefault(Function(p) p.StartsWith("SMTP:"))
        obj.SetStringProperty("mail", If(sPrimary IsNot Nothing, sPrimary.Substring(5), GetString("mail")))
    End Sub

    Public Sub FetchADUser(obj As ADUser) Implements IADSource.FetchADUser
        For Each attr In ADUser.StringAttributeList
            obj.SetStringProperty(attr, GetString(attr))
        Next
        For Each attr In ADUser.MultiStringAttributeList
            obj.SetObjectProperty(attr, GetStrings(attr))
        Next
        obj.SetStringProperty("sAMAccountName", GetString("onPremisesSamAccountName", "sAMAccountName"))

        Dim ext = TryCast(_item.GetValue("onPremisesExtensionAttributes", StringComparison.OrdinalIgnoreCase), JObject)
        If ext IsNot Nothing Then
            For i As Integer = 1 To 15
                obj.SetStringProperty("extensionAttribute" & i.ToString, GetString(ext, "extensionAttribute" & i.ToString))
            Next
        End If
    End Sub

    Public Sub FetchADGroup(obj As ADGroup) Implements IADSource.FetchADGroup
        obj.SetStringProperty("Description", GetString("description"))
        obj.SetStringProperty("mail", GetString("mail"))
    End Sub

    ''' <summary>
    ''' The first of the names with a non-empty value; of an array its first element. Nothing
    ''' when none has one.
    ''' </summary>
    Private Function GetString(ParamArray names() As String) As String
        Return GetString(_item, names)
    End Function

    Private Shared Function GetString(source As JObject, ParamArray names() As String) As String
        For Each n In names
            Dim t As JToken = source.GetValue(n, StringComparison.OrdinalIgnoreCase)
            If t Is Nothing OrElse t.Type = JTokenType.Null Then Continue For
            If t.Type = JTokenType.Array Then t = t.FirstOrDefault()
            If t Is Nothing OrElse t.Type = JTokenType.Null Then Continue For
            Dim s As String = t.ToString
            If Not String.IsNullOrEmpty(s) Then Return s
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' All values of a name as String(), empty when absent. A group given as an object counts
    ''' by its displayName.
    ''' </summary>
    Private Function GetStrings(name As String) As String()
        Dim t As JToken = _item.GetValue(name, StringComparison.OrdinalIgnoreCase)
        If t Is Nothing OrElse t.Type = JTokenType.Null Then Return New String() {}
        If t.Type <> JTokenType.Array Then Return New String() {t.ToString}
        Return (From v In t
                Where v.Type <> JTokenType.Null
                Select If(v.Type = JTokenType.Object, CStr(v("displayName")), v.ToString)).
               Where(Function(s) Not String.IsNullOrEmpty(s)).ToArray
    End Function
End Class
