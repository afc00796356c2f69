' Fills placeholder tags in a text template with per-user directory values and nine configured own
' values, and can drop whole lines whose value is empty. ReplaceTxTVariable walks a fixed sequence
' of tags, each with an inline @@ form and a line-bound ## form. For an empty value it first
' removes the inline tag together with its trailing space and asks ReplaceInTXT to delete the
' lines holding the ## tag; it then replaces the remaining forms with the value. Because
' String.Replace also matches the start of longer tags, the sequence handles a longer tag such as
' @@mailNickname before a shorter one that begins it, such as @@mail, and runs the xData tags from
' 30 down to 1. ReplaceInTXT leaves text untouched while FreeDemo is True, and ReplaceTxTVariable
' writes firstchargivenname back onto the passed user object.
Partial Public Class clsReplacements

    ''' <summary>
    ''' Replaces variables in text
    ''' </summary>
    ''' <param name="s">String with variables</param>
    Shared Function ReplaceTxTVariable(ByVal s As String, ByVal cUser As OofUser, ByVal mySettings As clsCISignSettings) As String

        ' All substitutions work on this one copy, each step feeding its result to the next, so
        ' the order of the blocks below decides which tag text is still present when a later,
        ' shorter tag is searched for.
        Dim myReplaced As String
        myReplaced = s

        ' Without settings no substitution happens at all: the input is returned as given, which
        ' can still be Nothing, and the failure is only logged when Debugmode is on.
        If mySettings Is Nothing Then
            If Debugmode Then
                Log.Debug("ReplaceByMemberOrOU Settings are nothing!", EventLogEntryType.Error)
            End If
            Return myReplaced
        End If
        ' A Nothing template yields an empty string, so the Trim on the next check never runs on
        ' Nothing.
        If myReplaced Is Nothing Then
            Return String.Empty
        End If
        'Bugfix 20.03.2020 Missing Fullname in Auto Replies
        If String.IsNullOrEmpty(myReplaced.Trim) Then Return myReplaced

        ' Empty-value pattern, shared by every block below. With own value 1 empty, "Hi @@ov1
        ' there" becomes "Hi there" with no double space. In multi-line text, each line containing
        ' "##ov1" is removed outright.
        If mySettings.INI_DefmyOwnValues(0) = "" Then
            myReplaced = myReplaced.Replace("@@ov1 ", mySettings.INI_DefmyOwnValues(0))
            myReplaced = ReplaceInTXT(myReplaced, "##ov1")
        End If
        ' These two replacements run for empty values as well. They clear what the empty branch
        ' could not reach, such as "@@ov1" at the end of the text with no space after it, or
        ' "##ov1" in single-line text that ReplaceInTXT leaves alone.
        myReplaced = myReplaced.Replace("@@ov1", mySettings.INI_DefmyOwnValues(0))
        myReplaced = myReplaced.Replace("##ov1", mySettings.INI_DefmyOwnValues(0))

        ' Own value N is read from index N-1, so the nine blocks use indices 0 through 8 of
        ' INI_DefmyOwnValues.
        If mySettings.INI_DefmyOwnValues(1) = "" Then
            myReplaced = myReplaced.Replace("@@ov2 ", mySettings.INI_DefmyOwnValues(1))
            myReplaced = ReplaceInTXT(myReplaced, "##ov2")
        End If
        myReplaced = myReplaced.Replace("@@ov2", mySettings.INI_DefmyOwnValues(1))
        myReplaced = myReplaced.Replace("##ov2", mySettings.INI_DefmyOwnValues(1))

        If mySettings.INI_DefmyOwnValues(2) = "" Then
            myReplaced = myReplaced.Replace("@@ov3 ", mySettings.INI_DefmyOwnValues(2))
            myReplaced = ReplaceInTXT(myReplaced, "##ov3")
        End If
        myReplaced = myReplaced.Replace("@@ov3", mySettings.INI_DefmyOwnValues(2))
        myReplaced = myReplaced.Replace("##ov3", mySettings.INI_DefmyOwnValues(2))

        If mySettings.INI_DefmyOwnValues(3) = "" Then
            myReplaced = myReplaced.Replace("@@ov4 ", mySettings.INI_DefmyOwnValues(3))
            myReplaced = ReplaceInTXT(myReplaced, "##ov4")
        End If
        myReplaced = myReplaced.Replace("@@ov4", mySettings.INI_DefmyOwnValues(3))
        myReplaced = myReplaced.Replace("##ov4", mySettings.INI_DefmyOwnValues(3))

        If mySettings.INI_DefmyOwnValues(4) = "" Then
            myReplaced = myReplaced.Replace("@@ov5 ", mySettings.INI_DefmyOwnValues(4))
            myReplaced = ReplaceInTXT(myReplaced, "##ov5")
        End If
        myReplaced = myReplaced.Replace("@@ov5", mySettings.INI_DefmyOwnValues(4))
        myReplaced = myReplaced.Replace("##ov5", mySettings.INI_DefmyOwnValues(4))

        If mySettings.INI_DefmyOwnValues(5) = "" Then
            myReplaced = myReplaced.Replace("@@ov6 ", mySettings.INI_DefmyOwnValues(5))
            myReplaced = ReplaceInTXT(myReplaced, "##ov6")
        End If
        myReplaced = myReplaced.Replace("@@ov6", mySettings.INI_DefmyOwnValues(5))
        myReplaced = myReplaced.Replace("##ov6", mySettings.INI_DefmyOwnValues(5))

        If mySettings.INI_DefmyOwnValues(6) = "" Then
            myReplaced = myReplaced.Replace("@@ov7 ", mySettings.INI_DefmyOwnValues(6))
            myReplaced = ReplaceInTXT(myReplaced, "##ov7")
        End If
        myReplaced = myReplaced.Replace("@@ov7", mySettings.INI_DefmyOwnValues(6))
        myReplaced = myReplaced.Replace("##ov7", mySettings.INI_DefmyOwnValues(6))

        If mySettings.INI_DefmyOwnValues(7) = "" Then
            myReplaced = myReplaced.Replace("@@ov8 ", mySettings.INI_DefmyOwnValues(7))
            myReplaced = ReplaceInTXT(myReplaced, "##ov8")
        End If
        myReplaced = myReplaced.Replace("@@ov8", mySettings.INI_DefmyOwnValues(7))
        myReplaced = myReplaced.Replace("##ov8", mySettings.INI_DefmyOwnValues(7))

        If mySettings.INI_DefmyOwnValues(8) = "" Then
            myReplaced = myReplaced.Replace("@@ov9 ", mySettings.INI_DefmyOwnValues(8))
            myReplaced = ReplaceInTXT(myReplaced, "##ov9")
        End If
        myReplaced = myReplaced.Replace("@@ov9", mySettings.INI_DefmyOwnValues(8))
        myReplaced = myReplaced.Replace("##ov9", mySettings.INI_DefmyOwnValues(8))


        ' VB's "=" string comparison treats Nothing as equal to "", so an unset directory value
        ' takes the same removal branch as an empty one.
        If cUser.givenName = "" Then
            myReplaced = myReplaced.Replace("@@givenName ", cUser.givenName)
            myReplaced = ReplaceInTXT(myReplaced, "##givenName")
        End If
        myReplaced = myReplaced.Replace("@@givenName", cUser.givenName)
        myReplaced = myReplaced.Replace("##givenName", cUser.givenName)
        'new variable

        If cUser.givenName = "" Then
            ' firstchargivenname is stored on cUser itself rather than in a local, so the caller's
            ' user object changes as a side effect of building the text.
            cUser.firstchargivenname = ""
        Else
            ' Only reached when givenName is neither Nothing nor empty, so Substring(0, 1) always
            ' has a character to take; "Anna" yields "A".
            cUser.firstchargivenname = cUser.givenName.Substring(0, 1)
        End If


        ' Runs after givenName's blocks, so "@@givenName" has already been consumed and cannot
        ' interfere with the longer "@@firstchargivenName".
        If cUser.firstchargivenname = "" Then
            myReplaced = myReplaced.Replace("@@firstchargivenName ", cUser.firstchargivenname)
            myReplaced = ReplaceInTXT(myReplaced, "##firstchargivenName")
        End If
        myReplaced = myReplaced.Replace("@@firstchargivenName", cUser.firstchargivenname)
        myReplaced = myReplaced.Replace("##firstchargivenName", cUser.firstchargivenname)


        If cUser.initials = "" Then
            myReplaced = myReplaced.Replace("@@initials ", cUser.initials)
            myReplaced = ReplaceInTXT(myReplaced, "##initials")
        End If
        myReplaced = myReplaced.Replace("@@initials", cUser.initials)
        myReplaced = myReplaced.Replace("##initials", cUser.initials)


        If cUser.middleName = "" Then
            myReplaced = myReplaced.Replace("@@middleName ", cUser.middleName)
            myReplaced = ReplaceInTXT(myReplaced, "##middleName")
        End If
        myReplaced = myReplaced.Replace("@@middleName", cUser.middleName)
        myReplaced = myReplaced.Replace("##middleName", cUser.middleName)


        'Bugfix 1.33 Divsion
        If cUser.division = "" Then
            myReplaced = myReplaced.Replace("@@division ", cUser.division)
            myReplaced = ReplaceInTXT(myReplaced, "##division")
        End If
        myReplaced = myReplaced.Replace("@@division", cUser.division)
        myReplaced = myReplaced.Replace("##division", cUser.division)

        ' String.Replace here is ordinal and case-sensitive: "@@sn" does not touch
        ' "@@sAMAccountName", whose second character is an upper-case A.
        If cUser.sn = "" Then
            myReplaced = myReplaced.Replace("@@sn ", cUser.sn)
            myReplaced = ReplaceInTXT(myReplaced, "##sn")
        End If
        myReplaced = myReplaced.Replace("@@sn", cUser.sn)
        myReplaced = myReplaced.Replace("##sn", cUser.sn)

        If cUser.DisplayName = "" Then
            myReplaced = myReplaced.Replace("@@displayName ", cUser.DisplayName)
            myReplaced = ReplaceInTXT(myReplaced, "##displayName")
        End If
        myReplaced = myReplaced.Replace("@@displayName", cUser.DisplayName)
        myReplaced = myReplaced.Replace("##displayName", cUser.DisplayName)

        ''Beschreibung
        If cUser.Description = "" Then
            myReplaced = myReplaced.Replace("@@description ", cUser.Description)
            myReplaced = ReplaceInTXT(myReplaced, "##description")
        End If
        myReplaced = myReplaced.Replace("@@description", cUser.Description)
        myReplaced = myReplaced.Replace("##description", cUser.Description)

        ''PhysicalDeliveryOfficeName Büro
        If cUser.PhysicalDeliveryOfficeName = "" Then
            myReplaced = myReplaced.Replace("@@PhysicalDeliveryOfficeName ", cUser.PhysicalDeliveryOfficeName)
            myReplaced = ReplaceInTXT(myReplaced, "##PhysicalDeliveryOfficeName")
        End If
        myReplaced = myReplaced.Replace("@@PhysicalDeliveryOfficeName", cUser.PhysicalDeliveryOfficeName)
        myReplaced = myReplaced.Replace("##PhysicalDeliveryOfficeName", cUser.PhysicalDeliveryOfficeName)

        ''Telefon Büro
        If cUser.TelephoneNumber = "" Then
            myReplaced = myReplaced.Replace("@@telephoneNumber ", cUser.TelephoneNumber)
            myReplaced = ReplaceInTXT(myReplaced, "##telephoneNumber")
        End If
        myReplaced = myReplaced.Replace("@@telephoneNumber", cUser.TelephoneNumber)
        myReplaced = myReplaced.Replace("##telephoneNumber", cUser.TelephoneNumber)

        ''Telefon Büro Other
        If cUser.otherTelephone = "" Then
            myReplaced = myReplaced.Replace("@@otherTelephone ", cUser.otherTelephone)
            myReplaced = ReplaceInTXT(myReplaced, "##otherTelephone")
        End If
        myReplaced = myReplaced.Replace("@@otherTelephone", cUser.otherTelephone)
        myReplaced = myReplaced.Replace("##otherTelephone", cUser.otherTelephone)


        ''Exchange Mailnickname
        If cUser.MailNickName = "" Then
            ' Must stay ahead of the "@@mail" block: once "@@mail" ran, "@@mailNickname" would be
            ' left as the mail value followed by "Nickname".
            myReplaced = myReplaced.Replace("@@mailNickname ", cUser.MailNickName)
            myReplaced = ReplaceInTXT(myReplaced, "##mailNickname")
        End If
        myReplaced = myReplaced.Replace("@@mailNickname", cUser.MailNickName)
        myReplaced = myReplaced.Replace("##mailNickname", cUser.MailNickName)

        ''Exchange  Mail
        If cUser.Mail = "" Then
            myReplaced = myReplaced.Replace("@@mail ", cUser.Mail)
            myReplaced = ReplaceInTXT(myReplaced, "##mail")
        End If
        myReplaced = myReplaced.Replace("@@mail", cUser.Mail)
        myReplaced = myReplaced.Replace("##mail", cUser.Mail)


        ''Web Page Homepage
        If cUser.wWWHomepage = "" Then
            myReplaced = myReplaced.Replace("@@wWWHomepage ", cUser.wWWHomepage)
            myReplaced = ReplaceInTXT(myReplaced, "##wWWHomepage")
        End If
        myReplaced = myReplaced.Replace("@@wWWHomepage", cUser.wWWHomepage)
        myReplaced = myReplaced.Replace("##wWWHomepage", cUser.wWWHomepage)


        'Web Page Homepage
        If cUser.url = "" Then
            myReplaced = myReplaced.Replace("@@url ", cUser.url)
            myReplaced = ReplaceInTXT(myReplaced, "##url")
        End If
        myReplaced = myReplaced.Replace("@@url", cUser.url)
        myReplaced = myReplaced.Replace("##url", cUser.url)


        ''Straße
        If cUser.streetAdress = "" Then
            myReplaced = myReplaced.Replace("@@streetAdress ", cUser.streetAdress)
            myReplaced = ReplaceInTXT(myReplaced, "##streetAdress")
        End If
        myReplaced = myReplaced.Replace("@@streetAdress", cUser.streetAdress)
        myReplaced = myReplaced.Replace("##streetAdress", cUser.streetAdress)

        ''P.O.Box
        If cUser.postOfficeBox = "" Then
            myReplaced = myReplaced.Replace("@@postOfficeBox ", cUser.postOfficeBox)
            myReplaced = ReplaceInTXT(myReplaced, "##postOfficeBox")
        End If
        myReplaced = myReplaced.Replace("@@postOfficeBox", cUser.postOfficeBox)
        myReplaced = myReplaced.Replace("##postOfficeBox", cUser.postOfficeBox)


        ''Federal state Bundesland
        If cUser.st = "" Then
            ' Placed after the streetAdress block for the same prefix reason; by now no
            ' "@@streetAdress" or "##streetAdress" is left for "@@st" or "##st" to match.
            myReplaced = myReplaced.Replace("@@st ", cUser.st)
            myReplaced = ReplaceInTXT(myReplaced, "##st")
        End If
        myReplaced = myReplaced.Replace("@@st", cUser.st)
        myReplaced = myReplaced.Replace("##st", cUser.st)

        ''Postal Code Postleitzahlt
        If cUser.postalCode = "" Then
            myReplaced = myReplaced.Replace("@@postalCode ", cUser.postalCode)
            myReplaced = ReplaceInTXT(myReplaced, "##postalCode")
        End If
        myReplaced = myReplaced.Replace("@@postalCode", cUser.postalCode)
        myReplaced = myReplaced.Replace("##postalCode", cUser.postalCode)


        ''CO Country
        If cUser.CO = "" Then
            myReplaced = myReplaced.Replace("@@CO ", cUser.CO)
            myReplaced = ReplaceInTXT(myReplaced, "##CO")
        End If
        myReplaced = myReplaced.Replace("@@CO", cUser.CO)
        myReplaced = myReplaced.Replace("##CO", cUser.CO)

        If cUser.UserPrincipalName = "" Then
            myReplaced = myReplaced.Replace("@@UserPrincipalName ", cUser.UserPrincipalName)
            myReplaced = ReplaceInTXT(myReplaced, "##UserPrincipalName")
        End If
        myReplaced = myReplaced.Replace("@@UserPrincipalName", cUser.UserPrincipalName)
        myReplaced = myReplaced.Replace("##UserPrincipalName", cUser.UserPrincipalName)

        If cUser.sAMAccountName = "" Then
            myReplaced = myReplaced.Replace("@@sAMAccountName ", cUser.sAMAccountName)
            myReplaced = ReplaceInTXT(myReplaced, "##sAMAccountName")
        End If
        myReplaced = myReplaced.Replace("@@sAMAccountName", cUser.sAMAccountName)
        myReplaced = myReplaced.Replace("##sAMAccountName", cUser.sAMAccountName)

        If cUser.logonWorkstations = "" Then
            myReplaced = myReplaced.Replace("@@logonWorkstations ", cUser.logonWorkstations)
            myReplaced = ReplaceInTXT(myReplaced, "##logonWorkstations")
        End If
        myReplaced = myReplaced.Replace("@@logonWorkstations", cUser.logonWorkstations)
        myReplaced = myReplaced.Replace("##logonWorkstations", cUser.logonWorkstations)

        'Ort
        If cUser.l = "" Then
            ' The single-letter tag is safe here only because logonWorkstations, the one earlier
            ' tag that starts with "@@l", has already been replaced.
            myReplaced = myReplaced.Replace("@@l ", cUser.l)
            myReplaced = ReplaceInTXT(myReplaced, "##l")
        End If
        myReplaced = myReplaced.Replace("@@l", cUser.l)
        myReplaced = myReplaced.Replace("##l", cUser.l)


        'Profilpfad
        If cUser.profilePath = "" Then
            myReplaced = myReplaced.Replace("@@profilePath ", cUser.profilePath)
            myReplaced = ReplaceInTXT(myReplaced, "##profilePath")
        End If
        myReplaced = myReplaced.Replace("@@profilePath", cUser.profilePath)
        myReplaced = myReplaced.Replace("##profilePath", cUser.profilePath)


        'Anmeldeskriptdateiname
        If cUser.scriptPath = "" Then
            myReplaced = myReplaced.Replace("@@scriptPath ", cUser.scriptPath)
            myReplaced = ReplaceInTXT(myReplaced, "##scriptPath")
        End If
        myReplaced = myReplaced.Replace("@@scriptPath", cUser.scriptPath)
        myReplaced = myReplaced.Replace("##scriptPath", cUser.scriptPath)


        'Hauptordnerpfad
        If cUser.homeDirectory = "" Then
            myReplaced = myReplaced.Replace("@@homeDirectory ", cUser.homeDirectory)
            myReplaced = ReplaceInTXT(myReplaced, "##homeDirectory")
        End If
        myReplaced = myReplaced.Replace("@@homeDirectory", cUser.homeDirectory)
        myReplaced = myReplaced.Replace("##homeDirectory", cUser.homeDirectory)


        'Hauptordnerlaufwerk
        If cUser.homeDrive = "" Then
            myReplaced = myReplaced.Replace("@@homeDrive ", cUser.homeDrive)
            myReplaced = ReplaceInTXT(myReplaced, "##homeDrive")
        End If
        myReplaced = myReplaced.Replace("@@homeDrive", cUser.homeDrive)
        myReplaced = myReplaced.Replace("##homeDrive", cUser.homeDrive)


        'Privates Telefon:
        If cUser.homePhone = "" Then
            myReplaced = myReplaced.Replace("@@homePhone ", cUser.homePhone)
            myReplaced = ReplaceInTXT(myReplaced, "##homePhone")
        End If
        myReplaced = myReplaced.Replace("@@homePhone", cUser.homePhone)
        myReplaced = myReplaced.Replace("##homePhone", cUser.homePhone)


        'Privates Weiteres Telefon:
        If cUser.otherHomePhone = "" Then
            myReplaced = myReplaced.Replace("@@otherHomePhone ", cUser.otherHomePhone)
            myReplaced = ReplaceInTXT(myReplaced, "##otherHomePhone")
        End If
        myReplaced = myReplaced.Replace("@@otherHomePhone", cUser.otherHomePhone)
        myReplaced = myReplaced.Replace("##otherHomePhone", cUser.otherHomePhone)

        'Pager
        If cUser.pager = "" Then
            myReplaced = myReplaced.Replace("@@pager ", cUser.pager)
            myReplaced = ReplaceInTXT(myReplaced, "##pager")
        End If
        myReplaced = myReplaced.Replace("@@pager", cUser.pager)
        myReplaced = myReplaced.Replace("##pager", cUser.pager)


        'Weiteres Pager
        If cUser.otherPager = "" Then
            myReplaced = myReplaced.Replace("@@otherPager ", cUser.otherPager)
            myReplaced = ReplaceInTXT(myReplaced, "##otherPager")
        End If
        myReplaced = myReplaced.Replace("@@otherPager", cUser.otherPager)
        myReplaced = myReplaced.Replace("##otherPager", cUser.otherPager)


        'Mobiltelefon
        If cUser.mobile = "" Then
            myReplaced = myReplaced.Replace("@@mobile ", cUser.mobile)
            myReplaced = ReplaceInTXT(myReplaced, "##mobile")
        End If
        myReplaced = myReplaced.Replace("@@mobile", cUser.mobile)
        myReplaced = myReplaced.Replace("##mobile", cUser.mobile)


        'Weiteres Mobiltelefon
        If cUser.otherMobile = "" Then
            myReplaced = myReplaced.Replace("@@otherMobile ", cUser.otherMobile)
            myReplaced = ReplaceInTXT(myReplaced, "##otherMobile")
        End If
        myReplaced = myReplaced.Replace("@@otherMobile", cUser.otherMobile)
        myReplaced = myReplaced.Replace("##otherMobile", cUser.otherMobile)


        'Fax
        If cUser.FacsimileTelephoneNumber = "" Then
            myReplaced = myReplaced.Replace("@@facsimileTelephoneNumber ", cUser.FacsimileTelephoneNumber)
            myReplaced = ReplaceInTXT(myReplaced, "##facsimileTelephoneNumber")
        End If
        myReplaced = myReplaced.Replace("@@facsimileTelephoneNumber", cUser.FacsimileTelephoneNumber)
        myReplaced = myReplaced.Replace("##facsimileTelephoneNumber", cUser.FacsimileTelephoneNumber)


        'Weiteres Fax
        If cUser.otherFacsimileTelephoneNumber = "" Then
            myReplaced = myReplaced.Replace("@@otherFacsimileTelephoneNumber ", cUser.otherFacsimileTelephoneNumber)
            myReplaced = ReplaceInTXT(myReplaced, "##otherFacsimileTelephoneNumber")
        End If
        myReplaced = myReplaced.Replace("@@otherFacsimileTelephoneNumber", cUser.otherFacsimileTelephoneNumber)
        myReplaced = myReplaced.Replace("##otherFacsimileTelephoneNumber", cUser.otherFacsimileTelephoneNumber)


        'IP-Telefon

        If cUser.ipPhone = "" Then
            myReplaced = myReplaced.Replace("@@ipPhone ", cUser.ipPhone)
            myReplaced = ReplaceInTXT(myReplaced, "##ipPhone")
        End If
        myReplaced = myReplaced.Replace("@@ipPhone", cUser.ipPhone)
        myReplaced = myReplaced.Replace("##ipPhone", cUser.ipPhone)



        'Weiteres IP-Telefon:
        If cUser.otherIpPhone = "" Then
            myReplaced = myReplaced.Replace("@@otherIpPhone ", cUser.otherIpPhone)
            myReplaced = ReplaceInTXT(myReplaced, "##otherIpPhone")
        End If
        myReplaced = myReplaced.Replace("@@otherIpPhone", cUser.otherIpPhone)
        myReplaced = myReplaced.Replace("##otherIpPhone", cUser.otherIpPhone)


        'Anmerkungen:
        If cUser.info = "" Then
            myReplaced = myReplaced.Replace("@@info ", cUser.info)
            myReplaced = ReplaceInTXT(myReplaced, "##info")
        End If
        myReplaced = myReplaced.Replace("@@info", cUser.info)
        myReplaced = myReplaced.Replace("##info", cUser.info)

        'Position
        If cUser.title = "" Then
            myReplaced = myReplaced.Replace("@@title ", cUser.title)
            myReplaced = ReplaceInTXT(myReplaced, "##title")
        End If
        myReplaced = myReplaced.Replace("@@title", cUser.title)
        myReplaced = myReplaced.Replace("##title", cUser.title)


        ''Bevorzugte Sprache:
        If cUser.preferredLanguage = "" Then
            myReplaced = myReplaced.Replace("@@preferredLanguage ", cUser.preferredLanguage)
            myReplaced = ReplaceInTXT(myReplaced, "##preferredLanguage")
        End If
        myReplaced = myReplaced.Replace("@@preferredLanguage", cUser.preferredLanguage)
        myReplaced = myReplaced.Replace("##preferredLanguage", cUser.preferredLanguage)

        ''Personalnummer
        If cUser.departmentNumber = "" Then
            myReplaced = myReplaced.Replace("@@departmentNumber ", cUser.departmentNumber)
            myReplaced = ReplaceInTXT(myReplaced, "##departmentNumber")
        End If
        myReplaced = myReplaced.Replace("@@departmentNumber", cUser.departmentNumber)
        myReplaced = myReplaced.Replace("##departmentNumber", cUser.departmentNumber)

        ''Destinationindicator
        If cUser.destinationIndicator = "" Then
            myReplaced = myReplaced.Replace("@@destinationIndicator ", cUser.destinationIndicator)
            myReplaced = ReplaceInTXT(myReplaced, "##destinationIndicator")
        End If
        myReplaced = myReplaced.Replace("@@destinationIndicator", cUser.destinationIndicator)
        myReplaced = myReplaced.Replace("##destinationIndicator", cUser.destinationIndicator)


        'Abteilung
        If cUser.department = "" Then
            ' Follows the departmentNumber block so that "@@department" no longer finds a prefix
            ' inside "@@departmentNumber".
            myReplaced = myReplaced.Replace("@@department ", cUser.department)
            myReplaced = ReplaceInTXT(myReplaced, "##department")
        End If
        myReplaced = myReplaced.Replace("@@department", cUser.department)
        myReplaced = myReplaced.Replace("##department", cUser.department)

        ''Firma
        If cUser.company = "" Then
            myReplaced = myReplaced.Replace("@@company ", cUser.company)
            myReplaced = ReplaceInTXT(myReplaced, "##company")
        End If
        myReplaced = myReplaced.Replace("@@company", cUser.company)
        myReplaced = myReplaced.Replace("##company", cUser.company)

        'maager
        If cUser.manager = "" Then
            myReplaced = myReplaced.Replace("@@manager ", cUser.manager)
            myReplaced = ReplaceInTXT(myReplaced, "##manager")
        End If
        myReplaced = myReplaced.Replace("@@manager", cUser.manager)
        myReplaced = myReplaced.Replace("##manager", cUser.manager)


        'Search the property of all common names
        If cUser.cn = "" Then
            myReplaced = myReplaced.Replace("@@cn ", cUser.cn)
            myReplaced = ReplaceInTXT(myReplaced, "##cn")
        End If
        myReplaced = myReplaced.Replace("@@cn", cUser.cn)
        myReplaced = myReplaced.Replace("##cn", cUser.cn)

        'landetext

        If cUser.C = "" Then
            ' By this point "@@cn" and "@@company" are gone, and "@@CO" differs in case, so the
            ' short "@@c" tag only matches itself or text that happens to begin with it.
            myReplaced = myReplaced.Replace("@@c ", cUser.C)
            myReplaced = ReplaceInTXT(myReplaced, "##C")
        End If
        myReplaced = myReplaced.Replace("@@c", cUser.C)
        myReplaced = myReplaced.Replace("##C", cUser.C)


        If cUser.DistinguishedName = "" Then
            myReplaced = myReplaced.Replace("@@distinguishedName ", cUser.DistinguishedName)
            myReplaced = ReplaceInTXT(myReplaced, "##distinguishedName")
        End If
        myReplaced = myReplaced.Replace("@@distinguishedName", cUser.DistinguishedName)
        myReplaced = myReplaced.Replace("##distinguishedName", cUser.DistinguishedName)

        If cUser.personalTitle = "" Then
            myReplaced = myReplaced.Replace("@@personalTitle ", cUser.personalTitle)
            myReplaced = ReplaceInTXT(myReplaced, "##personalTitle")
        End If
        myReplaced = myReplaced.Replace("@@personalTitle", cUser.personalTitle)
        myReplaced = myReplaced.Replace("##personalTitle", cUser.personalTitle)

        If cUser.extensionName = "" Then
            myReplaced = myReplaced.Replace("@@extensionName ", cUser.extensionName)
            myReplaced = ReplaceInTXT(myReplaced, "##extensionName")
        End If
        myReplaced = myReplaced.Replace("@@extensionName", cUser.extensionName)
        myReplaced = myReplaced.Replace("##extensionName", cUser.extensionName)

        ' Counting down means "@@xData30" is replaced before "@@xData3", and "@@xData10" through
        ' "@@xData19" before "@@xData1"; an ascending loop would let the one-digit tag consume the
        ' prefix of the two-digit one.
        For f As Integer = 30 To 1 Step -1
            ' Removal branch for an empty extra value. For f from 2 to 5 it also clears the split
            ' sub-tags "x0" to "x2" before the bare tag is handled below.
            If cUser.xData(f) = "" Then
                Select Case f
                    Case 2, 3, 4, 5 ' Phone
                        ' The value is split at semicolons into up to three parts: "030;1234;56"
                        ' gives x0 = "030", x1 = "1234" and x2 = "56".
                        Dim tempUserarray As String() = cUser.xData(f).Split(";")
                        ' ReDim Preserve to upper bound 2 leaves exactly three elements. Extra
                        ' parts from a fourth semicolon onward are dropped, and missing parts come
                        ' back as Nothing.
                        ReDim Preserve tempUserarray(2)
                        For g2 As Integer = 0 To tempUserarray.Length - 1
                            ' Missing parts become String.Empty so that every later Replace
                            ' receives a string; "030;1234" ends up with x2 = "".
                            If tempUserarray(g2) Is Nothing Then tempUserarray(g2) = String.Empty
                        Next
                        myReplaced = myReplaced.Replace("@@xData" & f.ToString() & "x2 ", tempUserarray(2))
                        myReplaced = ReplaceInTXT(myReplaced, "##xData" & f.ToString() & "x2")
                        ' ReplaceHashNumber receives the tag name without its "@@" or "##" prefix
                        ' plus the settings, and its return value becomes the working text.
                        myReplaced = ReplaceHashNumber(myReplaced, "xData" & f.ToString() & "x2", mySettings)
                        myReplaced = myReplaced.Replace("@@xData" & f.ToString() & "x2", tempUserarray(2))
                        myReplaced = myReplaced.Replace("@@xData" & f.ToString() & "x1 ", tempUserarray(1))
                        myReplaced = ReplaceInTXT(myReplaced, "##xData" & f.ToString() & "x1")
                        myReplaced = ReplaceHashNumber(myReplaced, "xData" & f.ToString() & "x1", mySettings)
                        myReplaced = myReplaced.Replace("@@xData" & f.ToString() & "x1", tempUserarray(1))
                        myReplaced = myReplaced.Replace("@@xData" & f.ToString() & "x0 ", tempUserarray(0))
                        myReplaced = ReplaceInTXT(myReplaced, "##xData" & f.ToString() & "x0")
                        myReplaced = ReplaceHashNumber(myReplaced, "xData" & f.ToString() & "x0", mySettings)
                        myReplaced = myReplaced.Replace("@@xData" & f.ToString() & "x0", tempUserarray(0))
                End Select
                ' Bare-tag form of the removal pattern: the inline tag goes with its trailing
                ' space, and lines with the ## tag are deleted.
                myReplaced = myReplaced.Replace("@@xData" & f.ToString() & " ", cUser.xData(f))
                myReplaced = ReplaceInTXT(myReplaced, "##xData" & f.ToString())
                ' Calls ReplaceHashNumber only while the working text is not Nothing.
                If Not myReplaced Is Nothing Then
                    myReplaced = ReplaceHashNumber(myReplaced, "xData" & f.ToString(), mySettings)
                End If
            End If
            'Phone
            Select Case f
                ' This block runs for fields 2 to 5 whether or not the whole value is empty,
                ' because a filled value can still have an empty part, such as "030;;56".
                Case 2, 3, 4, 5 ' Phone 2 =office 3=prdadresszähler
                    Dim tempUserarray As String() = cUser.xData(f).Split(";")
                    ReDim Preserve tempUserarray(2)
                    For g2 As Integer = 0 To tempUserarray.Length - 1
                        If tempUserarray(g2) Is Nothing Then tempUserarray(g2) = String.Empty
                    Next
                    ' Each part is tested separately: an empty x2 removes its inline tag and
                    ' trailing space and deletes the lines holding "##xData" & f & "x2", while a
                    ' filled x2 skips straight to ReplaceHashNumber and the substitutions.
                    If String.IsNullOrEmpty(tempUserarray(2)) Then myReplaced = myReplaced.Replace("@@xData" & f.ToString() & "x2 ", tempUserarray(2))
                    If String.IsNullOrEmpty(tempUserarray(2)) Then myReplaced = ReplaceInTXT(myReplaced, "##xData" & f.ToString() & "x2")
                    If Not myReplaced Is Nothing Then myReplaced = ReplaceHashNumber(myReplaced, "xData" & f.ToString() & "x2", mySettings)
                    ' Substitutes the part itself into both tag forms; for an empty part this just
                    ' clears any tag the removal steps left behind.
                    myReplaced = myReplaced.Replace("@@xData" & f.ToString() & "x2", tempUserarray(2))
                    myReplaced = myReplaced.Replace("##xData" & f.ToString() & "x2", tempUserarray(2))

                    If String.IsNullOrEmpty(tempUserarray(1)) Then myReplaced = myReplaced.Replace("@@xData" & f.ToString() & "x1 ", tempUserarray(1))
                    If String.IsNullOrEmpty(tempUserarray(1)) Then myReplaced = ReplaceInTXT(myReplaced, "##xData" & f.ToString() & "x1")
                    If Not myReplaced Is Nothing Then myReplaced = ReplaceHashNumber(myReplaced, "xData" & f.ToString() & "x1", mySettings)
                    myReplaced = myReplaced.Replace("@@xData" & f.ToString() & "x1", tempUserarray(1))
                    myReplaced = myReplaced.Replace("##xData" & f.ToString() & "x1", tempUserarray(1))

                    If String.IsNullOrEmpty(tempUserarray(0)) Then myReplaced = myReplaced.Replace("@@xData" & f.ToString() & "x0 ", tempUserarray(0))
                    If String.IsNullOrEmpty(tempUserarray(0)) Then myReplaced = ReplaceInTXT(myReplaced, "##xData" & f.ToString() & "x0")
                    If Not myReplaced Is Nothing Then myReplaced = ReplaceHashNumber(myReplaced, "xData" & f.ToString() & "x0", mySettings)
                    myReplaced = myReplaced.Replace("@@xData" & f.ToString() & "x0", tempUserarray(0))
                    myReplaced = myReplaced.Replace("##xData" & f.ToString() & "x0", tempUserarray(0))
            End Select
            ' The bare tags take the full unsplit value, so "@@xData3" on "030;1234;56" inserts
            ' all three parts with their semicolons. The "#1" and "#2" forms get that same full
            ' value.
            myReplaced = myReplaced.Replace("@@xData" & f.ToString(), cUser.xData(f))

            myReplaced = myReplaced.Replace("##xData" & f.ToString(), cUser.xData(f))
            myReplaced = myReplaced.Replace("#1xData" & f.ToString(), cUser.xData(f))
            myReplaced = myReplaced.Replace("#2xData" & f.ToString(), cUser.xData(f))

        Next


        ' Normalises a Nothing result to "", so every path past the early checks returns a
        ' non-Nothing string.
        If myReplaced Is Nothing Then
            myReplaced = ""
        End If
        Return myReplaced
    End Function

    ''' <summary>
    ''' Remove Line in Text if Variable is empty
    ''' </summary>
    ''' <param name="str_Source">Text</param>
    ''' <param name="str_Var">Variable</param>
    ''' <returns>Text</returns>
    Shared Function ReplaceInTXT(ByVal str_Source As String, ByVal str_Var As String) As String
        'Delete complete line where existing variable is not found
        'variable in vorlage einlesen
        Try
            ' ReplaceInTXT deletes each line that contains str_Var. While FreeDemo is True no line
            ' is ever deleted, and the caller's later Replace calls only strip the tag text.
            If FreeDemo = True Then Return str_Source
            ' A Nothing input comes back as Nothing, which is why the caller guards some later
            ' calls.
            If str_Source Is Nothing Then Return str_Source

            ' Single-line text is left alone, so a tag on it is not removed here but only cleared
            ' by the caller's plain Replace.
            If (Not str_Source.IndexOf(Environment.NewLine) = -1) Then
                ' Each pass removes the whole line around the first occurrence, and with it that
                ' occurrence, so the loop ends once no line holds str_Var.
                While InStr(str_Source, str_Var) > 0
                    ' InStr is 1-based, so subtracting one gives the number of characters before
                    ' the match, which is also its 0-based index.
                    Dim int_str1 As Integer = InStr(str_Source, str_Var) - 1
                    Dim int_str2 As Integer
                    ' InStr rejects a start position below 1, so a match at the very start of the
                    ' text must search from position 1.
                    If int_str1 = 0 Then
                        int_str2 = InStr(1, str_Source, vbCrLf)
                    Else
                        ' Used as a 1-based start, int_str1 begins the search one character before
                        ' the match, so the first CRLF found is the one that ends the matched
                        ' line.
                        int_str2 = InStr(int_str1, str_Source, vbCrLf)
                    End If
                    ' No line break after the match: the removed line runs to the end of the text.
                    If int_str2 = 0 Then int_str2 = Len(str_Source) + 1
                    Dim str_tmp As String = str_Source
                    ' Keeps only the text before the match; this prefix is then searched for the
                    ' line break that opens the matched line.
                    str_Source = Microsoft.VisualBasic.Left(str_tmp, int_str1)
                    ' Reversing the prefix turns its last CRLF into LF CR, so int_str5 is how many
                    ' characters from the end of the prefix that line break sits.
                    Dim int_str5 As Integer = InStr(StrReverse(str_Source), vbLf & vbCr)
                    If int_str5 = 0 Then
                        ' No line break before the match means the match is on the first line.
                        ' Everything up to and including the CRLF that ends it is dropped, the +2
                        ' stepping over CR and LF: "##x" & vbCrLf & "B" becomes "B".
                        str_Source = Microsoft.VisualBasic.Mid(str_tmp, int_str2 + 2)
                    Else
                        ' Traced on "A" & vbCrLf & "B ##x" & vbCrLf & "C": int_str1 = 5, int_str2
                        ' = 9 and int_str5 = 3, so int_str1 becomes 5 - 3 - 1 = 1, the length of
                        ' the text before the preceding CRLF.
                        int_str1 = int_str1 - int_str5 - 1
                        ' Joins the part before the preceding CRLF to the part starting at the
                        ' CRLF after the match, so the example yields "A" & vbCrLf & "C". On the
                        ' last line int_str2 is past the end and only "A" is left.
                        str_Source = Microsoft.VisualBasic.Left(str_tmp, int_str1) & Microsoft.VisualBasic.Mid(str_tmp, int_str2)
                    End If
                End While
            End If
            Return str_Source
        Catch ex As Exception
            ' An exception returns the text as it stands at that moment, with the lines removed by
            ' earlier passes already gone.
            Return str_Source
        End Try
    End Function
End Class
