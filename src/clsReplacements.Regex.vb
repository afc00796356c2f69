Imports System
Imports System.ComponentModel
Imports System.Security.Cryptography
Imports System.Text
Imports galnetix.clsMDLAPIModels2.RecipientData
Imports galnetix.clsMDLHelper
Imports galnetix.clsMDLOOF
Imports galnetix.clsOOF2
Imports galnetix.clsOOFDiagMail
Imports galnetix.MdlFallBackPlugIn
Imports Newtonsoft.Json
Imports NLog
Imports SautinSoft
Imports Telerik.Web.UI
Imports Telerik.Web.UI.Upload

Partial Public Class clsReplacements

    ''' <summary>
    ''' Rewrites the one field named by VarName with Regex.Replace and returns the record. Every
    ''' non-overlapping match is replaced, and Replacement may use $1, ${name} and $$ for a literal
    ''' dollar. For example, Pattern "^(\d{3})(\d+)$" with Replacement "$1-$2" turns "5550100" into
    ''' "555-0100". Default options apply, so matching is case-sensitive unless the pattern itself
    ''' carries (?i).
    ''' </summary>
    Private Shared Function ReplacebyRegexInVariable(VarName As String, Pattern As String, Replacement As String, cUser As OofUser) As OofUser

        ' A null field value, a null Pattern or Replacement, or a pattern that fails to parse all
        ' throw here. The assignment runs only after Replace returns, so the targeted field keeps
        ' its old value on failure.
        Try
            ' Regex replace with Variable
            Select Case VarName

                ' VarName is compared with these literal labels, so the key must be spelled
                ' exactly as written, for example "c" for C, "CO" for CO and "streetAdress" for
                ' streetAdress. A key that matches no label changes nothing and logs nothing,
                ' because there is no Case Else.
                Case "givenName"
                    ' Static Regex.Replace parses Pattern on each call but can reuse a cached
                    ' parse of a recently seen pattern. No match timeout is passed, so the
                    ' process-wide default timeout applies.
                    cUser.givenName = System.Text.RegularExpressions.Regex.Replace(cUser.givenName, Pattern, Replacement)
                Case "firstchargivenName"
                    ' The key ends in a capital N, while the property is firstchargivenname. A
                    ' caller who passes the property spelling matches no Case.
                    cUser.firstchargivenname = System.Text.RegularExpressions.Regex.Replace(cUser.firstchargivenname, Pattern, Replacement)
                Case "initials"
                    ' Example: Pattern "^(\w)$" with Replacement "$1." turns "J" into "J.". It
                    ' leaves "JK" unchanged, because the anchors allow only a single character.
                    cUser.initials = System.Text.RegularExpressions.Regex.Replace(cUser.initials, Pattern, Replacement)
                Case "middleName"
                    ' An empty but non-null value can still be filled. Pattern "^$" with
                    ' Replacement "-" turns "" into "-", while a null value throws instead.
                    cUser.middleName = System.Text.RegularExpressions.Regex.Replace(cUser.middleName, Pattern, Replacement)
                Case "division"
                    cUser.division = System.Text.RegularExpressions.Regex.Replace(cUser.division, Pattern, Replacement)
                Case "sn"
                    ' Replacement text can insert only literal characters and group captures, so
                    ' this method cannot change letter case, for example to upper-case a surname.
                    cUser.sn = System.Text.RegularExpressions.Regex.Replace(cUser.sn, Pattern, Replacement)
                Case "displayName"
                    ' The key starts with a lowercase d, while the property is DisplayName. Only
                    ' the key spelling selects this branch.
                    cUser.DisplayName = System.Text.RegularExpressions.Regex.Replace(cUser.DisplayName, Pattern, Replacement)
                Case "description"
                    cUser.Description = System.Text.RegularExpressions.Regex.Replace(cUser.Description, Pattern, Replacement)
                Case "PhysicalDeliveryOfficeName"
                    ' Here the key starts with a capital P, unlike most keys in this Select, and
                    ' it must be passed that way.
                    cUser.PhysicalDeliveryOfficeName = System.Text.RegularExpressions.Regex.Replace(cUser.PhysicalDeliveryOfficeName, Pattern, Replacement)
                Case "telephoneNumber"
                    ' Example: Pattern "[^\d+]" with Replacement "" keeps only digits and plus
                    ' signs, so "+1 (555) 0100" becomes "+15550100".
                    cUser.TelephoneNumber = System.Text.RegularExpressions.Regex.Replace(cUser.TelephoneNumber, Pattern, Replacement)
                Case "otherTelephone"
                    ' The whole stored string is a single input, so ^ and $ anchor the start and
                    ' end of the entire value, not of any part of it.
                    cUser.otherTelephone = System.Text.RegularExpressions.Regex.Replace(cUser.otherTelephone, Pattern, Replacement)
                Case "mail"
                    ' In Pattern a dot matches any character. A literal dot, such as one in a
                    ' domain part, must be written as "\." or it also matches other characters.
                    cUser.Mail = System.Text.RegularExpressions.Regex.Replace(cUser.Mail, Pattern, Replacement)
                Case "mailNickname"
                    ' Example: Pattern "[^A-Za-z0-9]" with Replacement "" turns "sales-team 2"
                    ' into "salesteam2".
                    cUser.MailNickName = System.Text.RegularExpressions.Regex.Replace(cUser.MailNickName, Pattern, Replacement)
                Case "wWWHomepage"
                    ' The key "wWWHomepage" keeps its mixed capitals and must be passed exactly
                    ' so.
                    cUser.wWWHomepage = System.Text.RegularExpressions.Regex.Replace(cUser.wWWHomepage, Pattern, Replacement)
                Case "url"
                    cUser.url = System.Text.RegularExpressions.Regex.Replace(cUser.url, Pattern, Replacement)
                Case "streetAdress"
                    cUser.streetAdress = System.Text.RegularExpressions.Regex.Replace(cUser.streetAdress, Pattern, Replacement)
                Case "postOfficeBox"
                    ' A group number that Pattern does not define, such as "$3" when there are
                    ' only two groups, is copied into the result literally as "$3".
                    cUser.postOfficeBox = System.Text.RegularExpressions.Regex.Replace(cUser.postOfficeBox, Pattern, Replacement)
                Case "l"
                    cUser.l = System.Text.RegularExpressions.Regex.Replace(cUser.l, Pattern, Replacement)
                Case "st"
                    cUser.st = System.Text.RegularExpressions.Regex.Replace(cUser.st, Pattern, Replacement)
                Case "postalCode"
                    cUser.postalCode = System.Text.RegularExpressions.Regex.Replace(cUser.postalCode, Pattern, Replacement)
                Case "c"
                    cUser.C = System.Text.RegularExpressions.Regex.Replace(cUser.C, Pattern, Replacement)
                Case "CO"
                    cUser.CO = System.Text.RegularExpressions.Regex.Replace(cUser.CO, Pattern, Replacement)
                Case "UserPrincipalName"
                    ' This key starts with a capital U, matching the property name, unlike the
                    ' lower-case keys around it.
                    cUser.UserPrincipalName = System.Text.RegularExpressions.Regex.Replace(cUser.UserPrincipalName, Pattern, Replacement)
                Case "sAMAccountName"
                    ' Example: Pattern "\s" with Replacement "" turns "j doe" into "jdoe". Every
                    ' space is removed, because Replace does not stop after the first match.
                    cUser.sAMAccountName = System.Text.RegularExpressions.Regex.Replace(cUser.sAMAccountName, Pattern, Replacement)
                Case "logonWorkstations"
                    cUser.logonWorkstations = System.Text.RegularExpressions.Regex.Replace(cUser.logonWorkstations, Pattern, Replacement)
                Case "profilePath"
                    cUser.profilePath = System.Text.RegularExpressions.Regex.Replace(cUser.profilePath, Pattern, Replacement)
                Case "scriptPath"
                    ' To match one backslash in a path, Pattern needs "\\". In Replacement a
                    ' backslash is literal, and only $ has special meaning there.
                    cUser.scriptPath = System.Text.RegularExpressions.Regex.Replace(cUser.scriptPath, Pattern, Replacement)
                Case "homeDirectory"
                    cUser.homeDirectory = System.Text.RegularExpressions.Regex.Replace(cUser.homeDirectory, Pattern, Replacement)
                Case "homeDrive"
                    ' Example: Pattern "^([A-Z])$" with Replacement "$1:" turns "H" into "H:". A
                    ' lowercase "h" stays unchanged, because matching is case-sensitive.
                    cUser.homeDrive = System.Text.RegularExpressions.Regex.Replace(cUser.homeDrive, Pattern, Replacement)
                Case "homePhone"
                    cUser.homePhone = System.Text.RegularExpressions.Regex.Replace(cUser.homePhone, Pattern, Replacement)
                Case "otherHomePhone"
                    cUser.otherHomePhone = System.Text.RegularExpressions.Regex.Replace(cUser.otherHomePhone, Pattern, Replacement)
                Case "pager"
                    cUser.pager = System.Text.RegularExpressions.Regex.Replace(cUser.pager, Pattern, Replacement)
                Case "otherPager"
                    cUser.otherPager = System.Text.RegularExpressions.Regex.Replace(cUser.otherPager, Pattern, Replacement)
                Case "mobile"
                    cUser.mobile = System.Text.RegularExpressions.Regex.Replace(cUser.mobile, Pattern, Replacement)
                Case "otherMobile"
                    cUser.otherMobile = System.Text.RegularExpressions.Regex.Replace(cUser.otherMobile, Pattern, Replacement)
                Case "facsimileTelephoneNumber"
                    ' When a group reference is followed by a digit, write "${1}0". A bare "$10"
                    ' can be read as group 10 instead of group 1 followed by "0".
                    cUser.FacsimileTelephoneNumber = System.Text.RegularExpressions.Regex.Replace(cUser.FacsimileTelephoneNumber, Pattern, Replacement)
                Case "otherFacsimileTelephoneNumber"
                    cUser.otherFacsimileTelephoneNumber = System.Text.RegularExpressions.Regex.Replace(cUser.otherFacsimileTelephoneNumber, Pattern, Replacement)
                Case "ipPhone"
                    cUser.ipPhone = System.Text.RegularExpressions.Regex.Replace(cUser.ipPhone, Pattern, Replacement)
                Case "otherIpPhone"
                    cUser.otherIpPhone = System.Text.RegularExpressions.Regex.Replace(cUser.otherIpPhone, Pattern, Replacement)
                Case "info"
                    ' By default ^ and $ refer to the whole string, and "." does not match a line
                    ' break. Multi-line text therefore needs (?m) or (?s) inside the pattern to
                    ' work line by line.
                    cUser.info = System.Text.RegularExpressions.Regex.Replace(cUser.info, Pattern, Replacement)
                Case "title"
                    cUser.title = System.Text.RegularExpressions.Regex.Replace(cUser.title, Pattern, Replacement)
                Case "preferredLanguage"
                    cUser.preferredLanguage = System.Text.RegularExpressions.Regex.Replace(cUser.preferredLanguage, Pattern, Replacement)
                Case "department"
                    ' Example: Pattern "(?i)^it$" with Replacement "IT" turns "it", "It" and "iT"
                    ' into "IT". The inline (?i) flag is the only way to get case-insensitive
                    ' matching here.
                    cUser.department = System.Text.RegularExpressions.Regex.Replace(cUser.department, Pattern, Replacement)
                Case "departmentNumber"
                    cUser.departmentNumber = System.Text.RegularExpressions.Regex.Replace(cUser.departmentNumber, Pattern, Replacement)
                Case "msExchHomeServerName"
                    cUser.msExchHomeServerName = System.Text.RegularExpressions.Regex.Replace(cUser.msExchHomeServerName, Pattern, Replacement)
                Case "company"
                    cUser.company = System.Text.RegularExpressions.Regex.Replace(cUser.company, Pattern, Replacement)
                Case "manager"
                    ' When Pattern finds no match, Regex.Replace returns the input text. The
                    ' property is then reassigned its own value, and nothing visible changes.
                    cUser.manager = System.Text.RegularExpressions.Regex.Replace(cUser.manager, Pattern, Replacement)
                Case "cn"
                    cUser.cn = System.Text.RegularExpressions.Regex.Replace(cUser.cn, Pattern, Replacement)
                Case "distinguishedName"
                    ' The key starts with a lowercase d, while the property is DistinguishedName.
                    ' Example: Pattern "OU=Old," with Replacement "OU=New," rewrites every
                    ' occurrence in the path.
                    cUser.DistinguishedName = System.Text.RegularExpressions.Regex.Replace(cUser.DistinguishedName, Pattern, Replacement)
                Case "employeeType"
                    cUser.employeeType = System.Text.RegularExpressions.Regex.Replace(cUser.employeeType, Pattern, Replacement)
                Case "msExchAssistantName"
                    cUser.msExchAssistantName = System.Text.RegularExpressions.Regex.Replace(cUser.msExchAssistantName, Pattern, Replacement)
                Case "personalTitle"
                    ' Example: Pattern "\.$" with Replacement "" turns "Dr." into "Dr". Only a
                    ' final dot is removed, because of the anchor.
                    cUser.personalTitle = System.Text.RegularExpressions.Regex.Replace(cUser.personalTitle, Pattern, Replacement)
                Case "extensionName"
                    ' This is the last named-property case, and each one reads, replaces and
                    ' assigns the same property. Supporting a further field needs its own Case
                    ' with the exact key callers will send.
                    cUser.extensionName = System.Text.RegularExpressions.Regex.Replace(cUser.extensionName, Pattern, Replacement)
                ' The keys "info00" to "info09" use a two-digit suffix and address InfoArr(0) to
                ' InfoArr(9), counting from zero.
                Case "info00"
                    ' Only the copy is rewritten, and the element is stored back after Replace
                    ' succeeds, so a throwing pattern leaves InfoArr untouched.
                    Dim str As String = cUser.InfoArr(0)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    ' Only element 0 is written, and the other InfoArr elements keep their values.
                    cUser.InfoArr(0) = str
                Case "info01"
                    ' If InfoArr is Nothing or has fewer elements than the index, this read throws
                    ' before Replace runs. The Catch then logs the error and the record comes back
                    ' unchanged.
                    Dim str As String = cUser.InfoArr(1)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.InfoArr(1) = str
                Case "info02"
                    Dim str As String = cUser.InfoArr(2)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.InfoArr(2) = str
                Case "info03"
                    Dim str As String = cUser.InfoArr(3)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.InfoArr(3) = str
                Case "info04"
                    Dim str As String = cUser.InfoArr(4)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.InfoArr(4) = str
                Case "info05"
                    Dim str As String = cUser.InfoArr(5)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.InfoArr(5) = str
                Case "info06"
                    Dim str As String = cUser.InfoArr(6)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.InfoArr(6) = str
                Case "info07"
                    Dim str As String = cUser.InfoArr(7)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.InfoArr(7) = str
                Case "info08"
                    Dim str As String = cUser.InfoArr(8)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.InfoArr(8) = str
                Case "info09"
                    Dim str As String = cUser.InfoArr(9)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    ' A key without the leading zero, such as "info9", matches no Case and is
                    ' ignored. Only the two-digit forms reach InfoArr.
                    cUser.InfoArr(9) = str

                ' The keys "xData1" to "xData15" have no zero padding and address xData(1) to
                ' xData(15). No key reaches xData(0), unlike InfoArr, which starts at 0.
                Case "xData1"
                    ' Same copy-then-store order as InfoArr, so a failure leaves this xData entry
                    ' as it was.
                    Dim str As String = cUser.xData(1)
                    ' Example: Pattern "^\s+|\s+$" with Replacement "" trims "  Sales " to
                    ' "Sales", because both alternatives match and each match is removed.
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.xData(1) = str
                Case "xData2"
                    Dim str As String = cUser.xData(2)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.xData(2) = str
                Case "xData3"
                    Dim str As String = cUser.xData(3)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.xData(3) = str
                Case "xData4"
                    Dim str As String = cUser.xData(4)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.xData(4) = str
                Case "xData5"
                    Dim str As String = cUser.xData(5)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.xData(5) = str
                Case "xData6"
                    Dim str As String = cUser.xData(6)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.xData(6) = str
                Case "xData7"
                    Dim str As String = cUser.xData(7)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.xData(7) = str
                Case "xData8"
                    Dim str As String = cUser.xData(8)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.xData(8) = str
                Case "xData9"
                    Dim str As String = cUser.xData(9)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.xData(9) = str
                Case "xData10"
                    Dim str As String = cUser.xData(10)
                    ' Case labels compare the whole string, so "xData1" never catches "xData10".
                    ' Each key from "xData10" to "xData15" has its own Case, and the order of the
                    ' Cases does not affect the result.
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.xData(10) = str
                Case "xData11"
                    Dim str As String = cUser.xData(11)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.xData(11) = str
                Case "xData12"
                    Dim str As String = cUser.xData(12)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.xData(12) = str
                Case "xData13"
                    Dim str As String = cUser.xData(13)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.xData(13) = str
                Case "xData14"
                    Dim str As String = cUser.xData(14)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    cUser.xData(14) = str
                Case "xData15"
                    Dim str As String = cUser.xData(15)
                    str = System.Text.RegularExpressions.Regex.Replace(str, Pattern, Replacement)
                    ' Reading xData(15) requires xData to hold at least sixteen elements. With
                    ' fewer, the exception is logged and the record is returned with this entry
                    ' unchanged.
                    cUser.xData(15) = str

            End Select
        Catch ex As Exception
            ' Only the exception text is logged, not VarName, Pattern or Replacement. To trace a
            ' failure back to a rule, those values have to come from the caller.
            Log.Error("Error in ReplacebyRegexInVariable: " & ex.Message)
        End Try
        ' The record is returned on success, on failure and on an unmatched key alike, so the
        ' result alone does not show whether a field changed. An empty Pattern matches at every
        ' position, so "ab" with Replacement "-" becomes "-a-b-". That value is returned as a
        ' success.
        Return cUser
    End Function

End Class
