' Converts an ADUser into a CIUser by copying attributes field by field. It then derives the
' login, pads the info lines to ten, copies indexed values 1 to 15 and reduces each memberOf
' distinguished name to the value of its first part. When settings are passed, their first
' AdAttributeLength str_def entries are cleared as a side effect. Option Strict Off holds for the
' whole file, so implicit narrowing conversions in these assignments compile.
Option Strict Off
Imports NLog


Namespace ActiveDirectory

Public Module ActiveDirectoryExtensions
    Public Log As Logger = LogManager.GetLogger("AddDisclaimerAction")

    ''' <summary>
    ''' everything into one
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function ToCIUser(source As ADUser, mySettings As clsCISignSettings) As CIUser
        ' A missing source returns Nothing and leaves the settings untouched.
        If source Is Nothing Then
            Return Nothing
        End If

        ' The constructor receives source.Login, but the initializer then sets Login to
        ' UserPrincipalName, so the UPN wins.
        Dim p As CIUser = New CIUser(source.Login) With {
            .givenName = source.GivenName,
            .initials = source.Initials,
            .middleName = source.MiddleName,
            .division = source.Division,
            .sn = source.SurName,
            .DisplayName = source.DisplayName,
            .Description = source.Description,
            .PhysicalDeliveryOfficeName = source.PhysicalDeliveryOfficeName,
            .TelephoneNumber = source.TelephoneNumber,
            .otherTelephone = source.OtherTelephoneNumberString,
            .Mail = source.Mail,
            .MailNickName = source.MailNickName,
            .wWWHomepage = source.WWWHomePage,
            .url = source.WWWHomePage,
            .streetAdress = source.StreetAddress,
            .postOfficeBox = source.PostOfficeBox,
            .l = source.Location,
            .st = source.State,
            .postalCode = source.PostalCode,
            .C = source.CountryName,
            .CO = source.Country,
            .UserPrincipalName = source.UserPrincipalName,
            .Login = source.UserPrincipalName
        }

        ' An empty UPN falls back to Mail, and sAMAccountName below copies whichever login was
        ' chosen rather than the source's own value.
        If String.IsNullOrEmpty(p.Login) Then
            p.Login = source.Mail
        End If

        p.sAMAccountName = p.Login
        p.logonWorkstations = source.LogonWorkstationString
        p.profilePath = source.ProfilePath
        p.scriptPath = source.ScriptPath
        p.homeDirectory = source.HomeDirectory
        p.homeDrive = source.HomeDrive

        p.homePhone = source.HomePhone
        p.otherHomePhone = source.OtherHomePhoneString
        p.pager = source.Pager
        p.otherPager = source.OtherPagerString
        p.mobile = source.Mobile
        p.otherMobile = source.OtherMobileString
        p.FacsimileTelephoneNumber = source.FacsimileTelephoneNumber
        p.otherFacsimileTelephoneNumber = source.OtherFacsimileTelephoneNumberString
        p.ipPhone = source.IpPhone
        p.otherIpPhone = source.OtherIpPhoneString

        Dim content As String = source.Comment
        p.info = content

        p.InfoArr = Split(p.info, Environment.NewLine)
        ' Forces exactly ten elements. With 12 info lines the last two are dropped; with 3 lines,
        ' elements 3 to 9 start as Nothing and the loop turns them into empty strings.
        ReDim Preserve p.InfoArr(9)

        For jj As Integer = 0 To 9  'We will make sure that the Info array contains 10 elements
            If (p.InfoArr(jj) Is Nothing) Then
                p.InfoArr(jj) = String.Empty
            End If

        Next


        p.title = source.Title
        p.preferredLanguage = source.PreferredLanguage
        p.department = source.Department
        p.departmentNumber = source.DepartmentNumber
        p.destinationIndicator = String.Empty ' if has to be created internaly
        p.msExchHomeServerName = source.ExchangeHomeServerName
        p.company = source.Company
        p.manager = source.Manager
        p.cn = source.CN
        p.DistinguishedName = source.DistinguishedName
        p.personalTitle = source.PersonalTitle
        p.extensionName = String.Empty
        p.employeeType = source.EmployeeType
        p.msExchAssistantName = source.ExchangeAssistantName
        p.thumbnailPhoto = String.Empty
        p.jpegPhoto = String.Empty

        If mySettings IsNot Nothing Then
            ' Each call blanks these settings entries, whatever they held before.
            For i As Integer = 0 To (mySettings.AdAttributeLength - 1)
                mySettings.str_def(i) = String.Empty
            Next

        End If

        For i As Integer = 1 To 15
            Try
                ' Any index that the source or target cannot handle yields an empty string instead
                ' of aborting the conversion.
                p(i) = source(i)
            Catch ex As Exception
                p(i) = String.Empty
            End Try
        Next

        ' The delegate list is emptied here and not refilled by this method.
        p.publicDelegates.Clear()

        If source.MemberOf IsNot Nothing Then
            For i As Integer = 0 To source.MemberOf.Count - 1

                Dim m1 As String = source.MemberOf(i)
                ' Escaped commas are masked so that the first unescaped comma ends the value.
                ' Example: for CN=Sales\, EU,OU=Groups, p1 is 2, p2 is the comma before OU, and
                ' grp becomes Sales, EU.
                If (m1.IndexOf("\,") > -1) Then
                    m1 = m1.Replace("\,", "--galveno-placeholder--")
                End If

                Dim p1 As Integer = m1.IndexOf("=", 1)
                Dim p2 As Integer = m1.IndexOf(",", 1)
                Dim grp As String = String.Empty

                If p1 > -1 Then
                    Try
                        grp = m1.Substring(p1 + 1, (p2 - p1) - 1)
                        If (grp.IndexOf("--galveno-placeholder--") > -1) Then
                            grp = grp.Replace("--galveno-placeholder--", ",")
                        End If
                    Catch e As Exception
                        ' Without a comma p2 is -1, so the length goes negative, Substring throws,
                        ' and the whole m1 string is kept.
                        grp = m1
                        Log.Debug($"Exception in Group: {m1}")
                    End Try
                Else
                    grp = m1
                End If

                ' Empty results are skipped, so MemberOf gets one entry for each non-empty group
                ' value.
                If Not [String].IsNullOrEmpty(grp) Then
                    p.MemberOf.Add(grp)
                End If
            Next
        End If

        Return p
    End Function
End Module
End Namespace
