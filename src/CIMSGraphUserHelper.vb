''' <summary>
''' Copies a Microsoft Graph user into a CIUser. Standard Graph properties pass through CheckString,
''' while directory-extension attributes are looked up by suffix in the user's AdditionalData
''' through ReadAdditionalValueAttributeRS. Both helpers turn CRLF line breaks into the literal
''' four-character text \r\n, so most fields stay single-line. The info field is the exception: it
''' is turned back into real lines and split into a fixed ten-entry array. Group memberships are
''' reduced to their display names.
''' </summary>
Public Class CIMSGraphUserHelper

    Public Shared Function FetchMSGraphUserUser(ByVal item As Microsoft.Graph.User) As CIUser


        Dim usr As New CIUser
        Dim i As Integer

        ' A missing Graph user yields Nothing rather than an empty CIUser.
        If item Is Nothing Then Return Nothing

        usr.givenName = CheckString(item.GivenName)
        usr.initials = ReadAdditionalValueAttributeRS(item.AdditionalData, "initials")
        usr.middleName = ReadAdditionalValueAttributeRS(item.AdditionalData, "middleName")
        usr.division = ReadAdditionalValueAttributeRS(item.AdditionalData, "division")
        usr.objectSid = CheckString(item.Id)
        usr.sn = CheckString(item.Surname)
        usr.DisplayName = CheckString(item.DisplayName)
        usr.Description = ReadAdditionalValueAttributeRS(item.AdditionalData, "description")
        usr.PhysicalDeliveryOfficeName = ReadAdditionalValueAttributeRS(item.AdditionalData, "physicalDeliveryOfficeName")
        ' When Graph has an office location, it replaces the value read from the extension
        ' attribute.
        If Not item.OfficeLocation Is Nothing Then usr.PhysicalDeliveryOfficeName = item.OfficeLocation

        '-- telefónné číslá
        usr.TelephoneNumber = String.Empty
        If Not item.BusinessPhones Is Nothing Then
            '-- je len jeden
            For i = 0 To item.BusinessPhones.Count - 1
                usr.TelephoneNumber = item.BusinessPhones(i) & " "
            Next
            usr.TelephoneNumber = usr.TelephoneNumber.Trim
        End If

        usr.otherTelephone = ReadAdditionalValueAttributeRS(item.AdditionalData, "otherTelephone")

        '-- email
        usr.Mail = CheckString(item.Mail)
        usr.MailNickName = CheckString(item.MailNickname)

        usr.wWWHomepage = ReadAdditionalValueAttributeRS(item.AdditionalData, "wWWHomePage")
        usr.url = ReadAdditionalValueAttributeRS(item.AdditionalData, "url")

        '-- adresy
        usr.streetAdress = CheckString(item.StreetAddress)
        usr.postOfficeBox = ReadAdditionalValueAttributeRS(item.AdditionalData, "postOfficeBox")
        usr.l = CheckString(item.City)
        usr.st = CheckString(item.State)
        usr.postalCode = CheckString(item.PostalCode)
        usr.CO = CheckString(item.Country)
        usr.C = ReadAdditionalValueAttributeRS(item.AdditionalData, "c")

        usr.preferredLanguage = ReadAdditionalValueAttributeRS(item.AdditionalData, "preferredLanguage")


        usr.UserPrincipalName = CheckString(item.UserPrincipalName)

        usr.sAMAccountName = ReadAdditionalValueAttributeRS(item.AdditionalData, "sAMAccountName")
        ' Login always mirrors sAMAccountName, so it is empty when that extension attribute is
        ' absent.
        usr.Login = usr.sAMAccountName


        usr.logonWorkstations = ReadAdditionalValueAttributeRS(item.AdditionalData, "logonWorkstations")

        usr.profilePath = ReadAdditionalValueAttributeRS(item.AdditionalData, "profilePath")
        usr.scriptPath = ReadAdditionalValueAttributeRS(item.AdditionalData, "scriptPath")
        usr.homeDirectory = ReadAdditionalValueAttributeRS(item.AdditionalData, "") 'linux
        usr.homeDrive = ReadAdditionalValueAttributeRS(item.AdditionalData, "homeDirectory") 'windows

        usr.homePhone = ReadAdditionalValueAttributeRS(item.AdditionalData, "homePhone")
        usr.otherHomePhone = ReadAdditionalValueAttributeRS(item.AdditionalData, "otherHomePhone")

        usr.pager = ReadAdditionalValueAttributeRS(item.AdditionalData, "pager")
        usr.otherPager = ReadAdditionalValueAttributeRS(item.AdditionalData, "otherPager")

        usr.mobile = String.Empty
        If Not item.MobilePhone Is Nothing Then usr.mobile = item.MobilePhone
        usr.otherMobile = ReadAdditionalValueAttributeRS(item.AdditionalData, "otherMobile")

        usr.FacsimileTelephoneNumber = CheckString(item.FaxNumber)
        If Not item.FaxNumber Is Nothing Then usr.FacsimileTelephoneNumber = item.FaxNumber.ToString
        usr.otherFacsimileTelephoneNumber = ReadAdditionalValueAttributeRS(item.AdditionalData, "otherFacsimileTelephoneNumber")


        usr.ipPhone = ReadAdditionalValueAttributeRS(item.AdditionalData, "ipPhone")
        usr.otherIpPhone = ReadAdditionalValueAttributeRS(item.AdditionalData, "otherIpPhone")

        usr.info = ReadAdditionalValueAttributeRS(item.AdditionalData, "info")
        ' Undoes the escaping done by ReadAdditionalValueAttributeRS, so the Split below sees real
        ' line breaks.
        usr.info = usr.info.Replace("\r\n", Environment.NewLine)

        usr.InfoArr = Split(usr.info, Environment.NewLine)
        ' Forces exactly ten entries, at indexes 0 to 9. Lines past the tenth are dropped. Slots
        ' the split did not fill stay Nothing until the loop below sets them to empty. For
        ' example, "a" CRLF "b" gives {"a", "b", "", ..., ""} with ten items.
        ReDim Preserve usr.InfoArr(9)
        For i = 0 To 9
            If usr.InfoArr(i) Is Nothing Then
                usr.InfoArr(i) = String.Empty
            End If
        Next

        usr.title = CheckString(item.JobTitle)
        usr.department = CheckString(item.Department)

        usr.departmentNumber = ReadAdditionalValueAttributeRS(item.AdditionalData, "departmentNumber")
        usr.destinationIndicator = ReadAdditionalValueAttributeRS(item.AdditionalData, "destinationIndicator")

        usr.msExchHomeServerName = ReadAdditionalValueAttributeRS(item.AdditionalData, "msExchHomeServerName")

        usr.company = CheckString(item.CompanyName)

        usr.manager = ReadAdditionalValueAttributeRS(item.AdditionalData, "manager")
        usr.cn = ReadAdditionalValueAttributeRS(item.AdditionalData, "cn")

        usr.DistinguishedName = CheckString(item.OnPremisesDistinguishedName)

        usr.personalTitle = ReadAdditionalValueAttributeRS(item.AdditionalData, "personalTitle")
        usr.extensionName = ReadAdditionalValueAttributeRS(item.AdditionalData, "extensionName")
        usr.employeeType = ReadAdditionalValueAttributeRS(item.AdditionalData, "employeeType")

        usr.msExchAssistantName = ReadAdditionalValueAttributeRS(item.AdditionalData, "msExchAssistantName")
        ' publicDelegates is never filled here, so callers always get an empty list.
        usr.publicDelegates = New List(Of String)


        Try
            If Not item.MemberOf Is Nothing Then

                For i = 0 To item.MemberOf.Count - 1
                    ' Entries that are not a Group, such as directory roles, are skipped.
                    Dim gr = TryCast(item.MemberOf(i), Microsoft.Graph.Group)
                    If gr IsNot Nothing Then usr.MemberOf.Add(gr.DisplayName)
                Next
            Else
                usr.MemberOf = New List(Of String)
            End If


        Catch ex As Exception
            ' Any error while reading memberships is recorded as an extra list entry holding the
            ' exception message instead of being rethrown.
            usr.MemberOf.Add(ex.Message)
        End Try

        Return usr


    End Function

    ''' <summary>
    ''' Maps Nothing and "" to String.Empty, and replaces each CRLF with the literal text \r\n so
    ''' multi-line values fit one field.
    ''' </summary>
    Private Shared Function CheckString(ByVal sVal As String) As String
        If String.IsNullOrEmpty(sVal) Then Return String.Empty
        Return sVal.Replace(vbCrLf, "\r\n")

    End Function

    ''' <summary>
    ''' Searches the extension attributes for a key that starts with "extension" and ends with "_"
    ''' plus the field name, for example "extension_xyz_division". Only a JSON string or array value
    ''' ends the search. Entries of other kinds are passed over and the search goes on. When no key
    ''' matches, the result is String.Empty.
    ''' </summary>
    Private Shared Function ReadAdditionalValueAttributeRS(ByVal aSource As Dictionary(Of String, Object), ByVal aFieldName As String) As String

        Dim sRet As String = String.Empty

        For Each kvp In aSource
            If kvp.Key.StartsWith("extension") AndAlso kvp.Key.EndsWith("_" & aFieldName) Then
                ' The cast assumes AdditionalData values arrive as System.Text.Json JsonElement
                ' instances.
                Dim sVal = CType(kvp.Value, Text.Json.JsonElement)
                Dim sVal2 As String = String.Empty
                If sVal.ValueKind = Text.Json.JsonValueKind.String Then
                    sVal2 = sVal.GetString
                    ' The first matching string value wins, escaped the same way as in
                    ' CheckString.
                    sRet = sVal2.Replace(vbCrLf, "\r\n")
                    Exit For
                    '-- je to arr
                ElseIf sVal.ValueKind = Text.Json.JsonValueKind.Array Then
                    ' The array's elements are joined with single spaces. For example, ["a","b"]
                    ' becomes "a b".
                    Dim o As Object = Newtonsoft.Json.Linq.JArray.Parse(sVal.ToString)
                    For Each arr In o.Children
                        sVal2 += arr.ToString & " "
                    Next
                    sRet = sVal2.Trim.Replace(vbCrLf, "\r\n")
                    Exit For
                End If
            End If
        Next

        ' Trimming removes surrounding whitespace from both string and array results.
        Return sRet.Trim

    End Function

    Private Shared Function ReadMultiValueAttributeRS(ByVal aSource As String, ByVal aFieldName As String) As String

        Dim sRet As String = String.Empty

        Return sRet
    End Function

End Class
