' Capitalizes the first character of one string field on a user object, choosing the field by an
' attribute name passed in as text. The name is matched against a fixed list of Select Case
' labels. Each label is tied to one OofUser property, to one of the InfoArr slots 0 to 9, or to
' one of the xData slots 1 to 15. A matched field that is Nothing or empty is skipped, and a name
' that matches no label leaves every field as it was. Only the first character changes, and the
' same cUser comes back at the end so the caller can go on with the result.
Partial Public Class clsReplacements

    ''' <summary>
    '''Replace the Value first Char to UpperCase 
    ''' </summary>
    ''' <param name="VarName">contains the value from Exchange/AD representing the Variable Name of the Actual Variable which Value will be replaced</param>
    ''' <param name="cUser">cUser that will be changed</param>
    ''' <returns>changed cUser</returns>
    ''' <changeLog>
    ''' 13.04.2020 replace value first char to UpperCase
    ''' </changeLog>
    Private Shared Function ReplaceValueFirstCharToUpper(ByVal VarName As String, ByVal cUser As OofUser) As OofUser

        ' An empty or Nothing VarName cannot match any label, so the user is handed back at once
        ' without touching cUser; a Nothing cUser therefore also comes back here without error.
        If String.IsNullOrEmpty(VarName) Then
            Return cUser
        End If

        ' Select Case on a String compares according to the file's Option Compare setting. Under
        ' the default Binary mode the match is case-sensitive, so 'GivenName' would fall through
        ' every label and change nothing. A name with no label falls through to the final Return
        ' with the user unchanged.
        Select Case VarName

            ' Every Case below follows the same steps: skip the field if it is Nothing or empty,
            ' upper-case its first character, then append the remainder unchanged. Nothing else on
            ' the user is read or written.
            Case "givenName"
                ' Exit Select leaves the block and goes straight to the final Return. Without this
                ' guard, Substring(0, 1) on an empty string would throw
                ' ArgumentOutOfRangeException and a Nothing value would throw
                ' NullReferenceException.
                If String.IsNullOrEmpty(cUser.givenName) Then Exit Select
                ' Worked example: 'anna' gives Substring(0, 1) = 'a', upper-cased to 'A', plus
                ' Substring(1) = 'nna', so the field becomes 'Anna'. A single letter 'x' becomes
                ' 'X', because Substring(1) on a string of length 1 returns an empty string. After
                ' the guard the length is at least 1, so the IIf test holds; IIf evaluates both of
                ' its branches in any case.
                cUser.givenName = cUser.givenName.Substring(0, 1).ToUpper + (IIf(cUser.givenName.Length >= 1, cUser.givenName.Substring(1), String.Empty))


            ' The label 'firstchargivenName' differs in case from the property firstchargivenname.
            ' That works because VB identifiers ignore case, but the label text itself is still
            ' matched as written here.
            Case "firstchargivenName"
                If String.IsNullOrEmpty(cUser.firstchargivenname) Then Exit Select
                ' Only the first character is affected, so a value that already starts in upper
                ' case is written back unchanged.
                cUser.firstchargivenname = cUser.firstchargivenname.Substring(0, 1).ToUpper + (IIf(cUser.firstchargivenname.Length >= 1, cUser.firstchargivenname.Substring(1), String.Empty))


            Case "initials"
                If String.IsNullOrEmpty(cUser.initials) Then Exit Select
                cUser.initials = cUser.initials.Substring(0, 1).ToUpper + (IIf(cUser.initials.Length >= 1, cUser.initials.Substring(1), String.Empty))


            Case "middleName"
                If String.IsNullOrEmpty(cUser.middleName) Then Exit Select
                cUser.middleName = cUser.middleName.Substring(0, 1).ToUpper + (IIf(cUser.middleName.Length >= 1, cUser.middleName.Substring(1), String.Empty))


            Case "division"
                If String.IsNullOrEmpty(cUser.division) Then Exit Select
                cUser.division = cUser.division.Substring(0, 1).ToUpper + (IIf(cUser.division.Length >= 1, cUser.division.Substring(1), String.Empty))


            Case "sn"
                If String.IsNullOrEmpty(cUser.sn) Then Exit Select
                cUser.sn = cUser.sn.Substring(0, 1).ToUpper + (IIf(cUser.sn.Length >= 1, cUser.sn.Substring(1), String.Empty))


            Case "displayName"
                If String.IsNullOrEmpty(cUser.DisplayName) Then Exit Select
                ' Letters after the first keep their case: lower-case ones are not raised and
                ' upper-case ones are not lowered, so 'jOHN' becomes 'JOHN', not 'John'.
                cUser.DisplayName = cUser.DisplayName.Substring(0, 1).ToUpper + (IIf(cUser.DisplayName.Length >= 1, cUser.DisplayName.Substring(1), String.Empty))


            Case "description"
                If String.IsNullOrEmpty(cUser.Description) Then Exit Select
                cUser.Description = cUser.Description.Substring(0, 1).ToUpper + (IIf(cUser.Description.Length >= 1, cUser.Description.Substring(1), String.Empty))


            Case "PhysicalDeliveryOfficeName"
                If String.IsNullOrEmpty(cUser.PhysicalDeliveryOfficeName) Then Exit Select
                cUser.PhysicalDeliveryOfficeName = cUser.PhysicalDeliveryOfficeName.Substring(0, 1).ToUpper + (IIf(cUser.PhysicalDeliveryOfficeName.Length >= 1, cUser.PhysicalDeliveryOfficeName.Substring(1), String.Empty))


            Case "telephoneNumber"
                If String.IsNullOrEmpty(cUser.TelephoneNumber) Then Exit Select
                ' A value whose first character has no case mapping, such as a digit, a plus sign
                ' or a space, is written back identical. ' bob' stays ' bob' because the leading
                ' space is the character that gets upper-cased.
                cUser.TelephoneNumber = cUser.TelephoneNumber.Substring(0, 1).ToUpper + (IIf(cUser.TelephoneNumber.Length >= 1, cUser.TelephoneNumber.Substring(1), String.Empty))


            Case "otherTelephone"
                If String.IsNullOrEmpty(cUser.otherTelephone) Then Exit Select
                cUser.otherTelephone = cUser.otherTelephone.Substring(0, 1).ToUpper + (IIf(cUser.otherTelephone.Length >= 1, cUser.otherTelephone.Substring(1), String.Empty))


            Case "mail"
                If String.IsNullOrEmpty(cUser.Mail) Then Exit Select
                ' Only the first character of the whole value changes, so for a mail value only
                ' its initial letter is raised and everything after it, including the part after
                ' any '@', keeps its case.
                cUser.Mail = cUser.Mail.Substring(0, 1).ToUpper + (IIf(cUser.Mail.Length >= 1, cUser.Mail.Substring(1), String.Empty))


            Case "mailNickname"
                If String.IsNullOrEmpty(cUser.MailNickName) Then Exit Select
                cUser.MailNickName = cUser.MailNickName.Substring(0, 1).ToUpper + (IIf(cUser.MailNickName.Length >= 1, cUser.MailNickName.Substring(1), String.Empty))


            Case "wWWHomepage"
                If String.IsNullOrEmpty(cUser.wWWHomepage) Then Exit Select
                ' ToUpper without arguments uses the current culture, so the result for some
                ' letters, such as 'i', can differ between machines with different regional
                ' settings.
                cUser.wWWHomepage = cUser.wWWHomepage.Substring(0, 1).ToUpper + (IIf(cUser.wWWHomepage.Length >= 1, cUser.wWWHomepage.Substring(1), String.Empty))


            Case "url"
                If String.IsNullOrEmpty(cUser.url) Then Exit Select
                cUser.url = cUser.url.Substring(0, 1).ToUpper + (IIf(cUser.url.Length >= 1, cUser.url.Substring(1), String.Empty))


            Case "streetAdress"
                If String.IsNullOrEmpty(cUser.streetAdress) Then Exit Select
                ' The label 'streetAdress' must be passed exactly as spelled here; any other
                ' spelling matches no case and leaves the user unchanged.
                cUser.streetAdress = cUser.streetAdress.Substring(0, 1).ToUpper + (IIf(cUser.streetAdress.Length >= 1, cUser.streetAdress.Substring(1), String.Empty))


            Case "postOfficeBox"
                If String.IsNullOrEmpty(cUser.postOfficeBox) Then Exit Select
                cUser.postOfficeBox = cUser.postOfficeBox.Substring(0, 1).ToUpper + (IIf(cUser.postOfficeBox.Length >= 1, cUser.postOfficeBox.Substring(1), String.Empty))


            Case "l"
                If String.IsNullOrEmpty(cUser.l) Then Exit Select
                cUser.l = cUser.l.Substring(0, 1).ToUpper + (IIf(cUser.l.Length >= 1, cUser.l.Substring(1), String.Empty))


            Case "st"
                If String.IsNullOrEmpty(cUser.st) Then Exit Select
                cUser.st = cUser.st.Substring(0, 1).ToUpper + (IIf(cUser.st.Length >= 1, cUser.st.Substring(1), String.Empty))


            Case "postalCode"
                If String.IsNullOrEmpty(cUser.postalCode) Then Exit Select
                cUser.postalCode = cUser.postalCode.Substring(0, 1).ToUpper + (IIf(cUser.postalCode.Length >= 1, cUser.postalCode.Substring(1), String.Empty))


            ' The labels 'c' and 'CO' are separate cases bound to the separate properties C and
            ' CO. Under a case-sensitive comparison, 'C' or 'co' match neither of them.
            Case "c"
                If String.IsNullOrEmpty(cUser.C) Then Exit Select
                cUser.C = cUser.C.Substring(0, 1).ToUpper + (IIf(cUser.C.Length >= 1, cUser.C.Substring(1), String.Empty))


            Case "CO"
                If String.IsNullOrEmpty(cUser.CO) Then Exit Select
                cUser.CO = cUser.CO.Substring(0, 1).ToUpper + (IIf(cUser.CO.Length >= 1, cUser.CO.Substring(1), String.Empty))


            Case "UserPrincipalName"
                If String.IsNullOrEmpty(cUser.UserPrincipalName) Then Exit Select
                ' For values built from parts joined by separators, only the first character of
                ' the whole string is raised, not the start of each part.
                cUser.UserPrincipalName = cUser.UserPrincipalName.Substring(0, 1).ToUpper + (IIf(cUser.UserPrincipalName.Length >= 1, cUser.UserPrincipalName.Substring(1), String.Empty))


            Case "sAMAccountName"
                If String.IsNullOrEmpty(cUser.sAMAccountName) Then Exit Select
                cUser.sAMAccountName = cUser.sAMAccountName.Substring(0, 1).ToUpper + (IIf(cUser.sAMAccountName.Length >= 1, cUser.sAMAccountName.Substring(1), String.Empty))


            Case "logonWorkstations"
                If String.IsNullOrEmpty(cUser.logonWorkstations) Then Exit Select
                cUser.logonWorkstations = cUser.logonWorkstations.Substring(0, 1).ToUpper + (IIf(cUser.logonWorkstations.Length >= 1, cUser.logonWorkstations.Substring(1), String.Empty))


            Case "profilePath"
                If String.IsNullOrEmpty(cUser.profilePath) Then Exit Select
                ' Path values follow the same rule: a leading drive letter such as 'c' becomes
                ' 'C', and the rest of the path is left as it is.
                cUser.profilePath = cUser.profilePath.Substring(0, 1).ToUpper + (IIf(cUser.profilePath.Length >= 1, cUser.profilePath.Substring(1), String.Empty))


            Case "scriptPath"
                If String.IsNullOrEmpty(cUser.scriptPath) Then Exit Select
                cUser.scriptPath = cUser.scriptPath.Substring(0, 1).ToUpper + (IIf(cUser.scriptPath.Length >= 1, cUser.scriptPath.Substring(1), String.Empty))


            Case "homeDirectory"
                If String.IsNullOrEmpty(cUser.homeDirectory) Then Exit Select
                cUser.homeDirectory = cUser.homeDirectory.Substring(0, 1).ToUpper + (IIf(cUser.homeDirectory.Length >= 1, cUser.homeDirectory.Substring(1), String.Empty))


            Case "homeDrive"
                If String.IsNullOrEmpty(cUser.homeDrive) Then Exit Select
                cUser.homeDrive = cUser.homeDrive.Substring(0, 1).ToUpper + (IIf(cUser.homeDrive.Length >= 1, cUser.homeDrive.Substring(1), String.Empty))


            Case "homePhone"
                If String.IsNullOrEmpty(cUser.homePhone) Then Exit Select
                cUser.homePhone = cUser.homePhone.Substring(0, 1).ToUpper + (IIf(cUser.homePhone.Length >= 1, cUser.homePhone.Substring(1), String.Empty))


            Case "otherHomePhone"
                If String.IsNullOrEmpty(cUser.otherHomePhone) Then Exit Select
                cUser.otherHomePhone = cUser.otherHomePhone.Substring(0, 1).ToUpper + (IIf(cUser.otherHomePhone.Length >= 1, cUser.otherHomePhone.Substring(1), String.Empty))


            Case "pager"
                If String.IsNullOrEmpty(cUser.pager) Then Exit Select
                cUser.pager = cUser.pager.Substring(0, 1).ToUpper + (IIf(cUser.pager.Length >= 1, cUser.pager.Substring(1), String.Empty))


            Case "otherPager"
                If String.IsNullOrEmpty(cUser.otherPager) Then Exit Select
                cUser.otherPager = cUser.otherPager.Substring(0, 1).ToUpper + (IIf(cUser.otherPager.Length >= 1, cUser.otherPager.Substring(1), String.Empty))


            Case "mobile"
                If String.IsNullOrEmpty(cUser.mobile) Then Exit Select
                cUser.mobile = cUser.mobile.Substring(0, 1).ToUpper + (IIf(cUser.mobile.Length >= 1, cUser.mobile.Substring(1), String.Empty))


            Case "otherMobile"
                If String.IsNullOrEmpty(cUser.otherMobile) Then Exit Select
                cUser.otherMobile = cUser.otherMobile.Substring(0, 1).ToUpper + (IIf(cUser.otherMobile.Length >= 1, cUser.otherMobile.Substring(1), String.Empty))


            Case "facsimileTelephoneNumber"
                If String.IsNullOrEmpty(cUser.FacsimileTelephoneNumber) Then Exit Select
                cUser.FacsimileTelephoneNumber = cUser.FacsimileTelephoneNumber.Substring(0, 1).ToUpper + (IIf(cUser.FacsimileTelephoneNumber.Length >= 1, cUser.FacsimileTelephoneNumber.Substring(1), String.Empty))


            Case "otherFacsimileTelephoneNumber"
                If String.IsNullOrEmpty(cUser.otherFacsimileTelephoneNumber) Then Exit Select
                cUser.otherFacsimileTelephoneNumber = cUser.otherFacsimileTelephoneNumber.Substring(0, 1).ToUpper + (IIf(cUser.otherFacsimileTelephoneNumber.Length >= 1, cUser.otherFacsimileTelephoneNumber.Substring(1), String.Empty))


            Case "ipPhone"
                If String.IsNullOrEmpty(cUser.ipPhone) Then Exit Select
                cUser.ipPhone = cUser.ipPhone.Substring(0, 1).ToUpper + (IIf(cUser.ipPhone.Length >= 1, cUser.ipPhone.Substring(1), String.Empty))


            Case "otherIpPhone"
                If String.IsNullOrEmpty(cUser.otherIpPhone) Then Exit Select
                cUser.otherIpPhone = cUser.otherIpPhone.Substring(0, 1).ToUpper + (IIf(cUser.otherIpPhone.Length >= 1, cUser.otherIpPhone.Substring(1), String.Empty))


            Case "info"
                If String.IsNullOrEmpty(cUser.info) Then Exit Select
                ' The 'info' label works on the info property itself; the numbered labels 'info00'
                ' to 'info09' further down address InfoArr instead.
                cUser.info = cUser.info.Substring(0, 1).ToUpper + (IIf(cUser.info.Length >= 1, cUser.info.Substring(1), String.Empty))


            Case "title"
                If String.IsNullOrEmpty(cUser.title) Then Exit Select
                cUser.title = cUser.title.Substring(0, 1).ToUpper + (IIf(cUser.title.Length >= 1, cUser.title.Substring(1), String.Empty))


            Case "preferredLanguage"
                If String.IsNullOrEmpty(cUser.preferredLanguage) Then Exit Select
                ' A language value such as 'de-DE' becomes 'De-DE'; only the first letter changes,
                ' and the region part after the hyphen keeps its case.
                cUser.preferredLanguage = cUser.preferredLanguage.Substring(0, 1).ToUpper + (IIf(cUser.preferredLanguage.Length >= 1, cUser.preferredLanguage.Substring(1), String.Empty))


            Case "department"
                If String.IsNullOrEmpty(cUser.department) Then Exit Select
                cUser.department = cUser.department.Substring(0, 1).ToUpper + (IIf(cUser.department.Length >= 1, cUser.department.Substring(1), String.Empty))


            Case "departmentNumber"
                If String.IsNullOrEmpty(cUser.departmentNumber) Then Exit Select
                cUser.departmentNumber = cUser.departmentNumber.Substring(0, 1).ToUpper + (IIf(cUser.departmentNumber.Length >= 1, cUser.departmentNumber.Substring(1), String.Empty))


            Case "msExchHomeServerName"
                If String.IsNullOrEmpty(cUser.msExchHomeServerName) Then Exit Select
                ' Names are found only by exact label. A new attribute needs its own Case here;
                ' without one, calls for it leave the user unchanged.
                cUser.msExchHomeServerName = cUser.msExchHomeServerName.Substring(0, 1).ToUpper + (IIf(cUser.msExchHomeServerName.Length >= 1, cUser.msExchHomeServerName.Substring(1), String.Empty))


            Case "company"
                If String.IsNullOrEmpty(cUser.company) Then Exit Select
                cUser.company = cUser.company.Substring(0, 1).ToUpper + (IIf(cUser.company.Length >= 1, cUser.company.Substring(1), String.Empty))


            Case "manager"
                If String.IsNullOrEmpty(cUser.manager) Then Exit Select
                cUser.manager = cUser.manager.Substring(0, 1).ToUpper + (IIf(cUser.manager.Length >= 1, cUser.manager.Substring(1), String.Empty))


            Case "cn"
                If String.IsNullOrEmpty(cUser.cn) Then Exit Select
                cUser.cn = cUser.cn.Substring(0, 1).ToUpper + (IIf(cUser.cn.Length >= 1, cUser.cn.Substring(1), String.Empty))


            Case "distinguishedName"
                If String.IsNullOrEmpty(cUser.DistinguishedName) Then Exit Select
                ' A distinguished name such as 'cn=Users' becomes 'Cn=Users'; only the first
                ' letter of the first component is touched.
                cUser.DistinguishedName = cUser.DistinguishedName.Substring(0, 1).ToUpper + (IIf(cUser.DistinguishedName.Length >= 1, cUser.DistinguishedName.Substring(1), String.Empty))


            Case "employeeType"
                If String.IsNullOrEmpty(cUser.employeeType) Then Exit Select
                cUser.employeeType = cUser.employeeType.Substring(0, 1).ToUpper + (IIf(cUser.employeeType.Length >= 1, cUser.employeeType.Substring(1), String.Empty))


            Case "msExchAssistantName"
                If String.IsNullOrEmpty(cUser.msExchAssistantName) Then Exit Select
                cUser.msExchAssistantName = cUser.msExchAssistantName.Substring(0, 1).ToUpper + (IIf(cUser.msExchAssistantName.Length >= 1, cUser.msExchAssistantName.Substring(1), String.Empty))


            Case "personalTitle"
                If String.IsNullOrEmpty(cUser.personalTitle) Then Exit Select
                cUser.personalTitle = cUser.personalTitle.Substring(0, 1).ToUpper + (IIf(cUser.personalTitle.Length >= 1, cUser.personalTitle.Substring(1), String.Empty))


            Case "extensionName"
                If String.IsNullOrEmpty(cUser.extensionName) Then Exit Select
                cUser.extensionName = cUser.extensionName.Substring(0, 1).ToUpper + (IIf(cUser.extensionName.Length >= 1, cUser.extensionName.Substring(1), String.Empty))


            ' From here the labels map to array slots: 'info00' to 'info09' address InfoArr(0)
            ' through InfoArr(9), one slot per label.
            Case "info00"
                ' IsNullOrEmpty guards the element, not the array. If InfoArr is Nothing or has
                ' fewer slots than the index, the access throws before the guard can skip it.
                If String.IsNullOrEmpty(cUser.InfoArr(0)) Then Exit Select
                ' The same slot is read and then written, so only that array element is replaced
                ' with the new string; the other slots are not read.
                cUser.InfoArr(0) = cUser.InfoArr(0).Substring(0, 1).ToUpper + (IIf(cUser.InfoArr(0).Length >= 1, cUser.InfoArr(0).Substring(1), String.Empty))


            Case "info01"
                If String.IsNullOrEmpty(cUser.InfoArr(1)) Then Exit Select
                cUser.InfoArr(1) = cUser.InfoArr(1).Substring(0, 1).ToUpper + (IIf(cUser.InfoArr(1).Length >= 1, cUser.InfoArr(1).Substring(1), String.Empty))


            Case "info02"
                If String.IsNullOrEmpty(cUser.InfoArr(2)) Then Exit Select
                cUser.InfoArr(2) = cUser.InfoArr(2).Substring(0, 1).ToUpper + (IIf(cUser.InfoArr(2).Length >= 1, cUser.InfoArr(2).Substring(1), String.Empty))


            Case "info03"
                If String.IsNullOrEmpty(cUser.InfoArr(3)) Then Exit Select
                cUser.InfoArr(3) = cUser.InfoArr(3).Substring(0, 1).ToUpper + (IIf(cUser.InfoArr(3).Length >= 1, cUser.InfoArr(3).Substring(1), String.Empty))


            Case "info04"
                If String.IsNullOrEmpty(cUser.InfoArr(4)) Then Exit Select
                cUser.InfoArr(4) = cUser.InfoArr(4).Substring(0, 1).ToUpper + (IIf(cUser.InfoArr(4).Length >= 1, cUser.InfoArr(4).Substring(1), String.Empty))


            Case "info05"
                If String.IsNullOrEmpty(cUser.InfoArr(5)) Then Exit Select
                cUser.InfoArr(5) = cUser.InfoArr(5).Substring(0, 1).ToUpper + (IIf(cUser.InfoArr(5).Length >= 1, cUser.InfoArr(5).Substring(1), String.Empty))


            Case "info06"
                If String.IsNullOrEmpty(cUser.InfoArr(6)) Then Exit Select
                cUser.InfoArr(6) = cUser.InfoArr(6).Substring(0, 1).ToUpper + (IIf(cUser.InfoArr(6).Length >= 1, cUser.InfoArr(6).Substring(1), String.Empty))


            Case "info07"
                If String.IsNullOrEmpty(cUser.InfoArr(7)) Then Exit Select
                cUser.InfoArr(7) = cUser.InfoArr(7).Substring(0, 1).ToUpper + (IIf(cUser.InfoArr(7).Length >= 1, cUser.InfoArr(7).Substring(1), String.Empty))


            Case "info08"
                If String.IsNullOrEmpty(cUser.InfoArr(8)) Then Exit Select
                cUser.InfoArr(8) = cUser.InfoArr(8).Substring(0, 1).ToUpper + (IIf(cUser.InfoArr(8).Length >= 1, cUser.InfoArr(8).Substring(1), String.Empty))


            Case "info09"
                If String.IsNullOrEmpty(cUser.InfoArr(9)) Then Exit Select
                ' InfoArr(9) is the highest InfoArr slot any label reaches.
                cUser.InfoArr(9) = cUser.InfoArr(9).Substring(0, 1).ToUpper + (IIf(cUser.InfoArr(9).Length >= 1, cUser.InfoArr(9).Substring(1), String.Empty))


            ' The 'xDataN' labels map directly to xData(N) for N from 1 to 15, so xData(0) is
            ' never reached by this method.
            Case "xData1"
                ' As with InfoArr, the guard checks only the element, so xData must exist and have
                ' at least as many slots as the index used.
                If String.IsNullOrEmpty(cUser.xData(1)) Then Exit Select
                cUser.xData(1) = cUser.xData(1).Substring(0, 1).ToUpper + (IIf(cUser.xData(1).Length >= 1, cUser.xData(1).Substring(1), String.Empty))


            Case "xData2"
                If String.IsNullOrEmpty(cUser.xData(2)) Then Exit Select
                cUser.xData(2) = cUser.xData(2).Substring(0, 1).ToUpper + (IIf(cUser.xData(2).Length >= 1, cUser.xData(2).Substring(1), String.Empty))


            Case "xData3"
                If String.IsNullOrEmpty(cUser.xData(3)) Then Exit Select
                cUser.xData(3) = cUser.xData(3).Substring(0, 1).ToUpper + (IIf(cUser.xData(3).Length >= 1, cUser.xData(3).Substring(1), String.Empty))


            Case "xData4"
                If String.IsNullOrEmpty(cUser.xData(4)) Then Exit Select
                cUser.xData(4) = cUser.xData(4).Substring(0, 1).ToUpper + (IIf(cUser.xData(4).Length >= 1, cUser.xData(4).Substring(1), String.Empty))


            Case "xData5"
                If String.IsNullOrEmpty(cUser.xData(5)) Then Exit Select
                cUser.xData(5) = cUser.xData(5).Substring(0, 1).ToUpper + (IIf(cUser.xData(5).Length >= 1, cUser.xData(5).Substring(1), String.Empty))


            Case "xData6"
                If String.IsNullOrEmpty(cUser.xData(6)) Then Exit Select
                cUser.xData(6) = cUser.xData(6).Substring(0, 1).ToUpper + (IIf(cUser.xData(6).Length >= 1, cUser.xData(6).Substring(1), String.Empty))


            Case "xData7"
                If String.IsNullOrEmpty(cUser.xData(7)) Then Exit Select
                cUser.xData(7) = cUser.xData(7).Substring(0, 1).ToUpper + (IIf(cUser.xData(7).Length >= 1, cUser.xData(7).Substring(1), String.Empty))


            Case "xData8"
                If String.IsNullOrEmpty(cUser.xData(8)) Then Exit Select
                cUser.xData(8) = cUser.xData(8).Substring(0, 1).ToUpper + (IIf(cUser.xData(8).Length >= 1, cUser.xData(8).Substring(1), String.Empty))


            Case "xData9"
                If String.IsNullOrEmpty(cUser.xData(9)) Then Exit Select
                cUser.xData(9) = cUser.xData(9).Substring(0, 1).ToUpper + (IIf(cUser.xData(9).Length >= 1, cUser.xData(9).Substring(1), String.Empty))


            ' 'xData10' and 'xData1' are different strings, so they never match each other's
            ' labels; Select Case also stops at the first matching label.
            Case "xData10"
                If String.IsNullOrEmpty(cUser.xData(10)) Then Exit Select
                cUser.xData(10) = cUser.xData(10).Substring(0, 1).ToUpper + (IIf(cUser.xData(10).Length >= 1, cUser.xData(10).Substring(1), String.Empty))


            Case "xData11"
                If String.IsNullOrEmpty(cUser.xData(11)) Then Exit Select
                cUser.xData(11) = cUser.xData(11).Substring(0, 1).ToUpper + (IIf(cUser.xData(11).Length >= 1, cUser.xData(11).Substring(1), String.Empty))


            Case "xData12"
                If String.IsNullOrEmpty(cUser.xData(12)) Then Exit Select
                cUser.xData(12) = cUser.xData(12).Substring(0, 1).ToUpper + (IIf(cUser.xData(12).Length >= 1, cUser.xData(12).Substring(1), String.Empty))


            Case "xData13"
                If String.IsNullOrEmpty(cUser.xData(13)) Then Exit Select
                cUser.xData(13) = cUser.xData(13).Substring(0, 1).ToUpper + (IIf(cUser.xData(13).Length >= 1, cUser.xData(13).Substring(1), String.Empty))


            Case "xData14"
                If String.IsNullOrEmpty(cUser.xData(14)) Then Exit Select
                cUser.xData(14) = cUser.xData(14).Substring(0, 1).ToUpper + (IIf(cUser.xData(14).Length >= 1, cUser.xData(14).Substring(1), String.Empty))


            Case "xData15"
                If String.IsNullOrEmpty(cUser.xData(15)) Then Exit Select
                ' xData(15) is the last slot handled. A label such as 'xData16' matches nothing,
                ' and the user passes through unchanged.
                cUser.xData(15) = cUser.xData(15).Substring(0, 1).ToUpper + (IIf(cUser.xData(15).Length >= 1, cUser.xData(15).Substring(1), String.Empty))

        End Select

        ' Every path ends here: unmatched names, skipped empty fields and changed fields all
        ' return cUser. A Nothing cUser with an unmatched name is returned as Nothing; with a
        ' matched name, the guard's property access throws first and this line is not reached.
        Return cUser

    End Function

End Class
