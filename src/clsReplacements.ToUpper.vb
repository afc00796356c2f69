' Upper-cases one attribute of an OofUser, chosen by an attribute-name string, for use by the rest
' of clsReplacements. ReplaceValueToUpper maps each recognised name to one property or array slot,
' replaces that value with its ToUpper form and hands the user back. Names that no Case matches
' leave the user untouched, so callers can pass any variable name without checking it first.
Imports System.Transactions
Imports Microsoft.Exchange.WebServices.Data
Imports Independentsoft.Webdav.Exchange
Imports System.Security.Claims
Imports Independentsoft.Exchange
Imports Microsoft.IdentityModel.JsonWebTokens
Imports Microsoft.IdentityModel.Tokens
Imports Microsoft.Graph
Imports Azure.Core
Imports System.DirectoryServices.AccountManagement
Imports System.Web

Partial Public Class clsReplacements

#Region "privat"

    ''' <summary>
    ''' Callers should use the returned OofUser, since the change is made on cUser and then
    ''' returned. Each selected value must already be set: calling ToUpper on a string that is
    ''' Nothing throws, and nothing here catches that exception. ToUpper without arguments follows
    ''' the current culture, so some letters, such as i, may be upper-cased differently from one
    ''' culture to another.
    ''' </summary>
    Private Shared Function ReplaceValueToUpper(VarName As String, cUser As OofUser) As OofUser

        ' With Option Compare at its default of Binary, matching against VarName is
        ' case-sensitive, so "GivenName" hits no Case and changes nothing. Select Case runs only
        ' the first matching branch, so at most one field changes per call.
        Select Case VarName
            Case "givenName"
                cUser.givenName = cUser.givenName.ToUpper

            Case "firstchargivenName"
                cUser.firstchargivenname = cUser.firstchargivenname.ToUpper

            Case "initials"
                cUser.initials = cUser.initials.ToUpper

            Case "middleName"
                cUser.middleName = cUser.middleName.ToUpper

            Case "division"
                cUser.division = cUser.division.ToUpper

            Case "sn"
                cUser.sn = cUser.sn.ToUpper

            Case "displayName"
                cUser.DisplayName = cUser.DisplayName.ToUpper

            Case "description"
                cUser.Description = cUser.Description.ToUpper

            Case "PhysicalDeliveryOfficeName"
                cUser.PhysicalDeliveryOfficeName = cUser.PhysicalDeliveryOfficeName.ToUpper

            Case "telephoneNumber"
                cUser.TelephoneNumber = cUser.TelephoneNumber.ToUpper

            Case "otherTelephone"
                cUser.otherTelephone = cUser.otherTelephone.ToUpper

            Case "mail"
                cUser.Mail = cUser.Mail.ToUpper

            Case "mailNickname"
                cUser.MailNickName = cUser.MailNickName.ToUpper

            Case "wWWHomepage"
                cUser.wWWHomepage = cUser.wWWHomepage.ToUpper

            Case "url"
                cUser.url = cUser.url.ToUpper

            Case "streetAdress"
                cUser.streetAdress = cUser.streetAdress.ToUpper

            Case "postOfficeBox"
                cUser.postOfficeBox = cUser.postOfficeBox.ToUpper

            Case "l"
                cUser.l = cUser.l.ToUpper

            Case "st"
                cUser.st = cUser.st.ToUpper

            Case "postalCode"
                cUser.postalCode = cUser.postalCode.ToUpper

            ' The label is lowercase "c", while "CO" just below is uppercase, so under
            ' case-sensitive matching they are separate keys. The property C is the same member as
            ' c to Visual Basic, whose identifiers ignore case.
            Case "c"
                cUser.C = cUser.C.ToUpper

            Case "CO"
                cUser.CO = cUser.CO.ToUpper

            Case "UserPrincipalName"
                cUser.UserPrincipalName = cUser.UserPrincipalName.ToUpper

            Case "sAMAccountName"
                cUser.sAMAccountName = cUser.sAMAccountName.ToUpper

            Case "logonWorkstations"
                cUser.logonWorkstations = cUser.logonWorkstations.ToUpper

            Case "profilePath"
                cUser.profilePath = cUser.profilePath.ToUpper

            Case "scriptPath"
                cUser.scriptPath = cUser.scriptPath.ToUpper

            Case "homeDirectory"
                cUser.homeDirectory = cUser.homeDirectory.ToUpper

            Case "homeDrive"
                cUser.homeDrive = cUser.homeDrive.ToUpper

            Case "homePhone"
                cUser.homePhone = cUser.homePhone.ToUpper

            Case "otherHomePhone"
                cUser.otherHomePhone = cUser.otherHomePhone.ToUpper

            Case "pager"
                cUser.pager = cUser.pager.ToUpper

            Case "otherPager"
                cUser.otherPager = cUser.otherPager.ToUpper

            Case "mobile"
                cUser.mobile = cUser.mobile.ToUpper

            Case "otherMobile"
                cUser.otherMobile = cUser.otherMobile.ToUpper

            Case "facsimileTelephoneNumber"
                cUser.FacsimileTelephoneNumber = cUser.FacsimileTelephoneNumber.ToUpper

            Case "otherFacsimileTelephoneNumber"
                cUser.otherFacsimileTelephoneNumber = cUser.otherFacsimileTelephoneNumber.ToUpper

            Case "ipPhone"
                cUser.ipPhone = cUser.ipPhone.ToUpper

            Case "otherIpPhone"
                cUser.otherIpPhone = cUser.otherIpPhone.ToUpper

            ' Plain "info" targets the info property, not InfoArr. The numbered info00 to info09
            ' names below address the array instead.
            Case "info"
                cUser.info = cUser.info.ToUpper

            Case "title"
                cUser.title = cUser.title.ToUpper

            Case "preferredLanguage"
                cUser.preferredLanguage = cUser.preferredLanguage.ToUpper

            Case "department"
                cUser.department = cUser.department.ToUpper

            Case "departmentNumber"
                cUser.departmentNumber = cUser.departmentNumber.ToUpper

            Case "msExchHomeServerName"
                cUser.msExchHomeServerName = cUser.msExchHomeServerName.ToUpper

            Case "company"
                cUser.company = cUser.company.ToUpper

            Case "manager"
                cUser.manager = cUser.manager.ToUpper

            Case "cn"
                cUser.cn = cUser.cn.ToUpper

            Case "distinguishedName"
                cUser.DistinguishedName = cUser.DistinguishedName.ToUpper

            Case "employeeType"
                cUser.employeeType = cUser.employeeType.ToUpper

            Case "msExchAssistantName"
                cUser.msExchAssistantName = cUser.msExchAssistantName.ToUpper

            Case "personalTitle"
                cUser.personalTitle = cUser.personalTitle.ToUpper

            Case "extensionName"
                cUser.extensionName = cUser.extensionName.ToUpper

            ' The two-digit suffix is the zero-based index into InfoArr, so "info03" upper-cases
            ' InfoArr(3). InfoArr must be long enough for the index named, or the access throws
            ' IndexOutOfRangeException.
            Case "info00"
                cUser.InfoArr(0) = cUser.InfoArr(0).ToUpper

            Case "info01"
                cUser.InfoArr(1) = cUser.InfoArr(1).ToUpper

            Case "info02"
                cUser.InfoArr(2) = cUser.InfoArr(2).ToUpper

            Case "info03"
                cUser.InfoArr(3) = cUser.InfoArr(3).ToUpper

            Case "info04"
                cUser.InfoArr(4) = cUser.InfoArr(4).ToUpper

            Case "info05"
                cUser.InfoArr(5) = cUser.InfoArr(5).ToUpper

            Case "info06"
                cUser.InfoArr(6) = cUser.InfoArr(6).ToUpper

            Case "info07"
                cUser.InfoArr(7) = cUser.InfoArr(7).ToUpper

            Case "info08"
                cUser.InfoArr(8) = cUser.InfoArr(8).ToUpper

            Case "info09"
                cUser.InfoArr(9) = cUser.InfoArr(9).ToUpper

            ' The xData names count from 1 rather than 0: "xData1" maps to xData(1) and "xData15"
            ' to xData(15). xData(0) is therefore never changed here, and the array needs an upper
            ' bound of at least 15 for the last names to work.
            Case "xData1"
                cUser.xData(1) = cUser.xData(1).ToUpper

            Case "xData2"
                cUser.xData(2) = cUser.xData(2).ToUpper

            Case "xData3"
                cUser.xData(3) = cUser.xData(3).ToUpper

            Case "xData4"
                cUser.xData(4) = cUser.xData(4).ToUpper

            Case "xData5"
                cUser.xData(5) = cUser.xData(5).ToUpper

            Case "xData6"
                cUser.xData(6) = cUser.xData(6).ToUpper

            Case "xData7"
                cUser.xData(7) = cUser.xData(7).ToUpper

            Case "xData8"
                cUser.xData(8) = cUser.xData(8).ToUpper

            Case "xData9"
                cUser.xData(9) = cUser.xData(9).ToUpper

            Case "xData10"
                cUser.xData(10) = cUser.xData(10).ToUpper

            Case "xData11"
                cUser.xData(11) = cUser.xData(11).ToUpper

            Case "xData12"
                cUser.xData(12) = cUser.xData(12).ToUpper

            Case "xData13"
                cUser.xData(13) = cUser.xData(13).ToUpper

            Case "xData14"
                cUser.xData(14) = cUser.xData(14).ToUpper

            Case "xData15"
                ' This is the highest slot reached by any name. A name such as "xData16" matches
                ' no Case and leaves the user unchanged rather than failing.
                cUser.xData(15) = cUser.xData(15).ToUpper

        End Select

        ' This line is reached for every VarName, matched or not. With no match, the user comes
        ' back exactly as it was passed in.
        Return cUser
    End Function


#End Region

End Class
