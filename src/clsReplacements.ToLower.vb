Imports galnetix.OofUser
Imports galnetix.modDtb
Imports SautinSoft

Partial Public Class clsReplacements

    ''' <summary>
    ''' The explicit values 0, 1 and 2 fix each format's integer form, so reordering the members
    ''' would not change the numbers that code stores or compares.
    ''' </summary>
    Public Enum myFormat
        htm = 0
        rtf = 1
        txt = 2
    End Enum

    ''' <summary>
    ''' Lowercases exactly one member of cUser, chosen by matching VarName against the case labels
    ''' below. The new value is written back into cUser, and that same cUser is returned, so callers
    ''' should take the return value. If VarName matches no label, nothing changes and cUser comes
    ''' back as it arrived. If the chosen member holds Nothing, the call to ToLower on it throws.
    ''' ToLower with no arguments follows the current culture, so results for some letters can
    ''' differ between machines.
    ''' </summary>
    Private Shared Function ReplaceValueToLower(VarName As String, cUser As OofUser) As OofUser
        Select Case VarName
            ' For example, VarName "givenName" with givenName "Anna Maria" leaves givenName as
            ' "anna maria".
            Case "givenName"
                cUser.givenName = cUser.givenName.ToLower
            ' The label spelling "firstchargivenName" differs in case from the member
            ' firstchargivenname, and only the label text decides the match.
            Case "firstchargivenName"
                cUser.firstchargivenname = cUser.firstchargivenname.ToLower
            Case "initials"
                cUser.initials = cUser.initials.ToLower
            Case "middleName"
                cUser.middleName = cUser.middleName.ToLower
            Case "division"
                cUser.division = cUser.division.ToLower
            Case "sn"
                cUser.sn = cUser.sn.ToLower
            Case "displayName"
                cUser.DisplayName = cUser.DisplayName.ToLower
            Case "description"
                cUser.Description = cUser.Description.ToLower
            Case "PhysicalDeliveryOfficeName"
                cUser.PhysicalDeliveryOfficeName = cUser.PhysicalDeliveryOfficeName.ToLower
            Case "telephoneNumber"
                cUser.TelephoneNumber = cUser.TelephoneNumber.ToLower
            Case "otherTelephone"
                cUser.otherTelephone = cUser.otherTelephone.ToLower
            Case "mail"
                cUser.Mail = cUser.Mail.ToLower
            Case "mailNickname"
                cUser.MailNickName = cUser.MailNickName.ToLower
            Case "wWWHomepage"
                cUser.wWWHomepage = cUser.wWWHomepage.ToLower
            Case "url"
                cUser.url = cUser.url.ToLower
            ' The label "streetAdress" must be passed spelled exactly like this to reach the
            ' streetAdress member.
            Case "streetAdress"
                cUser.streetAdress = cUser.streetAdress.ToLower
            Case "postOfficeBox"
                cUser.postOfficeBox = cUser.postOfficeBox.ToLower
            ' Single-letter and two-letter attribute names such as "l", "st" and "c" match only as
            ' whole labels, never as prefixes of longer names.
            Case "l"
                cUser.l = cUser.l.ToLower
            Case "st"
                cUser.st = cUser.st.ToLower
            Case "postalCode"
                cUser.postalCode = cUser.postalCode.ToLower
            ' The lowercase label "c" updates the member C.
            Case "c"
                cUser.C = cUser.C.ToLower
            ' "CO" is its own case label and updates the CO member, separately from "c" above.
            Case "CO"
                cUser.CO = cUser.CO.ToLower
            Case "UserPrincipalName"
                cUser.UserPrincipalName = cUser.UserPrincipalName.ToLower
            Case "sAMAccountName"
                cUser.sAMAccountName = cUser.sAMAccountName.ToLower
            Case "logonWorkstations"
                cUser.logonWorkstations = cUser.logonWorkstations.ToLower
            Case "profilePath"
                cUser.profilePath = cUser.profilePath.ToLower
            Case "scriptPath"
                cUser.scriptPath = cUser.scriptPath.ToLower
            Case "homeDirectory"
                cUser.homeDirectory = cUser.homeDirectory.ToLower
            Case "homeDrive"
                cUser.homeDrive = cUser.homeDrive.ToLower
            Case "homePhone"
                cUser.homePhone = cUser.homePhone.ToLower
            Case "otherHomePhone"
                cUser.otherHomePhone = cUser.otherHomePhone.ToLower
            Case "pager"
                cUser.pager = cUser.pager.ToLower
            Case "otherPager"
                cUser.otherPager = cUser.otherPager.ToLower
            Case "mobile"
                cUser.mobile = cUser.mobile.ToLower
            Case "otherMobile"
                cUser.otherMobile = cUser.otherMobile.ToLower
            Case "facsimileTelephoneNumber"
                cUser.FacsimileTelephoneNumber = cUser.FacsimileTelephoneNumber.ToLower
            Case "otherFacsimileTelephoneNumber"
                cUser.otherFacsimileTelephoneNumber = cUser.otherFacsimileTelephoneNumber.ToLower
            Case "ipPhone"
                cUser.ipPhone = cUser.ipPhone.ToLower
            Case "otherIpPhone"
                cUser.otherIpPhone = cUser.otherIpPhone.ToLower
            Case "info"
                cUser.info = cUser.info.ToLower
            Case "title"
                cUser.title = cUser.title.ToLower
            Case "preferredLanguage"
                cUser.preferredLanguage = cUser.preferredLanguage.ToLower
            Case "department"
                cUser.department = cUser.department.ToLower
            Case "departmentNumber"
                cUser.departmentNumber = cUser.departmentNumber.ToLower
            ' Server and distinguished names are lowered as whole strings, including every
            ' separator and component they contain.
            Case "msExchHomeServerName"
                cUser.msExchHomeServerName = cUser.msExchHomeServerName.ToLower
            Case "company"
                cUser.company = cUser.company.ToLower
            Case "manager"
                cUser.manager = cUser.manager.ToLower
            Case "cn"
                cUser.cn = cUser.cn.ToLower
            Case "distinguishedName"
                cUser.DistinguishedName = cUser.DistinguishedName.ToLower
            Case "employeeType"
                cUser.employeeType = cUser.employeeType.ToLower
            Case "msExchAssistantName"
                cUser.msExchAssistantName = cUser.msExchAssistantName.ToLower
            Case "personalTitle"
                cUser.personalTitle = cUser.personalTitle.ToLower
            Case "extensionName"
                cUser.extensionName = cUser.extensionName.ToLower
            ' The two-digit suffix of "info00" through "info09" is the zero-based index into
            ' InfoArr, so "info03" lowers InfoArr(3). InfoArr must have an element at that index,
            ' or the access throws.
            Case "info00"
                cUser.InfoArr(0) = cUser.InfoArr(0).ToLower
            Case "info01"
                cUser.InfoArr(1) = cUser.InfoArr(1).ToLower
            Case "info02"
                cUser.InfoArr(2) = cUser.InfoArr(2).ToLower
            Case "info03"
                cUser.InfoArr(3) = cUser.InfoArr(3).ToLower
            Case "info04"
                cUser.InfoArr(4) = cUser.InfoArr(4).ToLower
            Case "info05"
                cUser.InfoArr(5) = cUser.InfoArr(5).ToLower
            Case "info06"
                cUser.InfoArr(6) = cUser.InfoArr(6).ToLower
            Case "info07"
                cUser.InfoArr(7) = cUser.InfoArr(7).ToLower
            Case "info08"
                cUser.InfoArr(8) = cUser.InfoArr(8).ToLower
            Case "info09"
                cUser.InfoArr(9) = cUser.InfoArr(9).ToLower
            ' The number after "xData" is used directly as the index, from 1 to 15, so "xData1"
            ' lowers xData(1). No label here reaches xData(0), and "xData15" needs the array to
            ' have an upper bound of at least 15.
            Case "xData1"
                cUser.xData(1) = cUser.xData(1).ToLower
            Case "xData2"
                cUser.xData(2) = cUser.xData(2).ToLower
            Case "xData3"
                cUser.xData(3) = cUser.xData(3).ToLower
            Case "xData4"
                cUser.xData(4) = cUser.xData(4).ToLower
            Case "xData5"
                cUser.xData(5) = cUser.xData(5).ToLower
            Case "xData6"
                cUser.xData(6) = cUser.xData(6).ToLower
            Case "xData7"
                cUser.xData(7) = cUser.xData(7).ToLower
            Case "xData8"
                cUser.xData(8) = cUser.xData(8).ToLower
            Case "xData9"
                cUser.xData(9) = cUser.xData(9).ToLower
            Case "xData10"
                cUser.xData(10) = cUser.xData(10).ToLower
            Case "xData11"
                cUser.xData(11) = cUser.xData(11).ToLower
            Case "xData12"
                cUser.xData(12) = cUser.xData(12).ToLower
            Case "xData13"
                cUser.xData(13) = cUser.xData(13).ToLower
            Case "xData14"
                cUser.xData(14) = cUser.xData(14).ToLower
            Case "xData15"
                cUser.xData(15) = cUser.xData(15).ToLower
        End Select
        ' Every path, whether matched or unmatched, reaches this single return of the same cUser.
        Return cUser
    End Function

End Class
