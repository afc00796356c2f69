' Applies one text edit to a single named field of an OofUser and hands the user back.
' ReplaceValueInVariable maps a key string to one property or one slot of InfoArr or xData. With a
' non-empty search text it replaces every occurrence of that text inside the field. With an empty
' or Nothing search text it overwrites the whole field with the replacement. An exception during
' the edit is logged rather than rethrown, and because the function is Private Shared in the
' partial clsReplacements, only other members of that class can call it.
Imports System.Web.HttpContext
Imports System.Security.Cryptography
Imports Microsoft.Graph
Imports Newtonsoft.Json

Partial Public Class clsReplacements

#Region "Replace Value in Variable"

    ''' <summary>
    ''' Takes the key of the field to edit, the text to look for, the text to put in its place and
    ''' the user to edit, and returns cUser after the edit, so callers should assign the result
    ''' back. Example: ("telephoneNumber", "+49 ", "0", u) with TelephoneNumber "+49 30 1234" yields
    ''' TelephoneNumber "030 1234".
    ''' </summary>
    Private Shared Function ReplaceValueInVariable(VarName As String, sFor As String, STo As String, cUser As OofUser) As OofUser
        ' Everything runs inside this Try, including the reads and writes of InfoArr and xData, so
        ' a field that is Nothing or an array that is too short is logged by the Catch below
        ' instead of stopping the caller.
        Try
            ' The branch depends only on sFor. String.Replace throws ArgumentException when the
            ' old value is empty, so an empty or Nothing sFor is handled as a request to overwrite
            ' the whole field rather than to search inside it.
            If Not String.IsNullOrEmpty(sFor) Then
                ' The Case labels are the exact keys callers must pass, and they do not always
                ' match the property they write. For example, "c" sets C and "displayName" sets
                ' DisplayName. A key that matches no Case changes nothing and writes no log entry,
                ' and cUser comes back as it was.
                Select Case VarName
                    Case "givenName"
                        ' Each case in this branch follows the same pattern. String.Replace swaps
                        ' every non-overlapping occurrence of sFor, compared ordinally and
                        ' case-sensitively, and assigns the result back. Example: the field "aaa"
                        ' with sFor "aa" and STo "X" becomes "Xa". A Nothing STo removes the
                        ' occurrences. A property that is Nothing raises NullReferenceException
                        ' before the assignment, so the field stays as it was and the Catch logs
                        ' the error.
                        cUser.givenName = cUser.givenName.Replace(sFor, STo)
                    Case "firstchargivenName"
                        cUser.firstchargivenname = cUser.firstchargivenname.Replace(sFor, STo)
                    Case "initials"
                        cUser.initials = cUser.initials.Replace(sFor, STo)
                    Case "middleName"
                        cUser.middleName = cUser.middleName.Replace(sFor, STo)
                    Case "division"
                        cUser.division = cUser.division.Replace(sFor, STo)
                    Case "sn"
                        cUser.sn = cUser.sn.Replace(sFor, STo)
                    Case "displayName"
                        cUser.DisplayName = cUser.DisplayName.Replace(sFor, STo)
                    Case "description"
                        cUser.Description = cUser.Description.Replace(sFor, STo)
                    Case "PhysicalDeliveryOfficeName"
                        cUser.PhysicalDeliveryOfficeName = cUser.PhysicalDeliveryOfficeName.Replace(sFor, STo)
                    Case "telephoneNumber"
                        cUser.TelephoneNumber = cUser.TelephoneNumber.Replace(sFor, STo)
                    Case "otherTelephone"
                        cUser.otherTelephone = cUser.otherTelephone.Replace(sFor, STo)
                    Case "mail"
                        cUser.Mail = cUser.Mail.Replace(sFor, STo)
                    Case "mailNickname"
                        cUser.MailNickName = cUser.MailNickName.Replace(sFor, STo)
                    Case "wWWHomepage"
                        cUser.wWWHomepage = cUser.wWWHomepage.Replace(sFor, STo)
                    Case "url"
                        cUser.url = cUser.url.Replace(sFor, STo)
                    ' The key is "streetAdress", spelled exactly as in this label and the property
                    ' name. Any other spelling matches no Case and leaves the user unchanged.
                    Case "streetAdress"
                        cUser.streetAdress = cUser.streetAdress.Replace(sFor, STo)
                    Case "postOfficeBox"
                        cUser.postOfficeBox = cUser.postOfficeBox.Replace(sFor, STo)
                    Case "l"
                        cUser.l = cUser.l.Replace(sFor, STo)
                    Case "st"
                        cUser.st = cUser.st.Replace(sFor, STo)
                    Case "postalCode"
                        cUser.postalCode = cUser.postalCode.Replace(sFor, STo)
                    Case "c"
                        cUser.C = cUser.C.Replace(sFor, STo)
                    Case "CO"
                        cUser.CO = cUser.CO.Replace(sFor, STo)

                    ' Keys from here through extensionName follow the same replace-in-place rule.
                    ' Each writes only the one property named in its Case, so a single call never
                    ' changes more than one field.
                    Case "UserPrincipalName"
                        cUser.UserPrincipalName = cUser.UserPrincipalName.Replace(sFor, STo)
                    Case "sAMAccountName"
                        cUser.sAMAccountName = cUser.sAMAccountName.Replace(sFor, STo)
                    Case "logonWorkstations"
                        cUser.logonWorkstations = cUser.logonWorkstations.Replace(sFor, STo)
                    Case "profilePath"
                        cUser.profilePath = cUser.profilePath.Replace(sFor, STo)
                    Case "scriptPath"
                        cUser.scriptPath = cUser.scriptPath.Replace(sFor, STo)
                    Case "homeDirectory"
                        cUser.homeDirectory = cUser.homeDirectory.Replace(sFor, STo)
                    Case "homeDrive"
                        cUser.homeDrive = cUser.homeDrive.Replace(sFor, STo)
                    Case "homePhone"
                        cUser.homePhone = cUser.homePhone.Replace(sFor, STo)
                    Case "otherHomePhone"
                        cUser.otherHomePhone = cUser.otherHomePhone.Replace(sFor, STo)
                    Case "pager"
                        cUser.pager = cUser.pager.Replace(sFor, STo)
                    Case "otherPager"
                        cUser.otherPager = cUser.otherPager.Replace(sFor, STo)
                    Case "mobile"
                        cUser.mobile = cUser.mobile.Replace(sFor, STo)
                    Case "otherMobile"
                        cUser.otherMobile = cUser.otherMobile.Replace(sFor, STo)
                    Case "facsimileTelephoneNumber"
                        cUser.FacsimileTelephoneNumber = cUser.FacsimileTelephoneNumber.Replace(sFor, STo)
                    Case "otherFacsimileTelephoneNumber"
                        cUser.otherFacsimileTelephoneNumber = cUser.otherFacsimileTelephoneNumber.Replace(sFor, STo)
                    Case "ipPhone"
                        cUser.ipPhone = cUser.ipPhone.Replace(sFor, STo)
                    Case "otherIpPhone"
                        cUser.otherIpPhone = cUser.otherIpPhone.Replace(sFor, STo)
                    Case "info"
                        cUser.info = cUser.info.Replace(sFor, STo)
                    Case "title"
                        cUser.title = cUser.title.Replace(sFor, STo)
                    Case "preferredLanguage"
                        cUser.preferredLanguage = cUser.preferredLanguage.Replace(sFor, STo)
                    Case "department"
                        cUser.department = cUser.department.Replace(sFor, STo)
                    Case "departmentNumber"
                        cUser.departmentNumber = cUser.departmentNumber.Replace(sFor, STo)
                    Case "msExchHomeServerName"
                        cUser.msExchHomeServerName = cUser.msExchHomeServerName.Replace(sFor, STo)
                    Case "company"
                        cUser.company = cUser.company.Replace(sFor, STo)
                    Case "manager"
                        cUser.manager = cUser.manager.Replace(sFor, STo)
                    Case "cn"
                        cUser.cn = cUser.cn.Replace(sFor, STo)
                    Case "distinguishedName"
                        cUser.DistinguishedName = cUser.DistinguishedName.Replace(sFor, STo)
                    Case "employeeType"
                        cUser.employeeType = cUser.employeeType.Replace(sFor, STo)
                    Case "msExchAssistantName"
                        cUser.msExchAssistantName = cUser.msExchAssistantName.Replace(sFor, STo)
                    Case "personalTitle"
                        cUser.personalTitle = cUser.personalTitle.Replace(sFor, STo)
                    Case "extensionName"
                        cUser.extensionName = cUser.extensionName.Replace(sFor, STo)


                    ' Keys info00 to info09 address InfoArr by their two-digit suffix, so info00
                    ' is slot 0 and info09 is slot 9. No key reaches a slot above 9. If InfoArr is
                    ' Nothing or shorter than the index, the read throws into the Catch and
                    ' nothing is written.
                    Case "info00"
                        cUser.InfoArr(0) = cUser.InfoArr(0).Replace(sFor, STo)
                    Case "info01"
                        cUser.InfoArr(1) = cUser.InfoArr(1).Replace(sFor, STo)
                    Case "info02"
                        cUser.InfoArr(2) = cUser.InfoArr(2).Replace(sFor, STo)
                    Case "info03"
                        cUser.InfoArr(3) = cUser.InfoArr(3).Replace(sFor, STo)
                    Case "info04"
                        cUser.InfoArr(4) = cUser.InfoArr(4).Replace(sFor, STo)
                    Case "info05"
                        cUser.InfoArr(5) = cUser.InfoArr(5).Replace(sFor, STo)
                    Case "info06"
                        cUser.InfoArr(6) = cUser.InfoArr(6).Replace(sFor, STo)
                    Case "info07"
                        cUser.InfoArr(7) = cUser.InfoArr(7).Replace(sFor, STo)
                    Case "info08"
                        cUser.InfoArr(8) = cUser.InfoArr(8).Replace(sFor, STo)
                    Case "info09"
                        cUser.InfoArr(9) = cUser.InfoArr(9).Replace(sFor, STo)

                    ' The unpadded suffix of these keys is used directly as the xData index, from
                    ' 1 through 15. For example, "xData12" edits xData(12), and no key addresses
                    ' xData(0).
                    Case "xData1"
                        cUser.xData(1) = cUser.xData(1).Replace(sFor, STo)
                    Case "xData2"
                        cUser.xData(2) = cUser.xData(2).Replace(sFor, STo)
                    Case "xData3"
                        cUser.xData(3) = cUser.xData(3).Replace(sFor, STo)
                    Case "xData4"
                        cUser.xData(4) = cUser.xData(4).Replace(sFor, STo)
                    Case "xData5"
                        cUser.xData(5) = cUser.xData(5).Replace(sFor, STo)
                    Case "xData6"
                        cUser.xData(6) = cUser.xData(6).Replace(sFor, STo)
                    Case "xData7"
                        cUser.xData(7) = cUser.xData(7).Replace(sFor, STo)
                    Case "xData8"
                        cUser.xData(8) = cUser.xData(8).Replace(sFor, STo)
                    Case "xData9"
                        cUser.xData(9) = cUser.xData(9).Replace(sFor, STo)
                    Case "xData10"
                        cUser.xData(10) = cUser.xData(10).Replace(sFor, STo)
                    Case "xData11"
                        cUser.xData(11) = cUser.xData(11).Replace(sFor, STo)
                    Case "xData12"
                        cUser.xData(12) = cUser.xData(12).Replace(sFor, STo)
                    Case "xData13"
                        cUser.xData(13) = cUser.xData(13).Replace(sFor, STo)
                    Case "xData14"
                        cUser.xData(14) = cUser.xData(14).Replace(sFor, STo)
                    Case "xData15"
                        cUser.xData(15) = cUser.xData(15).Replace(sFor, STo)

                End Select
            Else

                ' This overwrite branch repeats the key list and targets of the search branch. A
                ' newly added field therefore needs a Case in both Select blocks, or it will
                ' support only one of the two modes.
                Select Case VarName
                    Case "givenName"
                        ' The field takes STo as it is, so a Nothing STo leaves the field Nothing,
                        ' and a later search-mode call on that field then raises
                        ' NullReferenceException. Example: ("title", "", "Manager", u) sets title
                        ' to "Manager" whatever it held before.
                        cUser.givenName = STo
                    Case "firstchargivenName"
                        cUser.firstchargivenname = STo
                    Case "initials"
                        cUser.initials = STo
                    Case "middleName"
                        cUser.middleName = STo
                    Case "division"
                        cUser.division = STo
                    Case "sn"
                        cUser.sn = STo
                    Case "displayName"
                        cUser.DisplayName = STo
                    Case "description"
                        cUser.Description = STo
                    Case "PhysicalDeliveryOfficeName"
                        cUser.PhysicalDeliveryOfficeName = STo
                    Case "telephoneNumber"
                        cUser.TelephoneNumber = STo
                    Case "otherTelephone"
                        cUser.otherTelephone = STo
                    Case "mail"
                        cUser.Mail = STo
                    Case "mailNickname"
                        cUser.MailNickName = STo
                    Case "wWWHomepage"
                        cUser.wWWHomepage = STo
                    Case "url"
                        cUser.url = STo
                    Case "streetAdress"
                        cUser.streetAdress = STo
                    Case "postOfficeBox"
                        cUser.postOfficeBox = STo
                    Case "l"
                        cUser.l = STo
                    Case "st"
                        cUser.st = STo
                    Case "postalCode"
                        cUser.postalCode = STo
                    Case "c"
                        cUser.C = STo
                    Case "CO"
                        cUser.CO = STo
                    Case "UserPrincipalName"
                        cUser.UserPrincipalName = STo
                    Case "sAMAccountName"
                        cUser.sAMAccountName = STo
                    Case "logonWorkstations"
                        cUser.logonWorkstations = STo
                    Case "profilePath"
                        cUser.profilePath = STo
                    Case "scriptPath"
                        cUser.scriptPath = STo
                    Case "homeDirectory"
                        cUser.homeDirectory = STo
                    Case "homeDrive"
                        cUser.homeDrive = STo
                    Case "homePhone"
                        cUser.homePhone = STo
                    Case "otherHomePhone"
                        cUser.otherHomePhone = STo
                    Case "pager"
                        cUser.pager = STo
                    Case "otherPager"
                        cUser.otherPager = STo
                    Case "mobile"
                        cUser.mobile = STo
                    Case "otherMobile"
                        cUser.otherMobile = STo
                    Case "facsimileTelephoneNumber"
                        cUser.FacsimileTelephoneNumber = STo
                    Case "otherFacsimileTelephoneNumber"
                        cUser.otherFacsimileTelephoneNumber = STo
                    Case "ipPhone"
                        cUser.ipPhone = STo
                    Case "otherIpPhone"
                        cUser.otherIpPhone = STo
                    Case "info"
                        cUser.info = STo
                    Case "title"
                        cUser.title = STo
                    Case "preferredLanguage"
                        cUser.preferredLanguage = STo
                    Case "department"
                        cUser.department = STo
                    Case "departmentNumber"
                        cUser.departmentNumber = STo
                    Case "msExchHomeServerName"
                        cUser.msExchHomeServerName = STo
                    Case "company"
                        cUser.company = STo
                    Case "manager"
                        cUser.manager = STo
                    Case "cn"
                        cUser.cn = STo
                    Case "distinguishedName"
                        cUser.DistinguishedName = STo
                    Case "employeeType"
                        cUser.employeeType = STo
                    Case "msExchAssistantName"
                        cUser.msExchAssistantName = STo
                    Case "personalTitle"
                        cUser.personalTitle = STo
                    Case "extensionName"
                        cUser.extensionName = STo

                    Case "info00"
                        ' Assigning a slot replaces only that element, and the array and its other
                        ' slots are left alone. An index beyond the array throws into the Catch
                        ' without writing anything.
                        cUser.InfoArr(0) = STo
                    Case "info01"
                        cUser.InfoArr(1) = STo
                    Case "info02"
                        cUser.InfoArr(2) = STo
                    Case "info03"
                        cUser.InfoArr(3) = STo
                    Case "info04"
                        cUser.InfoArr(4) = STo
                    Case "info05"
                        cUser.InfoArr(5) = STo
                    Case "info06"
                        cUser.InfoArr(6) = STo
                    Case "info07"
                        cUser.InfoArr(7) = STo
                    Case "info08"
                        cUser.InfoArr(8) = STo
                    Case "info09"
                        cUser.InfoArr(9) = STo

                    Case "xData1"
                        ' As in the search branch, only slots 1 to 15 of xData are reachable by
                        ' key here.
                        cUser.xData(1) = STo
                    Case "xData2"
                        cUser.xData(2) = STo
                    Case "xData3"
                        cUser.xData(3) = STo
                    Case "xData4"
                        cUser.xData(4) = STo
                    Case "xData5"
                        cUser.xData(5) = STo
                    Case "xData6"
                        cUser.xData(6) = STo
                    Case "xData7"
                        cUser.xData(7) = STo
                    Case "xData8"
                        cUser.xData(8) = STo
                    Case "xData9"
                        cUser.xData(9) = STo
                    Case "xData10"
                        cUser.xData(10) = STo
                    Case "xData11"
                        cUser.xData(11) = STo
                    Case "xData12"
                        cUser.xData(12) = STo
                    Case "xData13"
                        cUser.xData(13) = STo
                    Case "xData14"
                        cUser.xData(14) = STo
                    Case "xData15"
                        cUser.xData(15) = STo
                End Select
            End If
        Catch ex As Exception
            ' Only the exception message is logged, without the key or any user identification,
            ' and the exception is not rethrown. The caller cannot tell a failed edit from a key
            ' that matched nothing except by inspecting the returned user.
            Log.Error("Error in ReplacValueInVariable: " & ex.Message)
        End Try
        ' This line is reached whether a Case matched, no Case matched, or an exception was
        ' logged. After an exception the target field keeps its old value, because the failure
        ' happens while computing or storing the new value, before the property changes.
        Return cUser
    End Function


#End Region

End Class
