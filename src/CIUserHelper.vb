' Maps one user JSON object onto a CIUser, filling each field either from a top-level property by
' name or by searching the object's serialized text. Most on-premises attributes come from
' ReadAttributeByRegex scanning that text, while the ReadMultiValue…RS helpers re-parse it and
' match properties whose names end in an underscore plus the attribute name. Top-level values such
' as officeLocation, businessPhones, mobilePhone, faxNumber, photo and
' onPremisesExtensionAttributes are read after their text-scanned counterparts, so they win when
' present. The optional settings object is read and also written, because its str_def slots are
' refilled on each call.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Text.RegularExpressions
Imports System.Collections.Generic

Public Class CIUserHelper
    ''' <summary>
    ''' Returns Nothing for a null item; otherwise one text snapshot of the item feeds every
    ''' text-based reader below.
    ''' </summary>
    Public Shared Function FetchJsonUser(ByVal item As JObject, ByVal mysettings As clsCISignSettings) As CIUser
        Dim retVal As New CIUser

        If item Is Nothing Then
            FetchJsonUser = Nothing
            Exit Function
        End If

        ' JObject.ToString produces indented JSON with one property per line, which
        ' ReadAttributeByRegex relies on because its value capture cannot cross a line break.
        Dim sSource As String = item.ToString
        retVal.givenName = CheckString(item("givenName"))
        retVal.initials = ReadAttributeByRegex(sSource, "initials")
        retVal.middleName = ReadAttributeByRegex(sSource, "middleName")
        retVal.division = ReadAttributeByRegex(sSource, "division")

        ' evtl. zusaetzliche Attribute ueber Regs rausniehmen
        retVal.objectSid = CheckString(item("id"))
        retVal.sn = CheckString(item("surname"))
        retVal.DisplayName = CheckString(item("displayName"))
        retVal.Description = ReadMultiValueAttributeRS(sSource, "description")
        retVal.PhysicalDeliveryOfficeName = ReadAttributeByRegex(sSource, "physicalDeliveryOfficeName")
        ' A present officeLocation overrides the text-scanned physicalDeliveryOfficeName.
        If Not item("officeLocation") Is Nothing Then
            retVal.PhysicalDeliveryOfficeName = item("officeLocation").ToString
        End If

        retVal.TelephoneNumber = CheckString(item("telephoneNumber"))
        If Not item("businessPhones") Is Nothing Then
            ' HasValues guards against an empty businessPhones array; only the first entry
            ' replaces telephoneNumber.
            If (item("businessPhones").HasValues) Then
                retVal.TelephoneNumber = item("businessPhones")(0).ToString
            End If
        End If

        retVal.otherTelephone = ReadMultiValueAttributeRS(sSource, "otherTelephone")
        retVal.Mail = CheckString(item("mail"))

        ' Example: proxyAddresses ["smtp:alias@x", "SMTP:main@x"] yields main@x, which then
        ' replaces Mail when it differs; an empty result keeps the mail property.
        Dim sProxyMail As String = ReadProxyAdressRS(sSource, retVal.Mail, "proxyAddresses")
        If Not String.IsNullOrEmpty(sProxyMail) Then
            If retVal.Mail <> sProxyMail Then retVal.Mail = sProxyMail
        End If

        retVal.MailNickName = CheckString(item("mailNickname"))
        retVal.wWWHomepage = ReadAttributeByRegex(sSource, "wWWHomePage")
        retVal.url = ReadMultiValueAttributeRS(sSource, "url")
        retVal.streetAdress = CheckString(item("streetAddress"))
        retVal.postOfficeBox = ReadMultiValueAttributeRS(sSource, "postOfficeBox")
        retVal.l = CheckString(item("city"))
        retVal.st = CheckString(item("state"))
        retVal.postalCode = CheckString(item("postalCode"))
        retVal.CO = CheckString(item("country"))
        retVal.C = ReadAttributeByRegex(sSource, "c")
        retVal.preferredLanguage = ReadAttributeByRegex(sSource, "preferredLanguage")
        retVal.UserPrincipalName = CheckString(item("userPrincipalName"))
        ' Login mirrors the UPN and also serves as the sAMAccountName fallback when the text holds
        ' no such attribute.
        retVal.Login = retVal.UserPrincipalName
        retVal.sAMAccountName = ReadAttributeByRegex(sSource, "sAMAccountName")
        If String.IsNullOrEmpty(retVal.sAMAccountName) Then
            retVal.sAMAccountName = retVal.Login
        End If

        retVal.logonWorkstations = ReadAttributeByRegex(sSource, "logonWorkstations")
        retVal.profilePath = ReadAttributeByRegex(sSource, "profilePath")
        retVal.scriptPath = ReadAttributeByRegex(sSource, "scriptPath")
        retVal.homeDirectory = ReadAttributeByRegex(sSource, "homeDirectory")
        retVal.homeDrive = ReadAttributeByRegex(sSource, "homeDrive")
        retVal.homePhone = ReadAttributeByRegex(sSource, "homePhone")
        retVal.otherHomePhone = ReadMultiValueAttributeRS(sSource, "otherHomePhone")
        retVal.pager = ReadAttributeByRegex(sSource, "pager")
        retVal.otherPager = ReadAttributeByRegex(sSource, "otherPager")
        retVal.mobile = CheckString(item("mobile"))
        If Not item("mobilePhone") Is Nothing Then
            retVal.mobile = item("mobilePhone").ToString
        End If
        retVal.otherMobile = ReadMultiValueAttributeRS(sSource, "otherMobile")
        retVal.FacsimileTelephoneNumber = CheckString(item("facsimileTelephoneNumber"))
        If Not item("faxNumber") Is Nothing Then
            retVal.FacsimileTelephoneNumber = item("faxNumber").ToString
        End If
        retVal.otherFacsimileTelephoneNumber = ReadMultiValueAttributeRS(sSource, "otherFacsimileTelephoneNumber")
        retVal.ipPhone = ReadAttributeByRegex(sSource, "ipPhone")
        retVal.otherIpPhone = ReadMultiValueAttributeRS(sSource, "otherIpPhone")

        retVal.info = ReadAttributeByRegex(sSource, "info")
        ' The regex returns the JSON escape \r\n as two literal characters; turning it into real
        ' newlines lets the text be split into lines.
        retVal.info = retVal.info.Replace("\r\n", Environment.NewLine)
        retVal.InfoArr = Split(retVal.info, Environment.NewLine)
        ' InfoArr is forced to exactly ten slots: longer info is cut after the tenth line, shorter
        ' info is padded, and the loop turns padded Nothing slots into empty strings. Example:
        ' "a\r\nb" gives a, b and eight empty strings.
        ReDim Preserve retVal.InfoArr(9)
        For i As Integer = 0 To 9
            If retVal.InfoArr(i) Is Nothing Then
                retVal.InfoArr(i) = String.Empty
            End If
        Next

        retVal.title = CheckString(item("jobTitle"))
        retVal.department = CheckString(item("department"))
        retVal.departmentNumber = ReadAttributeByRegex(sSource, "departmentNumber")
        retVal.destinationIndicator = ReadAttributeByRegex(sSource, "destinationIndicator")
        retVal.msExchHomeServerName = ReadAttributeByRegex(sSource, "msExchHomeServerName")
        retVal.company = CheckString(item("companyName"))
        retVal.manager = ReadAttributeByRegex(sSource, "manager")

        retVal.cn = ReadAttributeByRegex(sSource, "cn")
        retVal.DistinguishedName = CheckString(item("onPremisesDistinguishedName"))
        retVal.personalTitle = ReadAttributeByRegex(sSource, "personalTitle")
        retVal.extensionName = ReadAttributeByRegex(sSource, "extensionName")
        retVal.employeeType = ReadAttributeByRegex(sSource, "employeeType")
        retVal.msExchAssistantName = ReadAttributeByRegex(sSource, "msExchAssistantName")

        retVal.thumbnailPhoto = ReadAttributeByRegex(sSource, "thumbnailPhoto")
        If Not item("photo") Is Nothing Then
            ' The photo token is converted to a string; the fallback keeps the field non-null if
            ' that conversion yields Nothing.
            retVal.thumbnailPhoto = item("photo")
            If retVal.thumbnailPhoto Is Nothing Then retVal.thumbnailPhoto = ""
        End If
        retVal.jpegPhoto = ReadAttributeByRegex(sSource, "jpegPhoto")

        Dim myAddAttributeIndicator As String = String.Empty
        Dim myAddAttributeValues As String = String.Empty

        ' Without settings the indicator stays empty, so the delegate block below is skipped.
        ' Loops run inclusively to AdAttributeLength, and str_def is cleared first so no value
        ' from a previous user survives in a slot whose name is empty.
        If Not mysettings Is Nothing Then
            For i As Integer = 0 To mysettings.AdAttributeLength
                mysettings.str_def(i) = String.Empty
            Next

            For i As Integer = 0 To mysettings.AdAttributeLength
                If Not String.IsNullOrEmpty(mysettings(i)) Then
                    mysettings.str_def(i) = ReadAttributeByRegex(sSource, mysettings(i))
                End If
            Next
            myAddAttributeIndicator = mysettings.INI_7_RoamingAddIndicator
            myAddAttributeValues = mysettings.INI_7_RoamingAddValues
        End If

        ' Slots 1 to 15 of the CIUser default property take extensionAttribute1..15 from the text;
        ' a failing lookup empties that slot instead of aborting the mapping.
        For iCount As Integer = 1 To 15
            Try
                retVal(iCount) = ReadAttributeByRegex(sSource, "extensionAttribute" & iCount.ToString)
            Catch ex As Exception
                retVal(iCount) = String.Empty
            End Try
        Next


        ' A non-null onPremisesExtensionAttributes object replaces all fifteen slots, writing
        ' empty strings for names it lacks.
        If Not item("onPremisesExtensionAttributes") Is Nothing AndAlso item("onPremisesExtensionAttributes").Type <> JTokenType.Null Then

            For iCount As Integer = 1 To 15
                retVal(iCount) = ReadExtensionAttributes2022Only(item("onPremisesExtensionAttributes").ToString, "extensionAttribute" & iCount.ToString)
            Next

        End If

        retVal.publicDelegates = New List(Of String)

        ' Delegates are collected only when the indicator attribute's value starts with j, y or t
        ' in any case, e.g. "Ja", "yes" or "True". Each semicolon-separated name in the values
        ' setting is read as a semicolon list, and each non-blank trimmed entry is appended, so
        ' ["a", "b"] adds a and b while the trailing empty piece is dropped.
        If Not String.IsNullOrEmpty(myAddAttributeIndicator) Then
            Dim sAttrValue As String = ReadMultiValueAttributeRS(sSource, myAddAttributeIndicator)
            If Not String.IsNullOrEmpty(sAttrValue) Then
                Dim bCheck As Boolean = False
                If sAttrValue.ToLower.StartsWith("j") Then
                    bCheck = True
                End If
                If sAttrValue.ToLower.StartsWith("y") Then
                    bCheck = True
                End If
                If sAttrValue.ToLower.StartsWith("t") Then
                    bCheck = True
                End If
                If bCheck Then
                    Dim myArrFields() As String = myAddAttributeValues.Split(";")
                    For iArr As Integer = 0 To myArrFields.Count - 1
                        If Not String.IsNullOrEmpty(myArrFields(iArr)) Then
                            sAttrValue = ReadMultiValueAttributeRSSemicolon(sSource, myArrFields(iArr))
                            If Not String.IsNullOrEmpty(sAttrValue) Then
                                Dim Vals() As String = sAttrValue.Split(";")
                                For iV As Integer = 0 To Vals.Length - 1
                                    If Not String.IsNullOrEmpty(Vals(iV).Trim) Then
                                        retVal.publicDelegates.Add(Vals(iV).Trim)
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            End If
        End If

        Try
            If Not item("memberOf") Is Nothing Then
                retVal.MemberOf = (From m In item("memberOf") Select s = m.ToString).ToList
            Else
                retVal.MemberOf = New List(Of String)
            End If

        Catch ex As Exception
            retVal.MemberOf.Add(ex.Message)
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Maps null or empty to an empty string and encodes CRLF as the literal two characters \r\n,
    ''' keeping multi-line values on one line.
    ''' </summary>
    Private Shared Function CheckString(ByVal sVal As String) As String
        If String.IsNullOrEmpty(sVal) Then
            CheckString = String.Empty
            Exit Function
        End If
        CheckString = sVal.Replace(vbCrLf, "\r\n")
    End Function


    Private Shared Function ReadAttributeByRegex(ByVal aSource As String, ByVal aFieldName As String) As String
        ReadAttributeByRegex = String.Empty
        ' Finds the first property whose name is aFieldName preceded by one arbitrary character,
        ' then a colon and optional quote; group 1 catches a literal null, group 2 a value. The
        ' greedy capture stops at the last quote on the line, so "extension_x_division": "Sales",
        ' yields Sales. Matching is case-sensitive; null or an empty value returns empty.
        Dim myRegex As New Regex("[extension_]?[""\.\d\w]*." & aFieldName & """\:\s?""?(?:(null)|(.*)\s?"")")
        Dim match = myRegex.Match(aSource)

        If Not String.IsNullOrEmpty(match.Value) And Not "".Equals(match.Groups(2).Value) Then
            ReadAttributeByRegex = match.Groups(2).Value
        End If
    End Function

    Private Shared Function ReadMultiValueAttributeByRegex(ByVal aSource As String, ByVal aFieldName As String) As List(Of String)
        ReadMultiValueAttributeByRegex = New List(Of String)
        ' Captures the bracketed list after the property, strips quotes and splits on commas; with
        ' no match the list holds one empty string.
        Dim sRegEx As String = "[extension_]?[\d\w\.]*." & aFieldName & """\:(?:\s?\[)*([.""\s\r\nA-Za-z\d,\-]*)\]"
        Dim myRegex As New Regex(sRegEx)
        Dim match = myRegex.Match(aSource)
        Dim values() = match.Groups(1).Value.Replace("""", "").Split(",")
        For i As Integer = 0 To values.Length - 1
            Dim strValue = values(i)
            ReadMultiValueAttributeByRegex.Add(strValue.Trim)
        Next
    End Function
    Private Shared Function Read_MultiValueAttributeByRegexRS(ByVal aSource As String, ByVal aFieldName As String) As String
        Read_MultiValueAttributeByRegexRS = String.Empty
        ' Same capture as ReadMultiValueAttributeByRegex, but pieces are joined with single spaces
        ' and trimmed, so ["a", "b"] becomes "a b".
        Dim sRegEx As String = "[extension_]?[\d\w\.]*." & aFieldName & """\:(?:\s?\[)*([.""\s\r\nA-Za-z\d,\-]*)\]"
        Dim myRegex As New Regex(sRegEx)
        Dim match = myRegex.Match(aSource)
        Dim values() = match.Groups(1).Value.Replace("""", "").Split(",")
        For i As Integer = 0 To values.Length - 1
            Dim strValue = values(i)
            Read_MultiValueAttributeByRegexRS &= strValue.Trim & " "
        Next
        Read_MultiValueAttributeByRegexRS = Read_MultiValueAttributeByRegexRS.Trim
    End Function

    Private Shared Function ReadProxyAdressRS(ByVal aSource As String, ByVal sMail As String, ByVal aFieldName As String) As String
        ReadProxyAdressRS = String.Empty
        ' Checks only top-level properties named exactly aFieldName; entries starting with
        ' uppercase SMTP: are appended with that prefix removed, and the search stops after the
        ' first such property.
        Dim json As JToken = JsonConvert.DeserializeObject(aSource)
        Dim jprop As JProperty
        For Each jprop In json
            If jprop.Name = aFieldName Then
                Dim FVal As JToken = jprop.Value
                For Each val As JValue In jprop.Value
                    If val.Value.ToString.StartsWith("SMTP:") Then
                        ReadProxyAdressRS &= val.Value.ToString
                        ReadProxyAdressRS = ReadProxyAdressRS.Replace("SMTP:", "")
                    End If
                Next
                Exit For
            End If
        Next
        ReadProxyAdressRS = ReadProxyAdressRS.Trim
    End Function

    ''' <summary>
    ''' Expects aSource to be the onPremisesExtensionAttributes object itself; returns the first
    ''' property named exactly sAttribute, or empty when absent.
    ''' </summary>
    Private Shared Function ReadExtensionAttributes2022Only(ByVal aSource As String, ByVal sAttribute As String) As String
        Dim mResult As String = String.Empty
        Dim json As JToken = JsonConvert.DeserializeObject(aSource)
        Dim jprop As JProperty
        For Each jprop In json
            If jprop.Name = sAttribute Then
                mResult = jprop.Value.ToString
                Return mResult
            End If
        Next

        Return mResult
    End Function

    ''' <summary>
    ''' Looks for sAttribute inside the nested object named aFieldName and returns its text
    ''' untrimmed; only the not-found path trims the empty default.
    ''' </summary>
    Private Shared Function ReadExtensionAttributes2022(ByVal aSource As String, ByVal sAttribute As String, ByVal aFieldName As String) As String
        Dim mResult As String = String.Empty
        Dim json As JToken = JsonConvert.DeserializeObject(aSource)
        Dim jprop As JProperty
        For Each jprop In json
            If jprop.Name = aFieldName Then
                Dim kp As JProperty
                Dim nVal As JToken = jprop.Value
                For Each kp In jprop.Value
                    If kp.Name = sAttribute Then
                        mResult = kp.Value.ToString
                        Return mResult
                    End If
                Next
                Exit For
            End If
        Next

        Return mResult.Trim
    End Function


    ''' <summary>
    ''' Matches the first top-level property whose name ends with an underscore plus aFieldName, so
    ''' a plain name such as description never matches. A scalar is returned as text; an array is
    ''' joined with spaces, e.g. ["x", "y"] gives "x y".
    ''' </summary>
    Private Shared Function ReadMultiValueAttributeRS(ByVal aSource As String, ByVal aFieldName As String) As String
        ReadMultiValueAttributeRS = String.Empty
        Dim json As JToken = JsonConvert.DeserializeObject(aSource)
        Dim jprop As JProperty
        For Each jprop In json
            If jprop.Name.EndsWith("_" & aFieldName) Then
                Dim FVal As JToken = jprop.Value
                If TypeOf FVal Is JValue Then
                    ReadMultiValueAttributeRS = FVal.ToString
                Else
                    For Each val As JValue In jprop.Value
                        ReadMultiValueAttributeRS &= val.Value.ToString & " "
                    Next
                End If
                Exit For
            End If
        Next
        ReadMultiValueAttributeRS = ReadMultiValueAttributeRS.Trim
    End Function

    ''' <summary>
    ''' Same lookup as ReadMultiValueAttributeRS but joins array items with semicolons; the trailing
    ''' semicolon survives Trim, so callers must skip the final empty piece after splitting.
    ''' </summary>
    Private Shared Function ReadMultiValueAttributeRSSemicolon(ByVal aSource As String, ByVal aFieldName As String) As String
        ReadMultiValueAttributeRSSemicolon = String.Empty
        Dim json As JToken = JsonConvert.DeserializeObject(aSource)
        Dim jprop As JProperty
        For Each jprop In json
            If jprop.Name.EndsWith("_" & aFieldName) Then
                Dim FVal As JToken = jprop.Value
                If TypeOf FVal Is JValue Then
                    ReadMultiValueAttributeRSSemicolon = FVal.ToString
                Else
                    For Each val As JValue In jprop.Value
                        ReadMultiValueAttributeRSSemicolon &= val.Value.ToString & ";"
                    Next
                End If
                Exit For
            End If
        Next
        ReadMultiValueAttributeRSSemicolon = ReadMultiValueAttributeRSSemicolon.Trim
    End Function
End Class
