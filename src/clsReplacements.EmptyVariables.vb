' Decides whether one named attribute of an OofUser has no value. The single shared function maps
' a variable name to a user property, a slot of InfoArr, a whole xData entry, or one
' semicolon-separated part of an xData entry. It collects that value in a local string and then
' tests it with String.IsNullOrEmpty. No state is kept between calls, so calls can happen in any
' order. A name that matches no Case is reported as empty, because the local string starts as
' String.Empty and is never assigned.
Imports System.Data.SqlClient
Imports galnetix.MyGlobal.SharedFunctions
Partial Public Class clsReplacements

    ''' <summary>
    ''' Returns True when the value selected by VarName is Nothing or a zero-length string, and
    ''' False otherwise. For example, if cUser.sn is "Smith" then isVarEmpty("sn", cUser) is False.
    ''' If cUser.sn is Nothing then it is True. The caller must pass a non-null cUser, because every
    ''' Case reads a member of it directly.
    ''' </summary>
    Private Shared Function isVarEmpty(VarName As String, cUser As OofUser) As Boolean
        ' Both branches at the end assign this, so its default False never reaches the Return.
        Dim retValue As Boolean

        'we process all attributes, if they are empty then set retvalue =true,

        Dim tmp As String = String.Empty
        ' VarName is compared against each literal exactly as written. Keys such as
        ' "streetAdress", "firstchargivenName" and "wWWHomepage" must be passed with this spelling
        ' and casing, or they fall through to the empty default.
        Select Case VarName
            Case "givenName"
                tmp = cUser.givenName
            Case "firstchargivenName"
                tmp = cUser.firstchargivenname
            Case "initials"
                tmp = cUser.initials
            Case "middleName"
                tmp = cUser.middleName
            Case "division"
                tmp = cUser.division
            Case "sn"
                tmp = cUser.sn
            Case "displayName"
                tmp = cUser.DisplayName
            Case "description"
                tmp = cUser.Description
            Case "PhysicalDeliveryOfficeName"
                tmp = cUser.PhysicalDeliveryOfficeName
            Case "telephoneNumber"
                tmp = cUser.TelephoneNumber
            Case "otherTelephone"
                tmp = cUser.otherTelephone
            Case "mail"
                tmp = cUser.Mail
            Case "mailNickname"
                tmp = cUser.MailNickName
            Case "wWWHomepage"
                tmp = cUser.wWWHomepage
            Case "url"
                tmp = cUser.url
            ' The key and the property both use the spelling "Adress". A caller that passes
            ' "streetAddress" gets True from the default, whatever the real value is.
            Case "streetAdress"
                tmp = cUser.streetAdress
            Case "postOfficeBox"
                tmp = cUser.postOfficeBox
            Case "l"
                tmp = cUser.l
            Case "st"
                tmp = cUser.st
            Case "postalCode"
                tmp = cUser.postalCode
            ' "c" and "CO" are separate keys that read separate properties, C and CO. Matching one
            ' says nothing about the other.
            Case "c"
                tmp = cUser.C
            Case "CO"
                tmp = cUser.CO
            Case "UserPrincipalName"
                tmp = cUser.UserPrincipalName
            Case "sAMAccountName"
                tmp = cUser.sAMAccountName
            Case "logonWorkstations"
                tmp = cUser.logonWorkstations
            Case "profilePath"
                tmp = cUser.profilePath
            Case "scriptPath"
                tmp = cUser.scriptPath
            Case "homeDirectory"
                tmp = cUser.homeDirectory
            Case "homeDrive"
                tmp = cUser.homeDrive
            Case "homePhone"
                tmp = cUser.homePhone
            Case "otherHomePhone"
                tmp = cUser.otherHomePhone
            Case "pager"
                tmp = cUser.pager
            Case "otherPager"
                tmp = cUser.otherPager
            Case "mobile"
                tmp = cUser.mobile
            Case "otherMobile"
                tmp = cUser.otherMobile
            Case "facsimileTelephoneNumber"
                tmp = cUser.FacsimileTelephoneNumber
            Case "otherFacsimileTelephoneNumber"
                tmp = cUser.otherFacsimileTelephoneNumber
            Case "ipPhone"
                tmp = cUser.ipPhone
            Case "otherIpPhone"
                tmp = cUser.otherIpPhone
            Case "info"
                tmp = cUser.info
            Case "title"
                tmp = cUser.title
            Case "preferredLanguage"
                tmp = cUser.preferredLanguage
            Case "department"
                tmp = cUser.department
            Case "departmentNumber"
                tmp = cUser.departmentNumber
            Case "msExchHomeServerName"
                tmp = cUser.msExchHomeServerName
            Case "company"
                tmp = cUser.company
            Case "manager"
                tmp = cUser.manager
            Case "cn"
                tmp = cUser.cn
            Case "distinguishedName"
                tmp = cUser.DistinguishedName
            Case "employeeType"
                tmp = cUser.employeeType
            Case "msExchAssistantName"
                tmp = cUser.msExchAssistantName
            Case "personalTitle"
                tmp = cUser.personalTitle
            Case "extensionName"
                tmp = cUser.extensionName
            ' info00 to info09 read InfoArr slots 0 to 9 with zero-based indexing, unlike xData
            ' below. InfoArr must therefore hold at least ten entries for these keys to be read.
            Case "info00"
                tmp = cUser.InfoArr(0)
            Case "info01"
                tmp = cUser.InfoArr(1)
            Case "info02"
                tmp = cUser.InfoArr(2)
            Case "info03"
                tmp = cUser.InfoArr(3)
            Case "info04"
                tmp = cUser.InfoArr(4)
            Case "info05"
                tmp = cUser.InfoArr(5)
            Case "info06"
                tmp = cUser.InfoArr(6)
            Case "info07"
                tmp = cUser.InfoArr(7)
            Case "info08"
                tmp = cUser.InfoArr(8)
            Case "info09"
                tmp = cUser.InfoArr(9)

                'for xData, the value is seperated by ';', Data1;Data2;Data3
                'e.g. "Employee;FN=Joe;DN=Max"    -->  xData1="Employee", xData2="FN=Joe", xData3="DN=Max"
                'attention: The number of members in xData could be referenced by cUser.xData_count

            Case "xData1"
                ' Here the key number is used as the xData index itself. So xData1 reads xData(1)
                ' and xData15 reads xData(15), with no shift by one.
                tmp = cUser.xData(1)
            Case "xData2"
                tmp = cUser.xData(2)
            Case "xData2_x0"
                ' Split is called on the xData value directly, so these subfield cases need that
                ' value to be non-null. The plain "xData2" case above does not, because
                ' IsNullOrEmpty handles Nothing.
                Dim x As String() = cUser.xData(2).Split(";")
                ' This forces the array to exactly three elements, indexes 0 to 2. A value with
                ' fewer parts gains Nothing slots. For example, "Employee;FN=Joe" becomes
                ' {"Employee","FN=Joe",Nothing}. A value with more parts is cut down: "a;b;c;d"
                ' becomes {"a","b","c"}, so a fourth part can never be checked.
                ReDim Preserve x(2)
                ' This turns the padded Nothing slots into String.Empty, so the index picked below
                ' always holds a string. The final IsNullOrEmpty would treat Nothing and
                ' String.Empty the same anyway.
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                ' This is part 0, the text before the first ';'. A value with no ';' gives the
                ' whole string here, and empty strings for parts 1 and 2.
                tmp = x(0)
            Case "xData2_x1"
                Dim x As String() = cUser.xData(2).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                ' This is part 1. For "Employee;FN=Joe;DN=Max" it is "FN=Joe", so the result is
                ' False. For "Employee" alone the padding makes it String.Empty, so the result is
                ' True.
                tmp = x(1)
            Case "xData2_x2"
                Dim x As String() = cUser.xData(2).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                ' This is part 2. Adjacent separators also produce an empty part. For example,
                ' "A;B;" splits into {"A","B",""}, so xData2_x2 reports True.
                tmp = x(2)

            ' xData3 to xData9 repeat the xData2 pattern. Each has a whole-value key plus _x0, _x1
            ' and _x2 keys that split on ';', pad or trim to three parts, and read one part.
            Case "xData3"
                tmp = cUser.xData(3)
            Case "xData3_x0"
                Dim x As String() = cUser.xData(3).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(0)
            Case "xData3_x1"
                Dim x As String() = cUser.xData(3).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(1)
            Case "xData3_x2"
                Dim x As String() = cUser.xData(3).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(2)

            Case "xData4"
                tmp = cUser.xData(4)
            Case "xData4_x0"
                Dim x As String() = cUser.xData(4).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(0)
            Case "xData4_x1"
                Dim x As String() = cUser.xData(4).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(1)
            Case "xData4_x2"
                Dim x As String() = cUser.xData(4).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(2)

            Case "xData5"
                tmp = cUser.xData(5)
            Case "xData5_x0"
                Dim x As String() = cUser.xData(5).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(0)
            Case "xData5_x1"
                Dim x As String() = cUser.xData(5).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(1)
            Case "xData5_x2"
                Dim x As String() = cUser.xData(5).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(2)
            Case "xData6"
                tmp = cUser.xData(6)
            Case "xData6_x0"
                Dim x As String() = cUser.xData(6).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(0)
            Case "xData6_x1"
                Dim x As String() = cUser.xData(6).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(1)
            Case "xData6_x2"
                Dim x As String() = cUser.xData(6).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(2)

            Case "xData7"
                tmp = cUser.xData(7)
            Case "xData7_x0"
                Dim x As String() = cUser.xData(7).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(0)
            Case "xData7_x1"
                Dim x As String() = cUser.xData(7).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(1)
            Case "xData7_x2"
                Dim x As String() = cUser.xData(7).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(2)

            Case "xData8"
                tmp = cUser.xData(8)
            Case "xData8_x0"
                Dim x As String() = cUser.xData(8).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(0)
            Case "xData8_x1"
                Dim x As String() = cUser.xData(8).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(1)
            Case "xData8_x2"
                Dim x As String() = cUser.xData(8).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(2)

            Case "xData9"
                tmp = cUser.xData(9)
            Case "xData9_x0"
                Dim x As String() = cUser.xData(9).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(0)
            Case "xData9_x1"
                Dim x As String() = cUser.xData(9).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(1)
            Case "xData9_x2"
                Dim x As String() = cUser.xData(9).Split(";")
                ReDim Preserve x(2)
                For i As Integer = 0 To x.Length - 1
                    If x(i) Is Nothing Then x(i) = String.Empty
                Next
                tmp = x(2)
            ' xData10 to xData15 have whole-value keys only. Names such as "xData10_x1" match no
            ' Case and are reported as empty.
            Case "xData10"
                tmp = cUser.xData(10)
            Case "xData11"
                tmp = cUser.xData(11)
            Case "xData12"
                tmp = cUser.xData(12)
            Case "xData13"
                tmp = cUser.xData(13)
            Case "xData14"
                tmp = cUser.xData(14)
            Case "xData15"
                tmp = cUser.xData(15)
        End Select
        ' Only Nothing and zero-length strings count as empty here. A value made only of spaces,
        ' such as " ", gives False.
        If String.IsNullOrEmpty(tmp) Then retValue = True Else retValue = False
        ' The result depends only on the selected value. The function does not read or change
        ' anything on cUser beyond that value.
        Return retValue
    End Function

End Class
