Option Strict Off
Option Explicit On

Imports System.Xml

Partial Public Class clsCISignXML

    ''' <summary>
    ''' Writes every value in settings to the XML file at IniFile, one Option element per value
    ''' under a single Optionen root, in the fixed order below. Any exception inside is caught and
    ''' shows only as a False return. When bNewSaveDate is True, which is the default,
    ''' settings.INI_SaveDateTimeUTC is overwritten with the current UTC time before it is saved.
    ''' </summary>
    Public Shared Function XMLWriterCISign(IniFile As String, settings As clsCISignSettings, Optional ByVal bNewSaveDate As Boolean = True) As Boolean
        ' All failures end in the Catch below, such as a bad path, missing access rights or a list
        ' that is Nothing. The caller gets no exception details, only False.
        Try
            ' The constructor creates the file at IniFile, or overwrites it if it already exists,
            ' so the old content is gone once this line succeeds. Encoding.Unicode writes UTF-16
            ' little-endian with a byte order mark, and WriteStartDocument declares utf-16 to
            ' match.
            Dim writer As XmlTextWriter = New XmlTextWriter(IniFile, System.Text.Encoding.Unicode)
            ' Indentation only adds whitespace between elements. Attribute values are written
            ' unchanged.
            writer.Formatting = Formatting.Indented
            ' Indentation is a count of IndentChar characters per nesting level. With the default
            ' space, each Option line sits four spaces in from the root. Only the layout changes
            ' here, so any XML parser reading the file sees the same elements and attribute
            ' values.
            writer.Indentation = 4
            ' The XML declaration has to come before every element, so this call must stay ahead
            ' of the root. If it is called after an element has started, the writer raises
            ' InvalidOperationException, and the Catch turns that into a False return.
            writer.WriteStartDocument()
            ' The root is opened here and stays open through all the following writes. Only the
            ' WriteEndElement after the last list loop closes it, so every Option element in
            ' between becomes a direct child of Optionen.
            writer.WriteStartElement("Optionen")
            ' Each Option is an empty element that carries exactly one attribute. The attribute
            ' name is the setting key and the value is its text, so adding a setting means adding
            ' another such element, not a new attribute on an existing one.
            writer.WriteStartElement("Option")
            ' This is a constant, independent of settings and of what the file held before. It is
            ' written first on every save.
            writer.WriteAttributeString("IniVersion", "6")
            ' An element that has attributes but no content is closed in short form, so each entry
            ' ends up as a self-closing Option tag. Every WriteStartElement in this method is
            ' matched by one WriteEndElement. Dropping one would nest all later entries inside the
            ' unclosed element.
            writer.WriteEndElement()
            ' ===============================================================================
            'Immer im Speicherdatum die UTC-Zeit mitschreiben
            ' ===============================================================================
            If bNewSaveDate = True Then
                ' UtcNow is read once so all six fields come from the same instant. Separate reads
                ' could fall on both sides of a change of second, day or year and give a stamp
                ' that never existed.
                Dim utcdate As Date = Date.UtcNow
                ' Builds dd.MM.yyyy HH:mm:ss by hand with zero padding, so the text does not
                ' depend on the current culture. For example, hour 9, minute 5 and second 0 become
                ' 09:05:00. The result is stored back into settings, so the caller sees the new
                ' stamp after the call, even if a later write fails.
                settings.INI_SaveDateTimeUTC = Format(utcdate.Day, "00") & "." & Format(utcdate.Month, "00") & "." & Format(utcdate.Year, "0000") & " " & Format(utcdate.Hour, "00") & ":" & Format(utcdate.Minute, "00") & ":" & Format(utcdate.Second, "00")
            End If
            ' The If block runs before this element opens, so the attribute below reads the stamp
            ' after it was refreshed. With the default argument, the file and settings therefore
            ' carry the same time.
            writer.WriteStartElement("Option")
            ' When bNewSaveDate is False, this writes whatever INI_SaveDateTimeUTC already holds,
            ' so re-saving can keep an earlier save time.
            writer.WriteAttributeString("SaveDateTimeUTC", settings.INI_SaveDateTimeUTC)
            ' With IniVersion closed first and SaveDateTimeUTC next, these two elements always
            ' lead the file, ahead of every other entry and of all the list entries.
            writer.WriteEndElement()
            ' Entries appear in the file in the order of these calls. Moving a block changes only
            ' the element order, not any key.
            writer.WriteStartElement("Option")
            ' Entries written with ToString call that method on the property's value. If such a
            ' property returned Nothing, the call would raise NullReferenceException. The save
            ' would then stop with False, and none of the entries after that point would be
            ' written.
            writer.WriteAttributeString("ModeAuto", settings.INI_ModeAuto.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ViewMode", settings.INI_ViewMode.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' The writer does not compare keys across elements. Two Option elements carrying the
            ' same key string would both be written without error, so each key string passed in
            ' this method has to be distinct to be found unambiguously.
            writer.WriteAttributeString("CheckID", settings.INI_CheckID.ToString)
            writer.WriteEndElement()
            '-----------------------------
            writer.WriteStartElement("Option")
            ' The dashed comment lines only group the source. They add nothing to the file, and
            ' the entries on both sides of them are siblings under the same root.
            writer.WriteAttributeString("UseActiveDirectory", settings.INI_UseActiveDirectory.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("NoCloudUpdate", settings.INI_NoCloudUpdate.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("OnlyDefaultProfile", settings.INI_OnlyDefaultProfile.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("DeleteOtherSignatures", settings.INI_DeleteOtherSignatures.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' Entries written without ToString pass the property directly to the String parameter.
            ' With Option Strict Off, a value of another type is converted at run time, and a
            ' conversion that fails ends the save like any other exception.
            writer.WriteAttributeString("DeleteIgnoreThisGroup", settings.INI_DeleteIgnoreThisGroup)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("SignaturesReadonly", settings.INI_SignaturesReadonly.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("DetectAccountAutomatic", settings.INI_DetectAccountAutomatic.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("DetectSendASotherUsers", settings.INI_DetectSendASotherUsers.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' LicenceFromCICloudPortal, UserFromCICloudPortal and IsCIPVerified are written from
            ' their current values in settings, like every other entry. Nothing here checks or
            ' recomputes them.
            writer.WriteAttributeString("LicenceFromCICloudPortal", settings.INI_LicenceFromCICloudPortal.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("UserFromCICloudPortal", settings.INI_UserFromCICloudPortal.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("IsCIPVerified", settings.INI_IsCIPVerified.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' Because CustomerID and WebCode go through ToString, the file holds only the text
            ' form of each value, whatever type the property has. The element records no type, so
            ' every entry in the file is plain text.
            writer.WriteAttributeString("CustomerID", settings.INI_CustomerID.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("WebCode", settings.INI_WebCode.ToString)
            writer.WriteEndElement()
            ''-----------------------------
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("TerminalServer", settings.INI_TerminalServer.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' The stored key is AllAccounts while the property is INI_Allacounts. The key string,
            ' not the property name, decides what the file contains.
            writer.WriteAttributeString("AllAccounts", settings.INI_Allacounts.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' The key AddxData2x1ToMemberOf is stored exactly as spelled, digits included. Digits
            ' are allowed in XML names after the first character, so the writer accepts it as it
            ' stands.
            writer.WriteAttributeString("AddxData2x1ToMemberOf", settings.INI_AddxData2x1ToMemberOf.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("DisallowUserChange", settings.INI_DisallowUserChange.ToString)
            writer.WriteEndElement()
            ' Every list loop runs from 0 to Count - 1, so an empty list writes no entries at all.
            ' The number in the key starts at 1, so three items give AccountData1, AccountData2
            ' and AccountData3. A list that is Nothing raises on Count, which ends the whole save
            ' with False.
            For i As Integer = 0 To settings.INI_3_DefAccountData.Count - 1
                ' The bound Count - 1 is evaluated once, when the For starts, so the number of
                ' AccountData entries is fixed at that moment. Each pass opens and closes its own
                ' element, which keeps every list item a separate sibling.
                writer.WriteStartElement("Option")
                ' The number is appended with CStr(i + 1). Each list restarts its own numbering at
                ' 1, so the prefix alone tells the lists apart.
                writer.WriteAttributeString("AccountData" & (CStr((i + 1))), settings.INI_3_DefAccountData(i))
                ' The numbers are not zero-padded. A list of twelve items gives AccountData1
                ' through AccountData12, and a plain text sort of those keys would put
                ' AccountData10 before AccountData2. In the file itself, the elements stay in
                ' numeric order.
                writer.WriteEndElement()
            Next

            ' DeploySubFolders is written after the AccountData entries, so its position in the
            ' file shifts with the number of account entries before it. Only its key, not a fixed
            ' position, identifies it.
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("DeploySubFolders", settings.INI_DeploySubFolders.ToString)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            ' The writer escapes attribute text. Characters such as an ampersand, a less-than sign
            ' or a double quote in the user name are stored as entity references, and they come
            ' back as the original characters when the file is parsed.
            writer.WriteAttributeString("UserName", settings.INI_Username)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("Quantity", settings.INI_Quantity.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' Serial is passed as text without ToString. In the file it looks the same as the
            ' converted values around it, because every value ends up as attribute text.
            writer.WriteAttributeString("Serial", settings.INI_Serial)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' The maintenance date goes out as whatever text the property holds. Unlike
            ' SaveDateTimeUTC, no formatting step runs here, so its layout is decided wherever the
            ' property was set.
            writer.WriteAttributeString("MaintenanceDate", settings.INI_MaintenanceDate)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("MaintenanceDuration", settings.INI_MaintenanceDuration.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' The key keeps the spelling QRImageZize, the same as the property. As with every
            ' entry, the key string itself is what is stored, so changing its spelling here would
            ' store a different key.
            writer.WriteAttributeString("QRImageZize", settings.INI_QRImageZize.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("QRXValue", settings.INI_QRXValue)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("QRUseNew", settings.INI_QRUseNew.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("QRAutoResize", settings.INI_QRAutoResize.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("QRTransparent", settings.INI_QRTransparent.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("QRReplaceUmlauts", settings.INI_QRReplaceUmlauts.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' The QR colour values are passed as they stand. Whatever text the two properties
            ' hold, including an empty string, becomes the attribute value, changed only by
            ' escaping.
            writer.WriteAttributeString("QRBackColor", settings.INI_QRBackColor)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("QRForeColor", settings.INI_QRForeColor)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("AddSignatureVersion", settings.INI_AddSignatureVersion.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("AddSignatureVText", settings.INI_AddSignatureVText)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("AddSignatureVComputername", settings.INI_AddSignatureVComputername.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("SetOWA", settings.INI_SetOWA.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("Protocol", settings.INI_Protocol)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ExchangeServer", settings.INI_ExchangeServer)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' UseAutoDiscover and AutoDiscoverUrl are saved as independent entries. The URL
            ' element is written whatever the flag holds, so the file keeps a stored URL even
            ' while the flag is off.
            writer.WriteAttributeString("UseAutoDiscover", settings.INI_UseAutoDiscover.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' A URL is ordinary attribute text. An ampersand in a query string, for example, is
            ' escaped on write, so the file stays well-formed XML.
            writer.WriteAttributeString("AutoDiscoverUrl", settings.INI_AutoDiscoverUrl)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' The key AutoAddSignature is fed from INI_autoaddsignature. XML names are
            ' case-sensitive, so the casing of the key string is what ends up in the file.
            writer.WriteAttributeString("AutoAddSignature", settings.INI_autoaddsignature)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("AutoAddSignatureOnReply", settings.INI_AutoAddSignatureOnReply.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' Every fixed entry is written on each successful save, even when its value is empty.
            ' The three proxy keys are therefore present in every file this method completes,
            ' whether or not a proxy is set.
            writer.WriteAttributeString("ProxyProtocol", settings.INI_ProxyProtocol)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ProxyServer", settings.INI_ProxyServer)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ProxyPort", settings.INI_ProxyPort)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ComputerAsUsername", settings.INI_ComputerAsUsername.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("Language", settings.INI_Language)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("SetFonts", settings.INI_SetFonts.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' The keys drop the numbered part of the property names, so INI_5_NotSaveThumnail is
            ' stored as NotSaveThumnail. The digit after INI_ in a property name never appears in
            ' any key written by this method.
            writer.WriteAttributeString("NotSaveThumnail", settings.INI_5_NotSaveThumnail.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("NotSavejpegPhoto", settings.INI_5_NotSavejpegPhoto.ToString)
            writer.WriteEndElement()
            'Exchange OOF
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("UpdateOoF", settings.INI_4_UpdateOoF.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("UseTxtforOOF", settings.INI_4_UseTxtforOOF.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("UpdateOoFHeader", settings.INI_4_UpdateOoFHeader)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CreateMacInfoFile", settings.INI_4_CreateMacInfoFile.ToString)
            writer.WriteEndElement()
            'Contact update
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("SetContact", settings.INI_4_SetContact.ToString)
            writer.WriteEndElement()
            'Delete Stationes and Theme Folder
            writer.WriteStartElement("Option")
            ' Delete_NewStationery and Delete_NewTheme keep their underscores. Underscores are
            ' valid in XML names, so the keys are written exactly as they appear.
            writer.WriteAttributeString("Delete_NewStationery", settings.INI_3_Delete_NewStationery.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("Delete_NewTheme", settings.INI_3_Delete_NewTheme.ToString)
            writer.WriteEndElement()
            'Set Registry Entries
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("DeleteRegKeySendPicturesWithDocument ", settings.INI_DeleteRegKeySendPicturesWithDocument.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("cbOffice2013SendPicturesWithDocument ", settings.INI_Office2013SendPicturesWithDocument.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("LdapUser", settings.INI_LdapUser)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("LdapPass", settings.INI_LdapPass)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("LdapAuth", settings.INI_LdapAuth)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("LdapKey", settings.INI_LdapKey)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("SQLConnection", settings.INI_SQLConnection)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("SQLPass", settings.INI_SQLPass)
            writer.WriteEndElement()
            'EXCHANGE
            writer.WriteStartElement("Option")
            ' ExchangeServerVersion is stored from its property as text, while FixExchangeVersion
            ' further down is written with ToString. They are separate keys, and nothing in this
            ' method keeps their values in step.
            writer.WriteAttributeString("ExchangeServerVersion", settings.INI_ExchangeServerVersion)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ExchangeFixVersion ", settings.INI_ExchangeFixVersion)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ExchangeImpersonate", settings.INI_ExchangeImpersonate.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ExchangeServerUser ", settings.INI_ExchangeServerUser)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ExchangeServerPass", settings.INI_ExchangeServerPass)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ExchangeServerDomain", settings.INI_ExchangeServerDomain)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("AuthenticationMode", settings.INI_AuthenticationMode)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' DisableRoamingSignatures is a single flag written once. The roaming entries near the
            ' end come from different properties and are saved separately from it.
            writer.WriteAttributeString("DisableRoamingSignatures", settings.INI_DisableRoamingSignatures.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' The Cloud-prefixed keys are distinct from the similarly named Exchange and EWS keys.
            ' Each group is written from its own properties and stored under its own names.
            writer.WriteAttributeString("SetCloud", settings.INI_SetCloud.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CloudAutoDiscover", settings.INI_CloudAutoDiscover.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CloudHostName", settings.INI_CloudHostName)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CloudUserExchangeAccount", settings.INI_CloudUserExchangeAccount)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CloudDomain", settings.INI_CloudDomain)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CloudJustForGroup", settings.INI_CloudJustForGroup)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CloudImpersonate", settings.INI_CloudImpersonate.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CloudUser", settings.INI_CloudUser)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CloudPass", settings.INI_CloudPass)
            writer.WriteEndElement()

            'GoogleMail
            writer.WriteStartElement("Option")
            ' The GoogleMail comment marks a group in the source only. SetGMail is written whether
            ' or not the other GMail entries hold values.
            writer.WriteAttributeString("SetGMail", settings.INI_SetGMail.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("GMailAccount", settings.INI_GMailAccount)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("GMailDomain", settings.INI_GMailDomain)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("GMailJustForGroup", settings.INI_GMailJustForGroup)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("GMailSettingsExePath", settings.INI_GMailSettingsExePath)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("FixExchangeVersion", settings.INI_FixExchangeVersion.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' AllowUserData and UserDataPath are saved as two independent entries. The path is
            ' written whatever the flag holds, so its value stays in the file across saves while
            ' the flag is off.
            writer.WriteAttributeString("AllowUserData", settings.INI_AllowUserData.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' Path values are written as plain text. Backslashes need no escaping in XML, so a
            ' Windows path appears in the file exactly as the property holds it.
            writer.WriteAttributeString("UserDataPath", settings.INI_UserDataPath)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("UserExchangeAccount", settings.INI_UserExchangeAccount)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ExchangeLanguage", settings.INI_ExchangeLanguage)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("TemplatePath", settings.INI_TemplatePath)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("OnlyIfInGroup", settings.INI_OnlyIfInGroup.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("JustDeploySignatures", settings.INI_JustDeploySignatures.ToString)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("MailLogsOverMail", settings.INI_MailLogsOverMail.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' The key is MailStatisticByMail although the property is INI_MailStatisticOverMail.
            ' Renaming either one does not change the other.
            writer.WriteAttributeString("MailStatisticByMail", settings.INI_MailStatisticOverMail.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("MailOnlyOnError", settings.INI_MailOnlyOnError.ToString)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("LowerCaseMail", settings.INI_LowerCaseMail.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("LowerCaseSignature", settings.INI_LowerCaseSignature.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("SetReg", settings.INI_SetReg.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("Ioc", settings.INI_Ioc.ToString)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("NoAdExit", settings.INI_NoAdExit.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("NoExchAdd", settings.INI_NoExchAdd.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("UseExchHSN", settings.INI_UseExchHSN.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("UseUnicodeManually", settings.INI_UseUnicodeManually.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("Nosplash", settings.INI_Nosplash.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' Debug and DebugOnlyErrors are written as two separate keys. This method imposes no
            ' relation between them and saves each value as it stands.
            writer.WriteAttributeString("Debug", settings.INI_Debug.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("DebugOnlyErrors", settings.INI_DebugOnlyErrors.ToString)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("RemovePictureInOwa", settings.INI_RemovePictureInOwa.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("DoNotDeleteOWASig", settings.INI_DoNotDeleteOWASig.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("LSSTemplateForOwaOnly", settings.INI_LSSTemplateForOwaOnly.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("UseTxtforOWA", settings.INI_UseTxtforOWA.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' The OWA start and end tag values may contain angle brackets. The writer escapes them
            ' inside the attribute, so markup in these values cannot break the file's structure.
            writer.WriteAttributeString("UseTxtforOWAStartTag", settings.INI_UseTxtforOWAStartTag)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("UseTxtforOWAEndTag", settings.INI_UseTxtforOWAEndTag)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("LSSTemplate", settings.INI_LSSTemplate)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("OWAJustForGroup", settings.INI_OWAJustForGroup)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("OnScreenDebug", settings.INI_OnScreenDebug.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' OSDTime is passed without ToString, so the file stores the text the property holds.
            ' No numeric formatting is applied in this method.
            writer.WriteAttributeString("OSDTime", settings.INI_OSDTime)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("DBPath", settings.INI_DBPath)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("Replace2", settings.INI_Replace2)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("PathForMultiUserSignatures", settings.INI_PathForMultiUserSignatures)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("NoLog", settings.INI_NoLog.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CreateMultiFilesStartsWith", settings.INI_CreateMultiFilesStartsWith)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CreateMultiFilesContains", settings.INI_CreateMultiFilesContains)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CreateFilesInMultipleLanguage", settings.INI_CreateFilesInMultipleLanguage)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("MFSCreate", settings.INI_MFSCreate.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("MFCCreate", settings.INI_MFCCreate.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("MFECreate", settings.INI_MFECreate.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' The separator values SepStart through SepArray are written as they stand apart from
            ' escaping. Leading and trailing spaces in them are kept in the attribute text.
            writer.WriteAttributeString("SepStart", settings.INI_SepStart)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("SepMidS", settings.INI_SepMidS)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("SepMidE", settings.INI_SepMidE)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("SepEnd", settings.INI_SepEnd)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("SepArray", settings.INI_SepArray)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' Rac, Rbc, Racf and the two FTT keys are each stored from their own property. The
            ' similarly named DefRacf and DefRbcf entries near the end are separate, numbered keys
            ' written by loops.
            writer.WriteAttributeString("RacFTT", settings.INI_RacFTT)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("RbcFTT", settings.INI_RbcFTT)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("Rbc", settings.INI_Rbc)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("Rac", settings.INI_Rac)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("Racf", settings.INI_Racf)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' The key is written as Rtftag, with a lower-case t, while the property is INI_RtfTag.
            ' Because XML names are case-sensitive, changing the casing here changes the stored
            ' key.
            writer.WriteAttributeString("Rtftag", settings.INI_RtfTag)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("Logfile", settings.INI_Logfile)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("OtherDomain", settings.INI_OtherDomain)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ExternalPicturePath", settings.INI_ExternalPicturePath)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("Intern", settings.INI_Intern)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("Osp", settings.INI_Osp)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("RenameTo", settings.INI_RenameTo)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("Addb", settings.INI_Addb.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CreateRtfFromHtm", settings.INI_CreateRtfFromHtm.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ProcessBaseUser", settings.INI_ProcessBaseUser.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("EWSWhileUserNotinAD", settings.INI_EWSWhileUserNotinAD.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ExitEWSifAD", settings.INI_ExitEWSifAD.ToString)
            writer.WriteEndElement()
            ' Exchange Web Services
            writer.WriteStartElement("Option")
            ' The Exchange Web Services comment marks a source group only. EWSIsConfigured is
            ' written first in that group, but nothing here makes the other EWS entries depend on
            ' it, and all of them are written whatever its value.
            writer.WriteAttributeString("EWSIsConfigured", settings.INI_EWSIsConfigured.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("EWSSyncUsers", settings.INI_EWSSyncUsers.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("EWSXML", settings.INI_EWSXML.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' AD2ContactLastSyncDate is written as the text the property holds. Unlike
            ' SaveDateTimeUTC, it is never refreshed here, so a save repeats whatever value the
            ' property already has.
            writer.WriteAttributeString("AD2ContactLastSyncDate", settings.INI_AD2ContactLastSyncDate)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("AdController", settings.INI_AdController)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("EWSMail", settings.INI_EWSMail)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("EWSServerUrl", settings.INI_EWSServerUrl)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("EWSUseSSL", settings.INI_EWSUseSSL.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("EWSOnCloud", settings.INI_EWSOnCloud.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("EWSMailboxUser", settings.INI_EWSMailboxUser.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("EWSMailboxPassword", settings.INI_EWSMailboxPassword.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("EWSuser", settings.INI_EWSuser)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("EWSpassword", settings.INI_EWSpassword)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("EWSdomain", settings.INI_EWSdomain)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("EWSJustForGroup", settings.INI_EWSJustForGroup)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("EWSOUser", settings.INI_EWSOUser.ToString)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("EWSSettingsUrl", settings.INI_EWSSettingsUrl)
            writer.WriteEndElement()
            'new version 3.0.0.0
            writer.WriteStartElement("Option")
            ' GALDisplay and the Picx entries are text values. PicxTop, PicxLeft, PicxWidth,
            ' PicxHeight and PicxQuality are written without any numeric conversion, so the file
            ' stores exactly the text each property returns.
            writer.WriteAttributeString("GALDisplay", settings.INI_GALDisplay)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("PicFromSig", settings.INI_PicFromSig)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("PicxTop", settings.INI_PicxTop)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("PicxLeft", settings.INI_PicxLeft)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("PicxWidth", settings.INI_PicxWidth)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("PicxHeight", settings.INI_PicxHeight)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("PicxQuality", settings.INI_PicxQuality)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' This entry uses CStr, Visual Basic's conversion function, instead of calling
            ' ToString on the value. Its text therefore follows the language's conversion rules
            ' rather than a method of the value's type.
            writer.WriteAttributeString("HandleImages2016", CStr(settings.INI_HandleImages2016))
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ExtensionsID", settings.INI_7_ExtensionsID)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("RoamingAddIndicator", settings.INI_7_RoamingAddIndicator)
            writer.WriteEndElement()
            writer.WriteStartElement("Option")
            ' RoamingAddValues is the last fixed entry. Every Option written after it comes from a
            ' loop, so the rest of the file grows with the list sizes and with AdAttributeLength
            ' and OwnVariablesLength.
            writer.WriteAttributeString("RoamingAddValues", settings.INI_7_RoamingAddValues)
            writer.WriteEndElement()

            ' The keys run EWSDefLocalToADAccount1 upward. An empty list writes nothing, and a
            ' list that is Nothing ends the save with False.
            For i As Integer = 0 To settings.INI_EWSDefLocalToADAccount.Count - 1
                ' Each For declares its own i, scoped to that loop, so reusing the name keeps the
                ' counters independent. Every loop starts again at index 0.
                writer.WriteStartElement("Option")
                ' In Visual Basic, .Item(i) and the plain (i) form used in the AccountData loop
                ' are the same call, so both styles read the list in the same way.
                writer.WriteAttributeString("EWSDefLocalToADAccount" & CStr(i + 1), settings.INI_EWSDefLocalToADAccount.Item(i))
                writer.WriteEndElement()
            Next
            ' The upper bound is inclusive, so AdAttributeLength is the last index written, not a
            ' count. A value of 5 writes six entries, DefmyADAttribute1 to DefmyADAttribute6.
            ' Unlike the list loops, this writes at least one entry for any value of zero or more,
            ' and a negative value writes nothing.
            For i As Integer = 0 To settings.AdAttributeLength
                ' The bound here comes from AdAttributeLength, not from a Count. The number of
                ' entries depends on that value alone, and if settings(i) raises for some index,
                ' the exception ends the save with False.
                writer.WriteStartElement("Option")
                ' settings(i) goes through the default indexed property of clsCISignSettings. The
                ' key uses i + 1, so index 0 is stored as DefmyADAttribute1.
                writer.WriteAttributeString("DefmyADAttribute" & CStr(i + 1), settings(i))
                writer.WriteEndElement()
            Next

            ' This has the same inclusive bound as the attribute loop above. OwnVariablesLength 3
            ' reads indexes 0 to 3 and writes DefmyOwnValues1 to DefmyOwnValues4, so
            ' INI_DefmyOwnValues must hold index OwnVariablesLength, or the call raises and the
            ' save returns False.
            For i As Integer = 0 To settings.OwnVariablesLength
                ' OwnVariablesLength is read once, when the loop starts. A change to it while the
                ' loop runs would not alter how many entries are written.
                writer.WriteStartElement("Option")
                writer.WriteAttributeString("DefmyOwnValues" & CStr(i + 1), settings.INI_DefmyOwnValues(i))
                writer.WriteEndElement()
            Next

            ' The remaining lists all use Count - 1 as their bound, so an empty list adds no
            ' elements and the file's entry count varies from save to save. For example, lists of
            ' 2, 0 and 3 items add five elements between them.
            For i As Integer = 0 To settings.INI_3_DefmyDeleteIfEmpty.Count - 1
                writer.WriteStartElement("Option")
                writer.WriteAttributeString("DefmyDeleteIfEmpty" & CStr(i + 1), settings.INI_3_DefmyDeleteIfEmpty.Item(i))
                writer.WriteEndElement()
            Next

            For i As Integer = 0 To settings.INI_5_DefReplaceInVariables.Count - 1
                writer.WriteStartElement("Option")
                writer.WriteAttributeString("DefReplaceInVariables" & CStr(i + 1), settings.INI_5_DefReplaceInVariables.Item(i))
                writer.WriteEndElement()
            Next

            ' Each loop finishes before the next one starts, so all DefReplaceByDate entries
            ' follow all DefReplaceInVariables entries. The two lists never interleave in the
            ' file.
            For i As Integer = 0 To settings.INI_5_DefReplaceByDate.Count - 1
                writer.WriteStartElement("Option")
                writer.WriteAttributeString("DefReplaceByDate" & CStr(i + 1), settings.INI_5_DefReplaceByDate.Item(i))
                writer.WriteEndElement()
            Next

            For i As Integer = 0 To settings.INI_3_DefDomainValues.Count - 1
                writer.WriteStartElement("Option")
                writer.WriteAttributeString("DefDomainValues" & CStr(i + 1), settings.INI_3_DefDomainValues.Item(i))
                writer.WriteEndElement()
            Next

            For i As Integer = 0 To settings.INI_3_DefReplaceByMemberOrOU.Count - 1
                writer.WriteStartElement("Option")
                writer.WriteAttributeString("DefReplaceByMemberOrOU" & CStr(i + 1), settings.INI_3_DefReplaceByMemberOrOU.Item(i))
                writer.WriteEndElement()
            Next

            For i As Integer = 0 To settings.INI_4_DefAutoGroup.Count - 1
                writer.WriteStartElement("Option")
                writer.WriteAttributeString("DefAutoGroup" & CStr(i + 1), settings.INI_4_DefAutoGroup.Item(i))
                writer.WriteEndElement()
            Next

            For i As Integer = 0 To settings.INI_3_DefRacfG.Count - 1
                writer.WriteStartElement("Option")
                ' Entries from INI_3_DefRacfG are saved as DefRacf1, DefRacf2 and so on, without
                ' the G of the property name.
                writer.WriteAttributeString("DefRacf" & CStr(i + 1), settings.INI_3_DefRacfG.Item(i))
                writer.WriteEndElement()
            Next

            For i As Integer = 0 To settings.INI_3_DefRbcfG.Count - 1
                writer.WriteStartElement("Option")
                ' Likewise, INI_3_DefRbcfG is saved as DefRbcf1, DefRbcf2 and so on.
                writer.WriteAttributeString("DefRbcf" & CStr(i + 1), settings.INI_3_DefRbcfG.Item(i))
                writer.WriteEndElement()
            Next

            For i As Integer = 0 To settings.INI_5_DefFormatRBC.Count - 1
                writer.WriteStartElement("Option")
                ' The keys use DefFormatRbc while the property is INI_5_DefFormatRBC. The casing
                ' in the key string is what is stored.
                writer.WriteAttributeString("DefFormatRbc" & CStr(i + 1), settings.INI_5_DefFormatRBC.Item(i))
                writer.WriteEndElement()
            Next

            For i As Integer = 0 To settings.INI_5_DefFormatRAC.Count - 1
                writer.WriteStartElement("Option")
                ' The keys use DefFormatRac while the property is INI_5_DefFormatRAC, for the same
                ' reason as the Rbc list above.
                writer.WriteAttributeString("DefFormatRac" & CStr(i + 1), settings.INI_5_DefFormatRAC.Item(i))
                writer.WriteEndElement()
            Next

            ' With DefCopyFiles holding four items, keys DefCopyFiles1 to DefCopyFiles4 are
            ' written. The next loop then starts its own keys at 1 again under a different prefix.
            For i As Integer = 0 To settings.INI_5_DefCopyFiles.Count - 1
                writer.WriteStartElement("Option")
                writer.WriteAttributeString("DefCopyFiles" & CStr(i + 1), settings.INI_5_DefCopyFiles.Item(i))
                writer.WriteEndElement()
            Next

            For i As Integer = 0 To settings.INI_3_DefmyMailServers.Count - 1
                writer.WriteStartElement("Option")
                writer.WriteAttributeString("DefmyMailServers" & CStr(i + 1), settings.INI_3_DefmyMailServers.Item(i))
                writer.WriteEndElement()
            Next

            ' RegFontKey entries have no Def prefix, unlike most of the lists around them. The
            ' prefix used here is all that tells these entries apart from the other lists.
            For i As Integer = 0 To settings.INI_3_RegFontKey.Count - 1
                writer.WriteStartElement("Option")
                writer.WriteAttributeString("RegFontKey" & CStr(i + 1), settings.INI_3_RegFontKey.Item(i))
                writer.WriteEndElement()
            Next

            For i As Integer = 0 To settings.INI_3_DefExceptions.Count - 1
                writer.WriteStartElement("Option")
                writer.WriteAttributeString("DefExceptions" & CStr(i + 1), settings.INI_3_DefExceptions.Item(i))
                writer.WriteEndElement()
            Next
            ' This is the last list written. Any entry added after it must still come before the
            ' root is closed, so that it lands inside Optionen.
            For i As Integer = 0 To settings.INI_7_DefExtensions.Count - 1
                writer.WriteStartElement("Option")
                writer.WriteAttributeString("DefExtensions" & CStr(i + 1), settings.INI_7_DefExtensions.Item(i))
                writer.WriteEndElement()
            Next
            ' Closes the Optionen root. It has to stay after the last Option so that every entry
            ' sits inside the single root element.
            writer.WriteEndElement()
            ' Close flushes buffered output and releases the file. Until then the file on disk may
            ' not hold the complete document.
            writer.Close()
            writer = Nothing
        Catch ex As Exception
            ' Once the constructor has run, the old file content is gone. A False return can
            ' therefore leave a file holding only part of the document, or an empty file.
            Return False
        End Try
        ' This is reached only when every write and the Close finished without an exception.
        Return True
    End Function

End Class
