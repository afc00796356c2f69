Imports System.IO
Imports System.Xml
Imports System.Security.Cryptography

Partial Public Class clsCISignXML

''' <summary>
''' Builds a settings object from the XML settings file. Only attributes of elements named "option",
''' in any case, are read. Each known attribute name sets one setting, and prefixed names such as
''' AccountName1 or DefCopyFiles2 fill arrays and lists. Settings whose attribute is absent keep the
''' value the new settings object starts with. The catch defaults apply only when a present value
''' fails to convert. The reader is closed before returning.
''' </summary>
Public Shared Function XMLReaderCISignReader(ByVal myXmlReader As XmlReader) As clsCISignSettings
        ' Parse the file and display each of the nodes.
        Dim newINI As New clsCISignSettings()

        ' The lists are emptied first so that they hold only entries read from this file, plus the
        ' converted entries appended after the loop. List entries are appended, so without this
        ' any starting content would mix with the file's entries.
        newINI.INI_3_DefAccountData.Clear()
        newINI.INI_3_DefmyDeleteIfEmpty.Clear()
        newINI.INI_5_DefReplaceInVariables.Clear()
        newINI.INI_5_DefReplaceByDate.Clear()
        newINI.INI_3_DefReplaceByMemberOrOU.Clear()
        newINI.INI_4_DefAutoGroup.Clear()
        newINI.INI_3_DefDomainValues.Clear()
        newINI.INI_3_DefRacfG.Clear()
        newINI.INI_3_DefRbcfG.Clear()
        newINI.INI_5_DefCopyFiles.Clear()
        newINI.INI_3_DefmyMailServers.Clear()
        newINI.INI_3_DefExceptions.Clear()
        newINI.INI_7_DefExtensions.Clear()
        newINI.INI_5_DefFormatRAC.Clear()
        newINI.INI_5_DefFormatRBC.Clear()
        ' The arrays INI_Version4_strAccountName, INI_Version4_strSignatureName,
        ' INI_Version4_strSignatureRFName, INI_DefmyADAttribute and INI_DefmyOwnValues are not
        ' emptied here. They keep the content the new settings object starts with until attributes
        ' below overwrite their slots or, for the three account arrays, resize them.
        newINI.INI_3_RegFontKey.Clear()

        ' INI_EWSDefLocalToADAccount is emptied for the same reason as the lists above. Only the
        ' EWSDefLocalToADAccount prefix branch adds to it, and neither conversion after the loop
        ' touches it.
        newINI.INI_EWSDefLocalToADAccount.Clear()

        ' myParameter is assigned only when the reader is on an Element node, and the attribute
        ' loop runs only inside that same case. It therefore holds the name of the element that
        ' owns the attributes being read.
        Dim myParameter As String
        Dim myName As String
        ' myValue is typed Object although an attribute value is text. Each Convert call below
        ' therefore uses its Object overload, which passes the string on to the same parsing the
        ' String overload uses.
        Dim myValue As Object
        ' Every member written with a leading dot inside this With block, such as .Read, .Name,
        ' .Value and .Close, belongs to the reader passed in. The method does not rewind it, so
        ' reading continues from wherever the caller left the reader.
        With myXmlReader
            ' Read moves to the next node in document order and returns False at the end of input,
            ' which ends the loop. Malformed XML makes Read throw an XmlException. Nothing here
            ' catches it, so it reaches the caller before the Close call after the loop runs.
            Do While (.Read())
                ' Only element, text and comment nodes are handled. Whitespace, end tags and the
                ' XML declaration pass through without effect.
                Select Case .NodeType

                    ' A self-closing <option .../> and an opening <option ...> both report
                    ' NodeType Element, so either form is read the same way. The matching end tag
                    ' arrives as an EndElement node and passes through the Select Case with no
                    ' effect.
                    Case XmlNodeType.Element

                        ' The element name is stored before the attribute loop. While the reader
                        ' sits on an attribute, .Name returns the attribute's name, not the
                        ' element's.
                        myParameter = .Name
                        ' Elements without attributes carry no settings and are skipped.
                        If .AttributeCount > 0 Then
                            ' MoveToNextAttribute leaves the reader on the last attribute. The
                            ' next Read still moves on to the following node in the document, so
                            ' no MoveToElement is needed.
                            Do While (.MoveToNextAttribute())
                                ' The attribute name keeps the case written in the file. The named
                                ' cases below compare it exactly, while the prefix tests in Case
                                ' Else lower-case it first.
                                myName = .Name
                                ' For an attribute, Value returns its text with character
                                ' references resolved. An ampersand written as &amp; in the file
                                ' therefore arrives here as a single ampersand.
                                myValue = .Value
                                ' Attributes of any element other than "option" are walked but
                                ' ignored.
                                Select Case myParameter.ToLower()

                                    ' Every option element in the file feeds the same settings
                                    ' object. When a named option appears on two option elements,
                                    ' the one read later overwrites the earlier value. Attributes
                                    ' that match a list prefix instead append one entry each time
                                    ' they appear.
                                    Case "option"
                                        ' Named options are matched with case-sensitive string
                                        ' comparison. "IniVersion" is recognised, but "iniversion"
                                        ' is not: it falls to Case Else, matches no prefix and is
                                        ' ignored. The list prefixes in Case Else are compared in
                                        ' lower case, so they match in any case.
                                        Select Case myName

                                            ' The conversions that depend on IniVersion run only
                                            ' after the whole document has been read. IniVersion
                                            ' may therefore appear anywhere in the file, before or
                                            ' after the options it affects. If it is absent,
                                            ' INI_Version keeps the value the settings object
                                            ' starts with.
                                            Case "IniVersion"
                                                Try
                                                    ' Convert.ToInt32 on text throws for empty or
                                                    ' non-numeric values. An unreadable version is
                                                    ' treated as 7, which also skips the conversions
                                                    ' after the loop.
                                                    newINI.INI_Version = Convert.ToInt32(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_Version = 7
                                                End Try

                                            ' The file's value survives only when its first 19
                                            ' characters parse in the day.month.year
                                            ' hour:minute:second layout. Text longer than 19
                                            ' characters also passes that check and is kept whole,
                                            ' trailing characters included.
                                            Case "SaveDateTimeUTC"
                                                Try
                                                    ' Convert.ToString returns the attribute text
                                                    ' unchanged, so the empty check below sees exactly
                                                    ' what the file holds.
                                                    newINI.INI_SaveDateTimeUTC = Convert.ToString(myValue)
                                                    If String.IsNullOrEmpty(newINI.INI_SaveDateTimeUTC) Then
                                                        ' Each of the three fallbacks in this case takes
                                                        ' DateTime.UtcNow, not local time, so a generated
                                                        ' value does not depend on the machine's time zone.
                                                        Dim myDate As DateTime = DateTime.UtcNow
                                                        ' This is an empty value, so the current UTC time is
                                                        ' stored in the same "dd.MM.yyyy HH:mm:ss" layout,
                                                        ' each part zero-padded. Day 5, month 3 and hour 7
                                                        ' give "05.03.… 07:…".
                                                        Dim newDateString As String = Format(myDate.Day, "00") & "." & Format(myDate.Month, "00") & "." & Format(myDate.Year, "0000") & " " & Format(myDate.Hour, "00") & ":" & Format(myDate.Minute, "00") & ":" & Format(myDate.Second, "00")
                                                        ' The generated text replaces the empty value, so
                                                        ' after this branch the setting holds a non-empty
                                                        ' string in the fixed layout.
                                                        newINI.INI_SaveDateTimeUTC = newDateString
                                                    Else
                                                        ' The substrings go to DateSerial and TimeSerial as
                                                        ' text and are converted to Integer implicitly, so a
                                                        ' non-numeric piece throws. DateSerial rolls an
                                                        ' out-of-range month or day into the next unit
                                                        ' instead of throwing. "05.13.2020 07:00:00"
                                                        ' therefore passes, and the text is kept as read.
                                                        Try
                                                            ' The stored text is expected as "dd.MM.yyyy
                                                            ' HH:mm:ss", 19 characters. Day, month and year sit
                                                            ' at offsets 0, 3 and 6, and hour, minute and second
                                                            ' at 11, 14 and 17. Building a date from these
                                                            ' pieces only checks the layout; when it succeeds,
                                                            ' the original string is kept as read. A shorter
                                                            ' string or non-numeric parts throw, and the catch
                                                            ' below stores the current UTC time instead.
                                                            Dim newDate As DateTime = DateSerial(newINI.INI_SaveDateTimeUTC.Substring(6, 4), newINI.INI_SaveDateTimeUTC.Substring(3, 2), newINI.INI_SaveDateTimeUTC.Substring(0, 2))
                                                            ' TimeSerial takes the pieces at offsets 11, 14 and
                                                            ' 17. For "05.03.2020 7:00:00", with the hour not
                                                            ' padded, Substring(11, 2) gives "7:", which is not
                                                            ' a number, so the catch runs. The string is also
                                                            ' one character short, so Substring(17, 2) could not
                                                            ' succeed either.
                                                            newDate.Add(TimeSerial(newINI.INI_SaveDateTimeUTC.Substring(11, 2), newINI.INI_SaveDateTimeUTC.Substring(14, 2), newINI.INI_SaveDateTimeUTC.Substring(17, 2)).TimeOfDay)
                                                        Catch exxx As Exception
                                                            ' A value written as "2020-03-05 07:00:00" fails
                                                            ' here. Substring(6, 4) gives "3-05", which does not
                                                            ' convert to a year, so the current UTC time
                                                            ' replaces it.
                                                            Dim myDate As DateTime = DateTime.UtcNow
                                                            Dim newDateString As String = Format(myDate.Day, "00") & "." & Format(myDate.Month, "00") & "." & Format(myDate.Year, "0000") & " " & Format(myDate.Hour, "00") & ":" & Format(myDate.Minute, "00") & ":" & Format(myDate.Second, "00")
                                                            ' This overwrites the text read from the file, so a
                                                            ' value in a different layout is not carried forward
                                                            ' in any form.
                                                            newINI.INI_SaveDateTimeUTC = newDateString
                                                        End Try
                                                    End If
                                                Catch ex As Exception
                                                    ' This is the outer fallback for any failure while
                                                    ' reading the value. It writes the current UTC time
                                                    ' in the same fixed layout, so later readers always
                                                    ' find a string of this form.
                                                    Dim myDate As DateTime = DateTime.UtcNow
                                                    Dim newDateString As String = Format(myDate.Day, "00") & "." & Format(myDate.Month, "00") & "." & Format(myDate.Year, "0000") & " " & Format(myDate.Hour, "00") & ":" & Format(myDate.Minute, "00") & ":" & Format(myDate.Second, "00")
                                                    newINI.INI_SaveDateTimeUTC = newDateString
                                                End Try

                                            ' Convert.ToBoolean accepts only "True" or "False", in
                                            ' any case and with surrounding spaces. "1", "0",
                                            ' "yes" or an empty value throw FormatException, and
                                            ' the option gets the catch value. For ModeAuto that
                                            ' value is True. The same holds for every boolean
                                            ' option below.
                                            Case "ModeAuto"
                                                Try
                                                    ' A file value of "yes" or "1" ends up True through
                                                    ' the catch, while "false" in any case ends up
                                                    ' False.
                                                    newINI.INI_ModeAuto = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    ' ModeAuto is one of 15 boolean options whose catch
                                                    ' value is True. The others are UseActiveDirectory,
                                                    ' OnlyDefaultProfile, AllAccounts,
                                                    ' AddxData2x1ToMemberOf, AutoAddSignatureOnReply,
                                                    ' AddSignatureVersion,
                                                    ' DeleteRegKeySendPicturesWithDocument,
                                                    ' cbOffice2013SendPicturesWithDocument,
                                                    ' DisableRoamingSignatures, CloudAutoDiscover,
                                                    ' SetReg, NoAdExit, EWSSyncUsers and EWSUseSSL.
                                                    ' Every other boolean option falls back to False, so
                                                    ' an unreadable value switches these 15 on and the
                                                    ' rest off.
                                                    newINI.INI_ModeAuto = True
                                                End Try

                                            Case "ViewMode"
                                                Try
                                                    ' Convert.ToInt32 accepts an optional sign and
                                                    ' surrounding spaces. "2" and " 2 " store 2. "2.0",
                                                    ' "" and "two" throw FormatException, and a number
                                                    ' beyond the Int32 range throws OverflowException;
                                                    ' each of these stores 0. The same parsing applies
                                                    ' to every integer option in this method.
                                                    newINI.INI_ViewMode = Convert.ToInt32(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_ViewMode = 0
                                                End Try

                                            Case "CheckID"
                                                Try
                                                    ' -1 is stored when CheckID is not a valid integer.
                                                    newINI.INI_CheckID = Convert.ToInt32(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_CheckID = -1
                                                End Try

                                            Case "UseActiveDirectory"
                                                Try
                                                    newINI.INI_UseActiveDirectory = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_UseActiveDirectory = True
                                                End Try

                                            Case "NoCloudUpdate"
                                                Try
                                                    newINI.INI_NoCloudUpdate = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_NoCloudUpdate = False
                                                End Try

                                            Case "OnlyDefaultProfile"
                                                Try
                                                    newINI.INI_OnlyDefaultProfile = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_OnlyDefaultProfile = True
                                                End Try

                                            Case "DeleteOtherSignatures"
                                                Try
                                                    newINI.INI_DeleteOtherSignatures = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_DeleteOtherSignatures = False
                                                End Try

                                            Case "DeleteIgnoreThisGroup"
                                                Try
                                                    newINI.INI_DeleteIgnoreThisGroup = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_DeleteIgnoreThisGroup = ""
                                                End Try

                                            Case "SignaturesReadonly"
                                                Try
                                                    newINI.INI_SignaturesReadonly = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_SignaturesReadonly = False
                                                End Try

                                            Case "DetectAccountAutomatic"
                                                Try
                                                    newINI.INI_DetectAccountAutomatic = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_DetectAccountAutomatic = False
                                                End Try

                                            Case "DetectSendASotherUsers"
                                                Try
                                                    newINI.INI_DetectSendASotherUsers = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_DetectSendASotherUsers = False
                                                End Try

                                            Case "LicenceFromCICloudPortal"
                                                Try
                                                    newINI.INI_LicenceFromCICloudPortal = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_LicenceFromCICloudPortal = False
                                                End Try

                                            Case "UserFromCICloudPortal"
                                                Try
                                                    newINI.INI_UserFromCICloudPortal = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_UserFromCICloudPortal = False
                                                End Try

                                            Case "IsCIPVerified"
                                                Try
                                                    newINI.INI_IsCIPVerified = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_IsCIPVerified = False
                                                End Try

                                            Case "WebCode"
                                                Try
                                                    newINI.INI_WebCode = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_WebCode = String.Empty
                                                End Try

                                            Case "CustomerID"
                                                Try
                                                    newINI.INI_CustomerID = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_CustomerID = String.Empty
                                                End Try

                                            Case "TerminalServer"
                                                Try
                                                    ' TerminalServer is read as text, not as a boolean.
                                                    ' A value of "True" is stored as the string "True".
                                                    newINI.INI_TerminalServer = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_TerminalServer = String.Empty
                                                End Try

                                            Case "AllAccounts"
                                                Try
                                                    ' The attribute AllAccounts writes the property
                                                    ' INI_Allacounts. The attribute text is matched
                                                    ' exactly, so only "AllAccounts" as written reaches
                                                    ' this case.
                                                    newINI.INI_Allacounts = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_Allacounts = True
                                                End Try

                                            Case "AddxData2x1ToMemberOf"
                                                Try
                                                    newINI.INI_AddxData2x1ToMemberOf = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_AddxData2x1ToMemberOf = True
                                                End Try

                                            Case "DisallowUserChange"
                                                Try
                                                    newINI.INI_DisallowUserChange = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_DisallowUserChange = False
                                                End Try

                                            Case "DeploySubFolders"
                                                Try
                                                    newINI.INI_DeploySubFolders = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_DeploySubFolders = False
                                                End Try

                                            Case "SetOWA"
                                                Try
                                                    newINI.INI_SetOWA = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_SetOWA = False
                                                End Try

                                            Case "Protocol"
                                                Try
                                                    ' The protocol text is stored as written, with no
                                                    ' check for a trailing "://". A value of "https" is
                                                    ' kept as "https".
                                                    newINI.INI_Protocol = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_Protocol = "http://"
                                                End Try

                                            Case "ExchangeServer"
                                                Try
                                                    newINI.INI_ExchangeServer = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_ExchangeServer = ""
                                                End Try

                                            Case "UseAutoDiscover"
                                                Try
                                                    newINI.INI_UseAutoDiscover = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_UseAutoDiscover = False
                                                End Try

                                            Case "AutoDiscoverUrl"
                                                Try
                                                    ' The URL is stored as text. It is not parsed or
                                                    ' checked for form here.
                                                    newINI.INI_AutoDiscoverUrl = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_AutoDiscoverUrl = ""
                                                End Try

                                            Case "AutoAddSignature"
                                                Try
                                                    ' AutoAddSignature is kept as text, not as a
                                                    ' boolean. The catch stores "1", and any other text,
                                                    ' such as "0" or "true", is stored as written.
                                                    newINI.INI_autoaddsignature = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_autoaddsignature = "1"
                                                End Try

                                            Case "AutoAddSignatureOnReply"
                                                Try
                                                    newINI.INI_AutoAddSignatureOnReply = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_AutoAddSignatureOnReply = True
                                                End Try

                                            Case "ProxyProtocol"
                                                Try
                                                    newINI.INI_ProxyProtocol = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_ProxyProtocol = "http://"
                                                End Try

                                            Case "ProxyServer"
                                                Try
                                                    newINI.INI_ProxyServer = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_ProxyServer = ""
                                                End Try

                                            Case "ProxyPort"
                                                Try
                                                    ' The port stays text. "8080", "" and "abc" are all
                                                    ' stored unchanged, and no range check happens here.
                                                    newINI.INI_ProxyPort = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_ProxyPort = ""
                                                End Try

                                            ' UseFBA and MixedMode are accepted and deliberately
                                            ' do nothing. Without these cases they would reach
                                            ' Case Else, where they match no prefix either.
                                            Case "UseFBA"

                                            Case "MixedMode"

                                            Case "ComputerAsUsername"
                                                Try
                                                    newINI.INI_ComputerAsUsername = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_ComputerAsUsername = False
                                                End Try

                                            Case "UserName"
                                                ' UserName, Quantity, Serial and MaintenanceDuration
                                                ' have no Try. A non-numeric Quantity or
                                                ' MaintenanceDuration ends the whole read with an
                                                ' exception.
                                                newINI.INI_Username = Convert.ToString(myValue)

                                            Case "Quantity"
                                                ' With no Try around it, "" or "ten" throws
                                                ' FormatException and "3000000000" throws
                                                ' OverflowException. Either one leaves the method at
                                                ' once, so later attributes are not read and the
                                                ' Close call after the loop is not reached.
                                                newINI.INI_Quantity = Convert.ToInt32(myValue)

                                            Case "Serial"
                                                ' The serial is stored as text. This method does not
                                                ' check its form.
                                                newINI.INI_Serial = Convert.ToString(myValue)

                                            Case "MaintenanceDate"
                                                Try
                                                    ' The attribute value is already text. A failure
                                                    ' here leaves MaintenanceDate unchanged.
                                                    newINI.INI_MaintenanceDate = myValue.ToString()
                                                Catch ex As Exception

                                                End Try

                                            Case "MaintenanceDuration"
                                                ' MaintenanceDuration must be a whole number. "12"
                                                ' stores 12, while "12 months" throws and ends the
                                                ' read, as a bad Quantity does.
                                                newINI.INI_MaintenanceDuration = Convert.ToInt32(myValue)

                                            Case "Language"
                                                Try
                                                    newINI.INI_Language = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_Language = "English"
                                                End Try

                                            Case "QRImageZize"
                                                Try
                                                    ' "10" and " 10 " store 10, since surrounding spaces
                                                    ' are allowed. "8.5" throws and the catch stores 8.
                                                    newINI.INI_QRImageZize = Convert.ToInt32(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_QRImageZize = 8
                                                End Try

                                            Case "QRXValue"
                                                Try
                                                    ' QRXValue is kept as text, so the decimal separator
                                                    ' written in the file is preserved. Nothing here
                                                    ' parses it as a number.
                                                    newINI.INI_QRXValue = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_QRXValue = "0,6"
                                                End Try

                                            Case "QRUseNew"
                                                Try
                                                    newINI.INI_QRUseNew = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_QRUseNew = False
                                                End Try

                                            Case "QRAutoResize"
                                                Try
                                                    newINI.INI_QRAutoResize = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_QRAutoResize = False
                                                End Try

                                            Case "QRTransparent"
                                                Try
                                                    newINI.INI_QRTransparent = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_QRTransparent = False
                                                End Try

                                            Case "QRReplaceUmlauts"
                                                Try
                                                    newINI.INI_QRReplaceUmlauts = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_QRReplaceUmlauts = False
                                                End Try

                                            Case "QRBackColor"
                                                Try
                                                    ' Both colour options are stored as raw text, and no
                                                    ' colour parsing happens in this method.
                                                    newINI.INI_QRBackColor = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_QRBackColor = ""
                                                End Try

                                            Case "QRForeColor"
                                                Try
                                                    newINI.INI_QRForeColor = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_QRForeColor = ""
                                                End Try

                                            Case "AddSignatureVersion"
                                                Try
                                                    newINI.INI_AddSignatureVersion = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_AddSignatureVersion = True
                                                End Try

                                            Case "AddSignatureVText"
                                                Try
                                                    ' The version text is stored as written. The catch
                                                    ' value "1.0" is used only on a conversion failure,
                                                    ' not for an empty attribute.
                                                    newINI.INI_AddSignatureVText = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_AddSignatureVText = "1.0"
                                                End Try

                                            Case "AddSignatureVComputername"
                                                Try
                                                    newINI.INI_AddSignatureVComputername = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_AddSignatureVComputername = False
                                                End Try

                                            Case "SetFonts"
                                                Try
                                                    newINI.INI_SetFonts = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_SetFonts = False
                                                End Try

                                            Case "NotSaveThumnail"
                                                Try
                                                    newINI.INI_5_NotSaveThumnail = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_5_NotSaveThumnail = False
                                                End Try

                                            Case "NotSavejpegPhoto"
                                                Try
                                                    newINI.INI_5_NotSavejpegPhoto = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_5_NotSavejpegPhoto = False
                                                End Try

                                            Case "UpdateOoF"
                                                Try
                                                    newINI.INI_4_UpdateOoF = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_4_UpdateOoF = False
                                                End Try

                                            Case "UseTxtforOOF"
                                                Try
                                                    newINI.INI_4_UseTxtforOOF = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_4_UseTxtforOOF = False
                                                End Try

                                            Case "UpdateOoFHeader"
                                                Try
                                                    ' The header text is stored as written, empty values
                                                    ' included.
                                                    newINI.INI_4_UpdateOoFHeader = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_4_UpdateOoFHeader = ""
                                                End Try

                                            Case "CreateMacInfoFile"
                                                Try
                                                    newINI.INI_4_CreateMacInfoFile = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_4_CreateMacInfoFile = False
                                                End Try

                                            Case "SetContact"
                                                Try
                                                    newINI.INI_4_SetContact = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_4_SetContact = False
                                                End Try

                                            Case "Delete_NewStationery"
                                                Try
                                                    newINI.INI_3_Delete_NewStationery = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_3_Delete_NewStationery = False
                                                End Try

                                            Case "Delete_NewTheme"
                                                Try
                                                    newINI.INI_3_Delete_NewTheme = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_3_Delete_NewTheme = False
                                                End Try

                                            Case "DeleteRegKeySendPicturesWithDocument"
                                                Try
                                                    newINI.INI_DeleteRegKeySendPicturesWithDocument = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_DeleteRegKeySendPicturesWithDocument = True
                                                End Try

                                            Case "cbOffice2013SendPicturesWithDocument"
                                                Try
                                                    ' The attribute name
                                                    ' cbOffice2013SendPicturesWithDocument differs from
                                                    ' the property it writes,
                                                    ' INI_Office2013SendPicturesWithDocument. Only the
                                                    ' attribute name, matched exactly, decides whether
                                                    ' this case runs.
                                                    newINI.INI_Office2013SendPicturesWithDocument = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_Office2013SendPicturesWithDocument = True
                                                End Try

                                            Case "LdapUser"
                                                Try
                                                    newINI.INI_LdapUser = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_LdapUser = ""
                                                End Try

                                            Case "LdapPass"
                                                Try
                                                    ' Credential values here and in the Exchange, Cloud,
                                                    ' Mail, SQL and EWS options are stored exactly as
                                                    ' read. This method applies no decoding or other
                                                    ' change to them.
                                                    newINI.INI_LdapPass = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_LdapPass = ""
                                                End Try

                                            Case "LdapAuth"
                                                Try
                                                    newINI.INI_LdapAuth = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_LdapAuth = ""
                                                End Try

                                            Case "LdapKey"
                                                Try
                                                    newINI.INI_LdapKey = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_LdapKey = ""
                                                End Try

                                            Case "SQLConnection"
                                                Try
                                                    ' The connection text is stored whole. This method
                                                    ' does not split or check it.
                                                    newINI.INI_SQLConnection = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_SQLConnection = ""
                                                End Try

                                            Case "SQLPass"
                                                Try
                                                    newINI.INI_SQLPass = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_SQLPass = ""
                                                End Try

                                            Case "ExchangeServerVersion"
                                                Try
                                                    newINI.INI_ExchangeServerVersion = Convert.ToString(myValue)
                                                    ' "2008" is folded into "2007" and "2011" into
                                                    ' "2010". Code reading this setting therefore only
                                                    ' sees the base version values. Any other text is
                                                    ' kept as written.
                                                    If newINI.INI_ExchangeServerVersion = "2008" Then newINI.INI_ExchangeServerVersion = "2007"
                                                    If newINI.INI_ExchangeServerVersion = "2011" Then newINI.INI_ExchangeServerVersion = "2010"
                                                Catch ex As Exception
                                                    ' The catch value "2003" is stored as is. The
                                                    ' folding of 2008 and 2011 above runs only on the
                                                    ' file's value.
                                                    newINI.INI_ExchangeServerVersion = "2003"
                                                End Try

                                            Case "ExchangeImpersonate"
                                                Try
                                                    newINI.INI_ExchangeImpersonate = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_ExchangeImpersonate = False
                                                End Try

                                            Case "ExchangeFixVersion"
                                                Try
                                                    ' ExchangeFixVersion is kept as text, unlike the
                                                    ' separate FixExchangeVersion option further down,
                                                    ' which is parsed as an integer with -1 as its catch
                                                    ' value.
                                                    newINI.INI_ExchangeFixVersion = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_ExchangeFixVersion = ""
                                                End Try

                                            Case "ExchangeServerUser"
                                                Try
                                                    newINI.INI_ExchangeServerUser = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_ExchangeServerUser = ""
                                                End Try

                                            Case "ExchangeServerPass"
                                                Try
                                                    newINI.INI_ExchangeServerPass = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_ExchangeServerPass = ""
                                                End Try

                                            Case "ExchangeServerDomain"
                                                Try
                                                    newINI.INI_ExchangeServerDomain = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_ExchangeServerDomain = ""
                                                End Try

                                            Case "AuthenticationMode"
                                                Try
                                                    newINI.INI_AuthenticationMode = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    ' Only a conversion failure stores "NTLM". An empty
                                                    ' attribute stores an empty string, and any other
                                                    ' text is kept without being checked against a set
                                                    ' of modes.
                                                    newINI.INI_AuthenticationMode = "NTLM"
                                                End Try

                                            Case "DisableRoamingSignatures"
                                                Try
                                                    newINI.INI_DisableRoamingSignatures = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_DisableRoamingSignatures = True
                                                End Try

                                            Case "SetCloud"
                                                Try
                                                    newINI.INI_SetCloud = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_SetCloud = False
                                                End Try

                                            Case "CloudAutoDiscover"
                                                Try
                                                    newINI.INI_CloudAutoDiscover = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_CloudAutoDiscover = True
                                                End Try

                                            Case "CloudHostName"
                                                Try
                                                    newINI.INI_CloudHostName = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_CloudHostName = ""
                                                End Try

                                            Case "CloudUserExchangeAccount"
                                                Try
                                                    newINI.INI_CloudUserExchangeAccount = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_CloudUserExchangeAccount = ""
                                                End Try

                                            Case "CloudDomain"
                                                Try
                                                    newINI.INI_CloudDomain = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_CloudDomain = ""
                                                End Try

                                            Case "CloudJustForGroup"
                                                Try
                                                    ' The group text is stored as one string. No
                                                    ' splitting on the array separator happens here,
                                                    ' even though SepArray is read in this same loop.
                                                    newINI.INI_CloudJustForGroup = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_CloudJustForGroup = ""
                                                End Try

                                            Case "CloudImpersonate"
                                                Try
                                                    newINI.INI_CloudImpersonate = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_CloudImpersonate = False
                                                End Try

                                            Case "CloudUser"
                                                Try
                                                    newINI.INI_CloudUser = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_CloudUser = ""
                                                End Try

                                            Case "CloudPass"
                                                Try
                                                    newINI.INI_CloudPass = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_CloudPass = ""
                                                End Try

                                            Case "SetGMail"
                                                Try
                                                    newINI.INI_SetGMail = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_SetGMail = False
                                                End Try

                                            Case "GMailAccount"
                                                Try
                                                    newINI.INI_GMailAccount = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_GMailAccount = ""
                                                End Try

                                            Case "GMailDomain"
                                                Try
                                                    newINI.INI_GMailDomain = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_GMailDomain = ""
                                                End Try

                                            Case "GMailJustForGroup"
                                                Try
                                                    newINI.INI_GMailJustForGroup = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_GMailJustForGroup = ""
                                                End Try

                                            Case "GMailSettingsExePath"
                                                Try
                                                    ' The path is stored as written. It is not checked
                                                    ' for existence or form here.
                                                    newINI.INI_GMailSettingsExePath = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_GMailSettingsExePath = ""
                                                End Try

                                            Case "FixExchangeVersion"
                                                Try
                                                    ' -1 is stored when FixExchangeVersion is not a
                                                    ' valid integer.
                                                    newINI.INI_FixExchangeVersion = Convert.ToInt32(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_FixExchangeVersion = -1
                                                End Try

                                            Case "AllowUserData"
                                                Try
                                                    newINI.INI_AllowUserData = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_AllowUserData = False
                                                End Try

                                            Case "UserDataPath"
                                                Try
                                                    newINI.INI_UserDataPath = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_UserDataPath = ""
                                                End Try

                                            Case "UserExchangeAccount"
                                                Try
                                                    newINI.INI_UserExchangeAccount = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_UserExchangeAccount = ""
                                                End Try

                                            Case "ExchangeLanguage"
                                                Try
                                                    newINI.INI_ExchangeLanguage = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    ' The language is kept as text, and the catch value
                                                    ' "1031" is a string too, not an integer.
                                                    newINI.INI_ExchangeLanguage = "1031"
                                                End Try

                                            Case "TemplatePath"
                                                Try
                                                    ' The template path is stored as written, and
                                                    ' nothing in this method opens it or checks that it
                                                    ' exists.
                                                    newINI.INI_TemplatePath = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_TemplatePath = ""
                                                End Try

                                            Case "OnlyIfInGroup"
                                                Try
                                                    newINI.INI_OnlyIfInGroup = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_OnlyIfInGroup = False
                                                End Try
                                            Case "JustDeploySignatures"
                                                Try
                                                    newINI.INI_JustDeploySignatures = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_JustDeploySignatures = False
                                                End Try

                                            Case "MailLogsOverMail"
                                                Try
                                                    newINI.INI_MailLogsOverMail = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_MailLogsOverMail = False
                                                End Try

                                            Case "MailOnlyOnError"
                                                Try
                                                    newINI.INI_MailOnlyOnError = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_MailOnlyOnError = False
                                                End Try

                                            Case "MailStatisticByMail"
                                                Try
                                                    ' The attribute MailStatisticByMail writes the
                                                    ' property INI_MailStatisticOverMail. The names
                                                    ' differ, so a search for one does not find the
                                                    ' other.
                                                    newINI.INI_MailStatisticOverMail = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_MailStatisticOverMail = False
                                                End Try

                                            Case "MailServer"
                                                Try
                                                    ' MailServer and the five Mail options after it are
                                                    ' stored here and also feed the version 5 conversion
                                                    ' after the loop. That conversion runs once the
                                                    ' whole document is read, so these attributes may
                                                    ' appear in any order.
                                                    newINI.INI_MailServer = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_MailServer = ""
                                                End Try

                                            Case "MailUser"
                                                Try
                                                    newINI.INI_MailUser = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_MailUser = ""
                                                End Try

                                            Case "MailPass"
                                                Try
                                                    newINI.INI_MailPass = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_MailPass = ""
                                                End Try

                                            Case "MailFrom"
                                                Try
                                                    newINI.INI_MailFrom = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_MailFrom = ""
                                                End Try

                                            Case "MailTo"
                                                Try
                                                    newINI.INI_MailTo = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_MailTo = ""
                                                End Try

                                            Case "MailSubject"
                                                Try
                                                    ' The subject also ends up in the converted mail
                                                    ' server entry after the loop. A ';' inside it is
                                                    ' joined without escaping and adds a field there.
                                                    newINI.INI_MailSubject = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_MailSubject = ""
                                                End Try

                                            Case "LowerCaseMail"
                                                Try
                                                    newINI.INI_LowerCaseMail = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_LowerCaseMail = False
                                                End Try

                                            Case "LowerCaseSignature"
                                                Try
                                                    newINI.INI_LowerCaseSignature = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_LowerCaseSignature = False
                                                End Try

                                            Case "SetReg"
                                                Try
                                                    newINI.INI_SetReg = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_SetReg = True
                                                End Try

                                            Case "Ioc"
                                                Try
                                                    newINI.INI_Ioc = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_Ioc = False
                                                End Try

                                            Case "NoAdExit"
                                                Try
                                                    newINI.INI_NoAdExit = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_NoAdExit = True
                                                End Try

                                            Case "NoExchAdd"
                                                Try
                                                    newINI.INI_NoExchAdd = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_NoExchAdd = False
                                                End Try

                                            Case "UseExchHSN"
                                                Try
                                                    newINI.INI_UseExchHSN = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_UseExchHSN = False
                                                End Try

                                            Case "UseUnicodeManually"
                                                Try
                                                    ' UseUnicodeManually sets both the manual flag and
                                                    ' the effective Unicode flag to the same value,
                                                    ' including on the fallback path.
                                                    newINI.INI_UseUnicode = Convert.ToBoolean(myValue)
                                                    newINI.INI_UseUnicodeManually = newINI.INI_UseUnicode
                                                Catch ex As Exception
                                                    newINI.INI_UseUnicode = False
                                                    newINI.INI_UseUnicodeManually = newINI.INI_UseUnicode
                                                End Try

                                            Case "Nosplash"
                                                Try
                                                    newINI.INI_Nosplash = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_Nosplash = False
                                                End Try

                                            Case "Debug"
                                                Try
                                                    newINI.INI_Debug = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_Debug = False
                                                End Try

                                            Case "DebugOnlyErrors"
                                                Try
                                                    newINI.INI_DebugOnlyErrors = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_DebugOnlyErrors = False
                                                End Try

                                            Case "RemovePictureInOwa"
                                                Try
                                                    newINI.INI_RemovePictureInOwa = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_RemovePictureInOwa = False
                                                End Try

                                            Case "DoNotDeleteOWASig"
                                                Try
                                                    newINI.INI_DoNotDeleteOWASig = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_DoNotDeleteOWASig = False
                                                End Try

                                            Case "LSSTemplateForOwaOnly"
                                                Try
                                                    newINI.INI_LSSTemplateForOwaOnly = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_LSSTemplateForOwaOnly = False
                                                End Try

                                            Case "LSSTemplate"
                                                Try
                                                    newINI.INI_LSSTemplate = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_LSSTemplate = ""
                                                End Try

                                            Case "OWAJustForGroup"
                                                Try
                                                    newINI.INI_OWAJustForGroup = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_OWAJustForGroup = ""
                                                End Try

                                            Case "OnScreenDebug"
                                                Try
                                                    newINI.INI_OnScreenDebug = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_OnScreenDebug = False
                                                End Try

                                            Case "UseTxtforOWA"
                                                Try
                                                    newINI.INI_UseTxtforOWA = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_UseTxtforOWA = False
                                                End Try

                                            Case "UseTxtforOWAStartTag"
                                                Try
                                                    ' The start tag is stored exactly as written, angle
                                                    ' brackets and spaces included. No trimming happens.
                                                    newINI.INI_UseTxtforOWAStartTag = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_UseTxtforOWAStartTag = ""
                                                End Try
                                                ' Whichever path ran above, this leaves the start
                                                ' tag as a string and never Nothing, empty when the
                                                ' attribute was empty.
                                                If String.IsNullOrEmpty(newINI.INI_UseTxtforOWAStartTag) Then newINI.INI_UseTxtforOWAStartTag = ""

                                            Case "UseTxtforOWAEndTag"
                                                Try
                                                    newINI.INI_UseTxtforOWAEndTag = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_UseTxtforOWAEndTag = ""
                                                End Try
                                                ' The end tag gets the same treatment as the start
                                                ' tag, so after their cases run both hold strings,
                                                ' possibly empty.
                                                If String.IsNullOrEmpty(newINI.INI_UseTxtforOWAEndTag) Then newINI.INI_UseTxtforOWAEndTag = ""

                                            Case "OSDTime"
                                                Try
                                                    ' The value is passed through CInt and back to text
                                                    ' to normalise it to a whole number of seconds. For
                                                    ' example, "007" is stored as "7". Text that CInt
                                                    ' cannot convert falls back to "10".
                                                    newINI.INI_OSDTime = Convert.ToString(CInt(Convert.ToString(myValue)))
                                                Catch ex As Exception
                                                    ' "10" is stored as text, matching the string type
                                                    ' the normal path produces through Convert.ToString.
                                                    newINI.INI_OSDTime = "10"
                                                End Try

                                            Case "DBPath"
                                                Try
                                                    newINI.INI_DBPath = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_DBPath = ""
                                                End Try

                                            Case "Replace2"
                                                Try
                                                    newINI.INI_Replace2 = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_Replace2 = ""
                                                End Try

                                            Case "PathForMultiUserSignatures"
                                                Try
                                                    newINI.INI_PathForMultiUserSignatures = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_PathForMultiUserSignatures = ""
                                                End Try

                                            Case "NoLog"
                                                Try
                                                    newINI.INI_NoLog = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_NoLog = False
                                                End Try

                                            Case "CreateMultiFilesStartsWith"
                                                Try
                                                    ' The text is stored whole. Neither this option nor
                                                    ' the two after it is split into parts here.
                                                    newINI.INI_CreateMultiFilesStartsWith = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_CreateMultiFilesStartsWith = ""
                                                End Try

                                            Case "CreateMultiFilesContains"
                                                Try
                                                    newINI.INI_CreateMultiFilesContains = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_CreateMultiFilesContains = ""
                                                End Try

                                            Case "CreateFilesInMultipleLanguage"
                                                Try
                                                    newINI.INI_CreateFilesInMultipleLanguage = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_CreateFilesInMultipleLanguage = ""
                                                End Try

                                            Case "MFSCreate"
                                                Try
                                                    newINI.INI_MFSCreate = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_MFSCreate = False
                                                End Try

                                            Case "MFCCreate"
                                                Try
                                                    newINI.INI_MFCCreate = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_MFCCreate = False
                                                End Try

                                            Case "MFECreate"
                                                Try
                                                    newINI.INI_MFECreate = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_MFECreate = False
                                                End Try

                                            Case "SepStart"
                                                Try
                                                    newINI.INI_SepStart = Convert.ToString(myValue)
                                                    ' The separators are never left empty. An empty
                                                    ' attribute is replaced with "-", so code that
                                                    ' splits or joins on them always has a delimiter.
                                                    If String.IsNullOrEmpty(newINI.INI_SepStart) Then newINI.INI_SepStart = "-"
                                                Catch ex As Exception
                                                    newINI.INI_SepStart = "-"
                                                End Try

                                            Case "SepMidS"
                                                Try
                                                    newINI.INI_SepMidS = Convert.ToString(myValue)
                                                    ' SepMidS, SepMidE and SepEnd follow the SepStart
                                                    ' rule: an empty or unconvertible value becomes "-".
                                                    ' A value made of one or more spaces is not empty,
                                                    ' so it is kept as a space separator.
                                                    If String.IsNullOrEmpty(newINI.INI_SepMidS) Then newINI.INI_SepMidS = "-"
                                                Catch ex As Exception
                                                    newINI.INI_SepMidS = "-"
                                                End Try

                                            Case "SepMidE"
                                                Try
                                                    newINI.INI_SepMidE = Convert.ToString(myValue)
                                                    If String.IsNullOrEmpty(newINI.INI_SepMidE) Then newINI.INI_SepMidE = "-"
                                                Catch ex As Exception
                                                    newINI.INI_SepMidE = "-"
                                                End Try

                                            Case "SepEnd"
                                                Try
                                                    newINI.INI_SepEnd = Convert.ToString(myValue)
                                                    If String.IsNullOrEmpty(newINI.INI_SepEnd) Then newINI.INI_SepEnd = "-"
                                                Catch ex As Exception
                                                    newINI.INI_SepEnd = "-"
                                                End Try

                                            Case "SepArray"
                                                Try
                                                    newINI.INI_SepArray = Convert.ToString(myValue)
                                                    ' The array separator gets ";" when the attribute is
                                                    ' empty or fails to convert.
                                                    If String.IsNullOrEmpty(newINI.INI_SepArray) Then newINI.INI_SepArray = ";"
                                                Catch ex As Exception
                                                    newINI.INI_SepArray = ";"
                                                End Try

                                            Case "RacFTT"
                                                Try
                                                    newINI.INI_RacFTT = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_RacFTT = ""
                                                End Try

                                            Case "RbcFTT"
                                                Try
                                                    newINI.INI_RbcFTT = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_RbcFTT = ""
                                                End Try

                                            Case "Rbc"
                                                Try
                                                    ' Rac, Rbc, Racf and the two FTT options are each
                                                    ' stored as a single string. The list forms come
                                                    ' from the DefRacf, DefRbcf, DefFormatRac and
                                                    ' DefFormatRbc prefixes in Case Else.
                                                    newINI.INI_Rbc = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_Rbc = ""
                                                End Try

                                            Case "Rac"
                                                Try
                                                    newINI.INI_Rac = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_Rac = ""
                                                End Try

                                            Case "Racf"
                                                Try
                                                    newINI.INI_Racf = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_Racf = ""
                                                End Try

                                            Case "Rtftag"
                                                Try
                                                    ' The attribute must be written "Rtftag". "RtfTag"
                                                    ' in the file does not match this case-sensitive
                                                    ' label, falls to Case Else, matches no prefix and
                                                    ' is ignored.
                                                    newINI.INI_RtfTag = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_RtfTag = ""
                                                End Try

                                            Case "Logfile"
                                                Try
                                                    ' The log file path is stored as written. This
                                                    ' method does not create or open the file.
                                                    newINI.INI_Logfile = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_Logfile = ""
                                                End Try

                                            Case "OtherDomain"
                                                Try
                                                    newINI.INI_OtherDomain = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_OtherDomain = ""
                                                End Try

                                            Case "ExternalPicturePath"
                                                Try
                                                    ' The picture path is stored as written, with no
                                                    ' check that it exists.
                                                    newINI.INI_ExternalPicturePath = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_ExternalPicturePath = ""
                                                End Try

                                            Case "Intern"
                                                Try
                                                    newINI.INI_Intern = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_Intern = ""
                                                End Try

                                            Case "Osp"
                                                Try
                                                    newINI.INI_Osp = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_Osp = ""
                                                End Try

                                            Case "RenameTo"
                                                Try
                                                    newINI.INI_RenameTo = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_RenameTo = ""
                                                End Try

                                            Case "Addb"
                                                Try
                                                    newINI.INI_Addb = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_Addb = False
                                                End Try

                                            Case "CreateRtfFromHtm"
                                                Try
                                                    newINI.INI_CreateRtfFromHtm = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_CreateRtfFromHtm = False
                                                End Try

                                            Case "ProcessBaseUser"
                                                Try
                                                    newINI.INI_ProcessBaseUser = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_ProcessBaseUser = False
                                                End Try

                                            Case "EWSWhileUserNotinAD"
                                                Try
                                                    newINI.INI_EWSWhileUserNotinAD = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_EWSWhileUserNotinAD = False
                                                End Try

                                            Case "ExitEWSifAD"
                                                Try
                                                    newINI.INI_ExitEWSifAD = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_ExitEWSifAD = False
                                                End Try

                                            Case "EWSIsConfigured"
                                                Try
                                                    newINI.INI_EWSIsConfigured = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_EWSIsConfigured = False
                                                End Try

                                            Case "EWSSyncUsers"
                                                Try
                                                    newINI.INI_EWSSyncUsers = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_EWSSyncUsers = True
                                                End Try

                                            Case "EWSXML"
                                                Try
                                                    newINI.INI_EWSXML = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_EWSXML = False
                                                End Try

                                            Case "AD2ContactLastSyncDate"
                                                Try
                                                    ' Unlike SaveDateTimeUTC, this date text is not
                                                    ' checked against a layout. It is kept as written,
                                                    ' even when empty.
                                                    newINI.INI_AD2ContactLastSyncDate = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_AD2ContactLastSyncDate = ""
                                                End Try

                                            Case "AdController"
                                                Try
                                                    ' The controller name is stored as text and is not
                                                    ' resolved or contacted here.
                                                    newINI.INI_AdController = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_AdController = ""
                                                End Try

                                            Case "EWSMail"
                                                Try
                                                    newINI.INI_EWSMail = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_EWSMail = ""
                                                End Try

                                            Case "EWSServerUrl"
                                                Try
                                                    ' The server URL is stored as text. It is not
                                                    ' parsed, and nothing here checks it against
                                                    ' EWSUseSSL.
                                                    newINI.INI_EWSServerUrl = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_EWSServerUrl = ""
                                                End Try

                                            Case "EWSUseSSL"
                                                Try
                                                    newINI.INI_EWSUseSSL = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    ' A value such as "yes" or "1" reaches this catch
                                                    ' and turns SSL use on.
                                                    newINI.INI_EWSUseSSL = True
                                                End Try

                                            Case "EWSOnCloud"
                                                Try
                                                    newINI.INI_EWSOnCloud = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_EWSOnCloud = False
                                                End Try

                                            Case "EWSMailboxUser"
                                                Try
                                                    newINI.INI_EWSMailboxUser = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_EWSMailboxUser = ""
                                                End Try

                                            Case "EWSMailboxPassword"
                                                Try
                                                    newINI.INI_EWSMailboxPassword = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_EWSMailboxPassword = ""
                                                End Try

                                            Case "EWSuser"
                                                Try
                                                    newINI.INI_EWSuser = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_EWSuser = ""
                                                End Try

                                            Case "EWSpassword"
                                                Try
                                                    newINI.INI_EWSpassword = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_EWSpassword = ""
                                                End Try

                                            Case "EWSdomain"
                                                Try
                                                    newINI.INI_EWSdomain = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_EWSdomain = ""
                                                End Try

                                            Case "EWSJustForGroup"
                                                Try
                                                    newINI.INI_EWSJustForGroup = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_EWSJustForGroup = ""
                                                End Try

                                            Case "EWSOUser"
                                                Try
                                                    newINI.INI_EWSOUser = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_EWSOUser = False
                                                End Try

                                            Case "EWSSettingsUrl"
                                                Try
                                                    newINI.INI_EWSSettingsUrl = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_EWSSettingsUrl = String.Empty
                                                End Try

                                            Case "GALDisplay"
                                                Try
                                                    ' The file's text is stored without checking how
                                                    ' many ';'-separated values it has, so "16;12" is
                                                    ' kept as two values.
                                                    newINI.INI_GALDisplay = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    ' This fixed list of eight values is used only when
                                                    ' GALDisplay fails to convert.
                                                    newINI.INI_GALDisplay = "16;12;12;0;0;12;12;12"
                                                End Try

                                            Case "PicFromSig"
                                                Try
                                                    newINI.INI_PicFromSig = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_PicFromSig = ""
                                                End Try

                                            Case "PicxTop"
                                                Try
                                                    ' The picture position and size options hold numbers
                                                    ' as text. "0", "-5" and "auto" are all stored as
                                                    ' written, and only a conversion failure gives the
                                                    ' catch value.
                                                    newINI.INI_PicxTop = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_PicxTop = "0"
                                                End Try

                                            Case "PicxLeft"
                                                Try
                                                    newINI.INI_PicxLeft = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_PicxLeft = "0"
                                                End Try

                                            Case "PicxWidth"
                                                Try
                                                    newINI.INI_PicxWidth = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_PicxWidth = "600"
                                                End Try

                                            Case "PicxHeight"
                                                Try
                                                    newINI.INI_PicxHeight = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_PicxHeight = "250"
                                                End Try

                                            Case "PicxQuality"
                                                Try
                                                    newINI.INI_PicxQuality = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_PicxQuality = "250"
                                                End Try

                                            Case "HandleImages2016"
                                                Try
                                                    newINI.INI_HandleImages2016 = Convert.ToBoolean(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_HandleImages2016 = False
                                                End Try

                                            Case "ExtensionsID"
                                                Try
                                                    ' ExtensionsID is one text value. The extension list
                                                    ' itself comes from the DefExtensions prefix in Case
                                                    ' Else.
                                                    newINI.INI_7_ExtensionsID = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_7_ExtensionsID = ""
                                                End Try

                                            Case "RoamingAddIndicator"
                                                Try
                                                    ' Both roaming options are stored as raw text, and
                                                    ' nothing here splits RoamingAddValues on the array
                                                    ' separator.
                                                    newINI.INI_7_RoamingAddIndicator = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_7_RoamingAddIndicator = ""
                                                End Try

                                            Case "RoamingAddValues"
                                                Try
                                                    newINI.INI_7_RoamingAddValues = Convert.ToString(myValue)
                                                Catch ex As Exception
                                                    newINI.INI_7_RoamingAddValues = ""
                                                End Try

                                            ' An attribute name that matches no named case and no
                                            ' prefix below is dropped without an error.
                                            ' "ModeAutoo" or "modeauto" is read and ignored. No
                                            ' prefix in this chain begins another, so reordering
                                            ' them would not change which branch an attribute
                                            ' takes.
                                            Case Else
                                                ' The prefix checks run only for attribute names
                                                ' that no named Case above matched. They are tested
                                                ' in this order, and the first prefix that fits
                                                ' wins.
                                                If myName.ToLower().StartsWith("AccountName".ToLower()) Then
                                                    ' The text after the prefix must be an integer,
                                                    ' counted from 1. For example, "AccountName3" gives
                                                    ' position 3 and array index 2. This CInt sits
                                                    ' outside the Try, so a suffix that is not a number,
                                                    ' as in "AccountNameX", ends the whole read with an
                                                    ' exception.
                                                    Dim arrPosition As Integer = CInt(myName.Substring(Len("accountname")))

                                                    ' "AccountName" with no digits leaves an empty
                                                    ' suffix. CInt("") then throws before this Try and
                                                    ' ends the read. "AccountName03" gives position 3,
                                                    ' the same as "AccountName3".
                                                    Try
                                                        ' Each AccountName attribute resizes all three
                                                        ' account arrays to exactly N entries. AccountName1,
                                                        ' AccountName2, AccountName3 grows them to 1, 2 and
                                                        ' then 3 slots. The attributes must therefore come
                                                        ' in ascending order: a lower N after a higher one
                                                        ' shrinks the arrays, and ReDim Preserve then drops
                                                        ' the entries above it.
                                                        ReDim Preserve newINI.INI_Version4_strAccountName(arrPosition - 1)
                                                        ' All three arrays get the same upper bound on each
                                                        ' AccountName attribute, so after any one has been
                                                        ' read they share a length. The conversion after the
                                                        ' loop relies on this when it indexes all three with
                                                        ' one counter.
                                                        ReDim Preserve newINI.INI_Version4_strSignatureName(arrPosition - 1)
                                                        ReDim Preserve newINI.INI_Version4_strSignatureRFName(arrPosition - 1)

                                                        ' When ReDim Preserve grows the arrays, earlier
                                                        ' slots keep their values and new slots start as
                                                        ' Nothing. A slot left as Nothing later joins as an
                                                        ' empty field.
                                                        newINI.INI_Version4_strAccountName(arrPosition - 1) = Convert.ToString(myValue)
                                                    Catch ex As Exception
                                                        newINI.INI_Version4_strAccountName(arrPosition - 1) = ""
                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("SignatureName".ToLower()) Then
                                                    ' Only the AccountName branch resizes the arrays.
                                                    ' SignatureNameN therefore lands only if an
                                                    ' AccountName attribute with the same or a higher N
                                                    ' came earlier in the element.
                                                    Dim arrPosition As Integer = CInt(myName.Substring(Len("SignatureName")))
                                                    Try
                                                        ' If the array holds fewer than N slots, this
                                                        ' assignment throws IndexOutOfRangeException. After
                                                        ' AccountName2 the arrays have two slots, so
                                                        ' SignatureName3 reaches the catch.
                                                        newINI.INI_Version4_strSignatureName(arrPosition - 1) = Convert.ToString(myValue)
                                                    Catch ex As Exception
                                                        ' The guard lets the catch clear only a slot that
                                                        ' exists. In the example above, SignatureName3 is
                                                        ' discarded and reading goes on. A suffix of 0, or
                                                        ' an array that is still Nothing, also fails the
                                                        ' guard and is skipped.
                                                        If newINI.INI_Version4_strSignatureName IsNot Nothing AndAlso arrPosition >= 1 AndAlso arrPosition <= newINI.INI_Version4_strSignatureName.Length Then newINI.INI_Version4_strSignatureName(arrPosition - 1) = ""
                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("SignatureRFName".ToLower()) Then
                                                    ' This has the same dependency as SignatureName. The
                                                    ' slot exists only after an AccountName attribute
                                                    ' with the same or a higher number has been read.
                                                    Dim arrPosition As Integer = CInt(myName.Substring(Len("SignatureRFName")))
                                                    Try
                                                        ' SignatureRFName3 after AccountName2 throws here in
                                                        ' the same way, and the guarded catch below discards
                                                        ' it without ending the read.
                                                        newINI.INI_Version4_strSignatureRFName(arrPosition - 1) = Convert.ToString(myValue)
                                                    Catch ex As Exception
                                                        If newINI.INI_Version4_strSignatureRFName IsNot Nothing AndAlso arrPosition >= 1 AndAlso arrPosition <= newINI.INI_Version4_strSignatureRFName.Length Then newINI.INI_Version4_strSignatureRFName(arrPosition - 1) = ""
                                                    End Try


                                                ElseIf myName.ToLower().StartsWith("AccountData".ToLower()) Then
                                                    ' AccountData values are added as written and are
                                                    ' not split here. Empty values are kept, so an empty
                                                    ' AccountData attribute adds an empty entry.
                                                    Try
                                                        ' AccountData entries are appended in the order they
                                                        ' appear. The number after the prefix is not used,
                                                        ' so AccountData5 followed by AccountData1 keeps
                                                        ' that order.
                                                        newINI.INI_3_DefAccountData.Add(Convert.ToString(myValue))
                                                    Catch ex As Exception

                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("DefmyADAttribute".ToLower()) Then
                                                    ' DefmyADAttribute is not resized here. N, counted
                                                    ' from 1, must fit the array the settings object
                                                    ' already holds. Its CInt is outside the Try, like
                                                    ' the others.
                                                    Dim arrPosition As Integer = CInt(myName.Substring(Len("DefmyADAttribute")))
                                                    ' "DefmyADAttribute2" writes index 1. Its value
                                                    ' replaces whatever that slot held when the settings
                                                    ' object was created, since this array is not
                                                    ' emptied at the start.
                                                    Try
                                                        newINI.INI_DefmyADAttribute(arrPosition - 1) = Convert.ToString(myValue)
                                                    Catch ex As Exception
                                                        newINI.INI_DefmyADAttribute(arrPosition - 1) = ""
                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("DefmyOwnValues".ToLower()) Then
                                                    ' DefmyOwnValues follows the same rule: a fixed,
                                                    ' 1-based slot, and no resizing here.
                                                    Dim arrPosition As Integer = CInt(myName.Substring(Len("DefmyOwnValues")))
                                                    ' The indexing is the same: "DefmyOwnValues1" writes
                                                    ' index 0. Slots the file does not name keep their
                                                    ' starting content.
                                                    Try
                                                        newINI.INI_DefmyOwnValues(arrPosition - 1) = Convert.ToString(myValue)
                                                    Catch ex As Exception
                                                        newINI.INI_DefmyOwnValues(arrPosition - 1) = ""
                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("DefmyDeleteIfEmpty".ToLower()) Then
                                                    Try
                                                        ' Empty values are skipped for this list, and for
                                                        ' DefReplaceInVariables, DefReplaceByDate and
                                                        ' DefDomainValues. The other lists below also keep
                                                        ' empty entries.
                                                        If Not String.IsNullOrEmpty(Convert.ToString(myValue)) Then newINI.INI_3_DefmyDeleteIfEmpty.Add(Convert.ToString(myValue))
                                                    Catch ex As Exception

                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("DefReplaceInVariables".ToLower()) Then
                                                    Try
                                                        ' An empty DefReplaceInVariables value adds nothing,
                                                        ' so the list can hold fewer entries than there are
                                                        ' such attributes in the file.
                                                        If Not String.IsNullOrEmpty(Convert.ToString(myValue)) Then newINI.INI_5_DefReplaceInVariables.Add(Convert.ToString(myValue))
                                                    Catch ex As Exception

                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("DefReplaceByDate".ToLower()) Then
                                                    Try
                                                        If Not String.IsNullOrEmpty(Convert.ToString(myValue)) Then newINI.INI_5_DefReplaceByDate.Add(Convert.ToString(myValue))
                                                    Catch ex As Exception

                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("DefDomainValues".ToLower()) Then
                                                    Try
                                                        If Not String.IsNullOrEmpty(Convert.ToString(myValue)) Then newINI.INI_3_DefDomainValues.Add(Convert.ToString(myValue))
                                                    Catch ex As Exception

                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("DefReplaceByMemberOrOU".ToLower()) Then
                                                    Try
                                                        ' This list takes entries in document order
                                                        ' regardless of the numeric suffix, and empty values
                                                        ' are kept.
                                                        newINI.INI_3_DefReplaceByMemberOrOU.Add(Convert.ToString(myValue))
                                                    Catch ex As Exception

                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("DefAutoGroup".ToLower()) Then
                                                    Try
                                                        ' DefAutoGroup entries keep document order and empty
                                                        ' values, so an empty attribute adds an empty string
                                                        ' entry.
                                                        newINI.INI_4_DefAutoGroup.Add(Convert.ToString(myValue))
                                                    Catch ex As Exception

                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("DefRacf".ToLower()) Then
                                                    Try
                                                        ' "DefRacf" is tested before the DefFormat prefixes.
                                                        ' None of those begin with "defracf", so there is no
                                                        ' overlap.
                                                        newINI.INI_3_DefRacfG.Add(Convert.ToString(myValue))
                                                    Catch ex As Exception

                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("DefRbcf".ToLower()) Then
                                                    Try
                                                        newINI.INI_3_DefRbcfG.Add(Convert.ToString(myValue))
                                                    Catch ex As Exception

                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("DefFormatRbc".ToLower()) Then
                                                    Try
                                                        ' DefFormatRbc and DefFormatRac fill separate lists.
                                                        ' Their names differ in the last three letters, so
                                                        ' each attribute matches only one of them.
                                                        newINI.INI_5_DefFormatRBC.Add(Convert.ToString(myValue))
                                                    Catch ex As Exception

                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("DefFormatRac".ToLower()) Then
                                                    Try
                                                        newINI.INI_5_DefFormatRAC.Add(Convert.ToString(myValue))
                                                    Catch ex As Exception

                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("DefCopyFiles".ToLower()) Then
                                                    Try
                                                        ' Copy entries are stored as whole strings. Any
                                                        ' fields inside them are not split here.
                                                        newINI.INI_5_DefCopyFiles.Add(Convert.ToString(myValue))
                                                    Catch ex As Exception

                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("DefmyMailServers".ToLower()) Then
                                                    Try
                                                        ' File entries are added here. For version 5 and
                                                        ' lower files, the converted single-server entry is
                                                        ' appended after them once the loop ends.
                                                        newINI.INI_3_DefmyMailServers.Add(Convert.ToString(myValue))
                                                    Catch ex As Exception

                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("RegFontKey".ToLower()) Then
                                                    Try
                                                        ' Font key entries were emptied at the start, so
                                                        ' this list holds exactly the RegFontKey attributes,
                                                        ' in document order.
                                                        newINI.INI_3_RegFontKey.Add(Convert.ToString(myValue))
                                                    Catch ex As Exception

                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("DefExtensions".ToLower()) Then
                                                    Try
                                                        ' DefExtensions and DefExceptions differ after
                                                        ' "DefEx", so each prefix takes only its own
                                                        ' attributes.
                                                        newINI.INI_7_DefExtensions.Add(Convert.ToString(myValue))
                                                    Catch ex As Exception

                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("DefExceptions".ToLower()) Then
                                                    Try
                                                        newINI.INI_3_DefExceptions.Add(Convert.ToString(myValue))
                                                    Catch ex As Exception

                                                    End Try

                                                ElseIf myName.ToLower().StartsWith("EWSDefLocalToADAccount".ToLower()) Then
                                                    Try
                                                        ' The mappings are appended in document order. The
                                                        ' list was emptied at the start, so it holds only
                                                        ' this file's entries.
                                                        newINI.INI_EWSDefLocalToADAccount.Add(Convert.ToString(myValue))
                                                    Catch ex As Exception

                                                    End Try

                                                End If
                                        End Select

                                End Select
                            Loop
                        End If

                    ' Text and comment nodes are only written to the console and never stored in
                    ' the settings.
                    Case XmlNodeType.Text
                        ' Text nodes occur only where the file has character content between tags,
                        ' as in <option>abc</option>. That content is printed and changes no
                        ' setting.
                        Console.WriteLine("Es folgt ein Text: " & .Value)

                    Case XmlNodeType.Comment
                        ' A commented-out option such as <!-- <option ModeAuto="False"/> --> is
                        ' printed here as comment text and not read as a setting.
                        Console.WriteLine("Es folgt ein Kommentar: " & .Value)
                End Select
            Loop
            ' The reader is closed here, so the caller cannot read further from it after this
            ' call.
            .Close()
        End With


        ' Files of version 4 or lower store accounts as three parallel arrays. These are folded
        ' into the "account;signature;replyforwardsignature" list form. For example, "Work",
        ' "Sig1" and "Sig2" become "Work;Sig1;Sig2". A missing signature gives an empty field, as
        ' in "Work;Sig1;". Entries with an empty account name are skipped. The converted entries
        ' are appended after any AccountData entries read from the file.
        If newINI.INI_Version <= 4 Then
            ' The loop runs over the account-name array and indexes the two signature arrays with
            ' the same i. Each AccountName attribute resizes all three together, so once one has
            ' been read their lengths match.
            For i As Integer = 0 To newINI.INI_Version4_strAccountName.Length - 1
                If Not String.IsNullOrEmpty(newINI.INI_Version4_strAccountName(i)) Then
                    ' VB's & operator treats Nothing as an empty string, which is how an unset
                    ' signature slot becomes an empty field. A ';' inside a name is not escaped
                    ' and adds a field to the joined entry.
                    newINI.INI_3_DefAccountData.Add(newINI.INI_Version4_strAccountName(i) & ";" & newINI.INI_Version4_strSignatureName(i) & ";" & newINI.INI_Version4_strSignatureRFName(i))
                End If
            Next i
        End If

        ' Files of version 5 or lower keep a single mail server in separate options. It is turned
        ' into one list entry with "*" as the first field: "*;server;user;pass;from;to;subject". A
        ' version 4 file passes this check too, so it gets both conversions. Nothing is added when
        ' MailServer is empty or absent.
        If newINI.INI_Version <= 5 Then
            ' A MailServer made only of spaces is not empty, so it still produces an entry.
            If Not String.IsNullOrEmpty(newINI.INI_MailServer) Then
                ' For MailServer "srv", MailUser "u" and the other four empty, the entry is
                ' "*;srv;u;;;;". A Mail field that is Nothing joins as an empty field in the same
                ' way.
                newINI.INI_3_DefmyMailServers.Add("*;" & newINI.INI_MailServer & ";" & newINI.INI_MailUser & ";" & newINI.INI_MailPass & ";" & newINI.INI_MailFrom & ";" & newINI.INI_MailTo & ";" & newINI.INI_MailSubject)
            End If
        End If

        ' The returned object holds the read values, the fallback values and the converted list
        ' entries.
        Return newINI
    End Function

End Class
