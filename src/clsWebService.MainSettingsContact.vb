' Turns the application settings into an encrypted XML string, and keeps one Exchange contact per
' user in the service mailbox's Contacts folder matched to that user's data. The settings path
' encrypts the three password values one by one, writes every setting as a flat element under one
' root element, then encrypts the whole document. The contact path pages through the Contacts
' folder for items whose first e-mail address equals the user's mail and may hard-delete them. It
' then either patches the remaining contact field by field or creates a new one. It calls
' InitServiceMailbox first so the shared myServiceService is ready, and both methods log failures
' and rethrow them as plain exceptions that carry only the message.
Imports System.Xml
Imports Independentsoft.Exchange
Imports galnetix.Helper

Partial Public Class clsWebService

    ''' <summary>
    ''' Builds the settings XML in memory and returns only the form produced by
    ''' xmlService_CreateCryptedString, so the caller never gets plain XML. The element names
    ''' written here, not the property names, define the format, so renaming an element changes the
    ''' output even when the property stays the same.
    ''' </summary>
    Private Function xmlService_MainSettingsToXml(ByVal cSettings As Settings) As String
        Dim oCrypt As New CryptEncrypt
        ' The StringWriter collects everything the XmlTextWriter emits; its text is read only
        ' after the final Flush.
        Dim strXml = New System.IO.StringWriter
        Try


            With cSettings

                ' The three secret values are encrypted one by one with PassWord_Crypt before they
                ' are written, so the XML still holds them in encrypted form after the outer
                ' encryption of the whole document is reversed.
                Dim adminPass As String = oCrypt.PassWord_Crypt(.AdminPass)
                Dim strPassword As String = oCrypt.PassWord_Crypt(.Password)
                Dim MailPass As String = oCrypt.PassWord_Crypt(.MailPass)

                Dim w As XmlTextWriter = New XmlTextWriter(strXml)

                ' Formatting.None writes no indentation or line breaks, so the whole document is
                ' one line with no whitespace text between elements.
                w.Formatting = Formatting.None
                ' WriteStartDocument adds the XML declaration; because the target is a
                ' StringWriter, the declared encoding is UTF-16.
                w.WriteStartDocument()

                w.WriteStartElement("torrilorSettings")
                '------------------------------------
                ' Version of define element order
                '------------------------------------
                w.WriteAttributeString("ServiceVersion", "1.0")

                w.WriteElementString("Adminpass", adminPass)
                ' Boolean values are written through ToString and appear as "True" or "False";
                ' other non-string values likewise appear as their ToString text.
                w.WriteElementString("LicenceFromCICloudPortal", .LicenceFromCICloudPortal.ToString)

                w.WriteElementString("useOauth", .UseOauth.ToString)
                w.WriteElementString("isCIPVerified", .IsCIPVerified.ToString)
                ' String properties are written unchanged; WriteElementString escapes characters
                ' such as < and &, and a Nothing value gives an empty element.
                w.WriteElementString("customerID", .CustomerID)
                w.WriteElementString("webCode", .WebCode)
                w.WriteElementString("HourMode", .HourMode.ToString)
                w.WriteElementString("Name", .Name)
                w.WriteElementString("EMail", .EMail)
                w.WriteElementString("AllowTimeline", .AllowTimeLine.ToString)
                w.WriteElementString("SubjectOnlyFromList", .SubjectOnlyFromList.ToString)
                w.WriteElementString("Domain", .Domain)
                ' The property User is written under the name ExchangeUser, and elements such as
                ' ExServerversion, MDate and DFormatStr also differ from their property names.
                w.WriteElementString("ExchangeUser", .User)
                ' strPassword is the encrypted value from above, not .Password itself, and the
                ' same holds for MailPass further down.
                w.WriteElementString("Password", strPassword)
                w.WriteElementString("ExchangeServer", .ExchangeServer)
                w.WriteElementString("useEx2010SSL", .UseSSL2010.ToString)
                w.WriteElementString("HideCategoryMail", .HideCategoryMail)
                w.WriteElementString("AllowDelegateAccess", .AllowDelegateAccess.ToString)
                w.WriteElementString("GroupDelegate", .GroupDelegate)
                w.WriteElementString("GroupTemplates", .GroupTemplates)
                w.WriteElementString("DelegateConfig", .DelegateConfig)

                w.WriteElementString("ForwardOverADOnly", .ForwardOverADOnly.ToString)
                w.WriteElementString("ForwardInRuleAsAttachent", .ForwardInRuleAsAttachent.ToString)
                w.WriteElementString("DeleteADForwardingToo", .DeleteADForwardingToo.ToString)
                w.WriteElementString("AutoSyncAd2Contact", .AutoSyncAd2Contact.ToString)
                w.WriteElementString("AD2ContactLastSyncDate", .AD2ContactLastSyncDate)

                w.WriteElementString("AllowAccessToFAUser", .allowAccessToFAUser.ToString)
                w.WriteElementString("AllowUserDelegate", .allowAccessToDelegate.ToString)

                w.WriteElementString("AllowAdminViewInUserdialog", .AllowAdminViewInUserdialog.ToString)
                w.WriteElementString("ShowOOFUsersInTree", .ShowOOFUsersInTree.ToString)

                w.WriteElementString("ShowStateinGroup", .ShowStateinGroup.ToString)
                w.WriteElementString("showMeButton", .showMeButton.ToString)
                w.WriteElementString("RequiredColor", .RequiredColor)
                w.WriteElementString("NoReadOnStartup", .NoReadOnStartup.ToString)
                w.WriteElementString("UserDialogNCP", .UserDialogNCP.ToString)


                w.WriteElementString("GALDisplay", .GALDisplay)
                w.WriteElementString("GroupADFilter1", .GroupADFilter1)
                w.WriteElementString("GroupADFilter2", .GroupADFilter2)
                w.WriteElementString("GroupADFilter3", .GroupADFilter3)
                w.WriteElementString("ClpAdmin", .ClpAdmin)
                w.WriteElementString("ClpUser", .ClpUser)
                w.WriteElementString("MoreDomains", .MoreDomains)
                w.WriteElementString("ExServerversion", .ExchangeSrvVersion)
                w.WriteElementString("Username", .INI_Username)
                w.WriteElementString("Quantity", .INI_Quantity.ToString)
                w.WriteElementString("MDate", .INI_MaintenanceDate)
                w.WriteElementString("Maintenance", .INI_MaintenanceDuration.ToString)
                w.WriteElementString("Serial", .INI_Serial)
                w.WriteElementString("Dayfinder", .Dayfinder.ToString)

                w.WriteElementString("maxAppointmentDuration", .maxAppointmentDuration.ToString)
                w.WriteElementString("maxLoadBevoreMonth", .maxLoadBevoreMonth.ToString)
                w.WriteElementString("maxLoadAfterMonth", .maxLoadAfterMonth.ToString)
                w.WriteElementString("maxLoadBevoreItems", .maxLoadBevoreItems.ToString)

                w.WriteElementString("StartDayOfWeek", .StartDayOfWeek.ToString)
                w.WriteElementString("DaysOfWeek", .DaysOfWeek.ToString)
                w.WriteElementString("SetOnly", .SetOnly.ToString)
                w.WriteElementString("SetPublic", .SetPublic.ToString)
                w.WriteElementString("SetLocal", .SetLocal.ToString)
                w.WriteElementString("chkResetOofRules", .chkResetOofRules.ToString)
                w.WriteElementString("Publicfolder", .PublicFolder)
                w.WriteElementString("PublicText", .PublicText)
                w.WriteElementString("Multiserver", .MultiServer.ToString)
                w.WriteElementString("DFormatStr", .DateFormatString)
                w.WriteElementString("AllowEMailAccess", .AllowEMailAccess.ToString)
                w.WriteElementString("AllowEMailAccessGroup", .AllowEMailAccessGroup)
                w.WriteElementString("chkShowCalendarOptions", .ShowCalendarOptions.ToString)
                w.WriteElementString("AllowRecurrenceApps", .AllowRecurrenceApps.ToString)

                w.WriteElementString("chkSendDelegateReport", .SendDelegateReport.ToString)
                w.WriteElementString("LowerCaseMail", .LowerCaseMail.ToString)
                w.WriteElementString("chkAllowTask", .AllowTask.ToString)
                w.WriteElementString("chkAllowCalendar", .AllowCalendar.ToString)
                w.WriteElementString("chkShowADPickerBn", .ShowADPickerBn.ToString)
                w.WriteElementString("chkShowCNOUSelector", .ShowCNOUSelector.ToString)
                w.WriteElementString("chkShowADGroupSelector", .ShowADGroupSelector.ToString)
                w.WriteElementString("chkShowOUSelector", .ShowOUSelector.ToString)

                w.WriteElementString("ShutDown", .Shutdown)
                w.WriteElementString("BgwWorkersCount", .BgwWorkersCount.ToString)
                w.WriteElementString("WLBGroup", .WLBGroup)
                w.WriteElementString("WLBActive", .WLBActive.ToString)
                w.WriteElementString("WLBAllowPrivate", .WLBAllowPrivate.ToString)
                w.WriteElementString("SaveOOFState", .SaveOOFState.ToString)
                w.WriteElementString("HideUserPreview", .HideUserPreview.ToString)
                w.WriteElementString("TemplateDir", .TemplateDir)
                w.WriteElementString("MailLogsOverMail", .MailLogsOverMail.ToString)
                w.WriteElementString("SendLogJustOnError", .SendLogJustOnError.ToString)


                w.WriteElementString("MailServer", .MailServer)
                w.WriteElementString("MailUser", .MailUser)
                w.WriteElementString("MailPass", MailPass)
                w.WriteElementString("MailFrom", .MailFrom)
                w.WriteElementString("MailTo", .MailTo)
                w.WriteElementString("MailSubject", .MailSubject)

                '--- vom 24.03.2014
                w.WriteElementString("AllowScheduled", .AllowScheduled.ToString)
                w.WriteElementString("AllowDateTemplate", .AllowDateTemplate.ToString)
                w.WriteElementString("JustSwitchFullDay", .JustSwitchFullDay.ToString)

                w.WriteElementString("PublicFolderIsRessourceMailbox", .PublicFolderIsRessourceMailbox.ToString)
                w.WriteElementString("xtensionAttribut", .xtensionAttribut)
                w.WriteElementString("SwichtAtAdjust", .SwichtAtAdjust.ToString)

                ' Each entry is flattened to Recognition;Subject;Category inside a wrapper
                ' element. For example, Recognition "A", Subject "B" and Category "C" become
                ' A;B;C. An empty list still writes the empty wrapper element.
                w.WriteStartElement("DEFSubjects_All_Languages_List")
                For x As Integer = 0 To .DEFSubject_All_Languages.Count - 1
                    w.WriteElementString("DEFSubjects_All_Languages", .DEFSubject_All_Languages(x).Recognition & ";" & .DEFSubject_All_Languages(x).Subject & ";" & .DEFSubject_All_Languages(x).Category)
                Next
                w.WriteEndElement()

                ' Same layout as above, for the DEFSubject list under its own wrapper element.
                w.WriteStartElement("DEFSubjects")
                For x As Integer = 0 To .DEFSubject.Count - 1
                    w.WriteElementString("DEFSubject", .DEFSubject(x).Recognition & ";" & .DEFSubject(x).Subject & ";" & .DEFSubject(x).Category)
                Next
                w.WriteEndElement()

                ' Closes the root element; each WriteStartElement (the root and the two list
                ' wrappers) has its matching WriteEndElement.
                w.WriteEndElement()
                ' Flush pushes buffered output into strXml; reading strXml before this could
                ' return incomplete XML.
                w.Flush()

                ' The whole XML string, with its passwords already encrypted, goes through
                ' xmlService_CreateCryptedString, and that result is the return value.
                Return xmlService_CreateCryptedString(strXml.ToString)

            End With

        Catch ex As Exception
            ' Any failure is logged with this tag and rethrown as a new Exception with only the
            ' message text, so the caller does not get the original exception type or stack.
            Log.Error("WriteMainSettingsToXml - " & ex.Message)
            Throw New Exception(ex.Message.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Makes the Contacts folder of the service mailbox hold a contact for oUser, matched by
    ''' oUser.Mail. With bforceCreateNew False, the last matching contact found is updated in place.
    ''' With True, every match found is hard-deleted and a new contact is created. Returns True on
    ''' both paths.
    ''' </summary>
    Public Function Service_Contact_Create(oUser As OofUser, ByVal bforceCreateNew As Boolean) As Boolean

        Try

            ' Runs first so myServiceService is set up before any FindItem, GetContact or
            ' UpdateItem call below.
            InitServiceMailbox()

            ' The target folder is the well-known Contacts folder of the mailbox at
            ' gSettings.GlobalSettings.EWSMail, not oUser's own mailbox; both searches and new
            ' contacts use it.
            Dim oWellknown As New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)
            Dim oTORRILORFolderId As New Independentsoft.Exchange.StandardFolderId(StandardFolder.Contacts, oWellknown)
            ' Matching uses Email1Address only, so a contact with a different name or login still
            ' counts as the same user.
            Dim oDuplicateRestrictio As New Independentsoft.Exchange.IsEqualTo(ContactPropertyPath.Email1Address, oUser.Mail)
            Dim indexBasePointbeginning As Integer = 0
            ' Holds the last Contact seen that was not deleted; after the loop it decides between
            ' the update branch and the create branch.
            Dim oDuplicateContact As Contact = Nothing

            Do

                ' Each request returns a page of at most 100 items, starting at
                ' indexBasePointbeginning counted from the beginning of the view.
                Dim oPageView As New Independentsoft.Exchange.IndexedPageView(indexBasePointbeginning, Independentsoft.Exchange.IndexBasePoint.Beginning, 100)
                Dim oDuplicateResponse As Independentsoft.Exchange.FindItemResponse = myServiceService.FindItem(oTORRILORFolderId, AppointmentPropertyPath.AllPropertyPaths, oDuplicateRestrictio, oPageView)
                Dim deletedCount As Integer = 0

                For i As Integer = 0 To oDuplicateResponse.Items.Count - 1
                    ' Only Contact items count; any other item type in the result is skipped and
                    ' never deleted.
                    If TypeOf (oDuplicateResponse.Items(i)) Is Independentsoft.Exchange.Contact Then
                        ' Loads the full contact with GetContact, because the comparisons later
                        ' read fields such as BodyPlainText from it.
                        oDuplicateContact = myServiceService.GetContact(oDuplicateResponse.Items(i).ItemId)
                        If bforceCreateNew = True Then
                            ' HardDelete removes the item for good rather than moving it to
                            ' Deleted Items.
                            myServiceService.DeleteItem(oDuplicateResponse.Items(i).ItemId, Independentsoft.Exchange.DeleteType.HardDelete)
                            deletedCount += 1
                            ' Cleared so that a deleted contact can never be picked for updating.
                            oDuplicateContact = Nothing
                        End If
                    End If
                Next

                ' IndexedPagingOffset is where the next page would start; once it reaches
                ' TotalItemsInView, every match has been visited. Example: 230 matches give
                ' offsets 100, 200 and 230, and the third page ends the loop.
                If oDuplicateResponse.IndexedPagingOffset >= oDuplicateResponse.TotalItemsInView Then
                    Exit Do
                End If

                ' Hard-deleted items leave the view, so the later items move up by deletedCount,
                ' and subtracting it keeps the next page from skipping them. Example: if the first
                ' page of 100 items is all deleted, the returned offset is 100, but the next item
                ' now sits at index 0, so the next start is 100 - 100 = 0.
                indexBasePointbeginning = oDuplicateResponse.IndexedPagingOffset - deletedCount

                ' Reports the current offset and total through BgwInfo; it is raised only when
                ' another page follows.
                RaiseEvent BgwInfo(oDuplicateResponse.IndexedPagingOffset, oDuplicateResponse.TotalItemsInView)

            Loop

            ' userstr is the user as serialized by xmlService_UserToXml. It becomes the contact
            ' body on create, and on update when its decoded content differs.
            Dim userstr As String = xmlService_UserToXml(oUser)

            If oDuplicateContact IsNot Nothing Then

                Log.Debug("GivenName = " & oDuplicateContact.GivenName)
                Log.Debug("Surname = " & oDuplicateContact.Surname)
                Log.Debug("Email1Address = " & oDuplicateContact.Email1Address)
                Log.Debug("----------------------------------------------------------------")

                ' Each field below is compared and, if it differs, written with its own
                ' UpdateItem. A 500 ms pause and a new GetContact follow, so the next comparison
                ' and the next update's ItemId come from the stored item. A field that has not
                ' changed costs no server call.
                If oDuplicateContact.Email1Address <> oUser.Mail Then
                    Dim ocnt As New Independentsoft.Exchange.Property(ContactPropertyPath.Email1Address, oUser.Mail)
                    myServiceService.UpdateItem(oDuplicateContact.ItemId, ocnt)
                    Threading.Thread.Sleep(500)
                    oDuplicateContact = myServiceService.GetContact(oDuplicateContact.ItemId)
                End If

                If oDuplicateContact.Subject <> oUser.Mail Then
                    Dim ocnt As New Independentsoft.Exchange.Property(Independentsoft.Exchange.ItemPropertyPath.Subject, oUser.Mail)
                    myServiceService.UpdateItem(oDuplicateContact.ItemId, ocnt)
                    Threading.Thread.Sleep(500)
                    oDuplicateContact = myServiceService.GetContact(oDuplicateContact.ItemId)
                End If

                If oDuplicateContact.GivenName <> oUser.givenName Then
                    Dim ocnt As New Independentsoft.Exchange.Property(ContactPropertyPath.GivenName, oUser.givenName)
                    myServiceService.UpdateItem(oDuplicateContact.ItemId, ocnt)
                    Threading.Thread.Sleep(500)
                    oDuplicateContact = myServiceService.GetContact(oDuplicateContact.ItemId)
                End If

                If oDuplicateContact.Surname <> oUser.sn Then
                    Dim ocnt As New Independentsoft.Exchange.Property(ContactPropertyPath.Surname, oUser.sn)
                    myServiceService.UpdateItem(oDuplicateContact.ItemId, ocnt)
                    Threading.Thread.Sleep(500)
                    oDuplicateContact = myServiceService.GetContact(oDuplicateContact.ItemId)
                End If

                ' AssistantName holds the user's Login, the same value the create branch writes.
                If oDuplicateContact.AssistantName <> oUser.Login Then
                    Dim ocnt As New Independentsoft.Exchange.Property(ContactPropertyPath.AssistantName, oUser.Login)
                    myServiceService.UpdateItem(oDuplicateContact.ItemId, ocnt)
                    Threading.Thread.Sleep(500)
                    oDuplicateContact = myServiceService.GetContact(oDuplicateContact.ItemId)
                End If

                If oDuplicateContact.CompanyName <> oUser.company Then
                    Dim ocnt As New Independentsoft.Exchange.Property(Independentsoft.Exchange.ContactPropertyPath.CompanyName, oUser.company)
                    myServiceService.UpdateItem(oDuplicateContact.ItemId, ocnt)
                    Threading.Thread.Sleep(500)
                    oDuplicateContact = myServiceService.GetContact(oDuplicateContact.ItemId)
                End If

                If oDuplicateContact.BusinessPhone <> oUser.TelephoneNumber Then
                    Dim ocnt As New Independentsoft.Exchange.Property(ContactPropertyPath.BusinessPhone, oUser.TelephoneNumber)
                    myServiceService.UpdateItem(oDuplicateContact.ItemId, ocnt)
                    Threading.Thread.Sleep(500)
                    oDuplicateContact = myServiceService.GetContact(oDuplicateContact.ItemId)
                End If

                If oDuplicateContact.Email1DisplayName <> oUser.DisplayName Then
                    Dim ocnt As New Independentsoft.Exchange.Property(ContactPropertyPath.Email1DisplayName, oUser.DisplayName)
                    myServiceService.UpdateItem(oDuplicateContact.ItemId, ocnt)
                    Threading.Thread.Sleep(500)
                    oDuplicateContact = myServiceService.GetContact(oDuplicateContact.ItemId)
                End If

                If oDuplicateContact.Email1DisplayAs <> oUser.DisplayName Then
                    Dim ocnt As New Independentsoft.Exchange.Property(ContactPropertyPath.Email1DisplayAs, oUser.DisplayName)
                    myServiceService.UpdateItem(oDuplicateContact.ItemId, ocnt)
                    Threading.Thread.Sleep(500)
                    oDuplicateContact = myServiceService.GetContact(oDuplicateContact.ItemId)
                End If

                ' A contact with no plain-text body is compared as an empty string, so a non-empty
                ' decoded user XML triggers a body update.
                Dim strBody As String = String.Empty
                If Not oDuplicateContact.BodyPlainText Is Nothing Then
                    ' The stored body and the new userstr are both decoded with
                    ' xmlService_GetXmlFromCryptedString and compared as XML, so only a change in
                    ' content rewrites the body. The encrypted userstr is what gets stored.
                    strBody = xmlService_GetXmlFromCryptedString(oDuplicateContact.BodyPlainText)
                End If
                Dim bodystr As String = xmlService_GetXmlFromCryptedString(userstr)

                If strBody <> bodystr Then
                    Dim ocnt As New Independentsoft.Exchange.Property(ItemPropertyPath.BodyPlainText, userstr)
                    myServiceService.UpdateItem(oDuplicateContact.ItemId, ocnt)
                    Threading.Thread.Sleep(500)
                    oDuplicateContact = myServiceService.GetContact(oDuplicateContact.ItemId)
                End If


                ' Returns True after the update checks, whether or not any field changed.
                Return True
            Else
                ' The new contact gets the same fields the update branch checks, plus
                ' FileAsMapping and Email1Type, which are set only here and never compared later.
                Dim nContact As New Independentsoft.Exchange.Contact
                nContact.Email1Address = oUser.Mail
                nContact.Subject = oUser.Mail
                nContact.GivenName = oUser.givenName
                nContact.Surname = oUser.sn
                nContact.AssistantName = oUser.Login
                nContact.FileAsMapping = FileAsMapping.LastSpaceFirst
                nContact.CompanyName = oUser.company
                nContact.BusinessPhone = oUser.TelephoneNumber
                nContact.Email1DisplayName = oUser.DisplayName
                nContact.Email1DisplayAs = oUser.DisplayName
                nContact.Email1Type = "SMTP"
                ' The body is userstr as plain text, the same form the update branch later decodes
                ' with xmlService_GetXmlFromCryptedString.
                nContact.Body = New Independentsoft.Exchange.Body(userstr) With {.Type = BodyType.PlainText}
                ' Created directly in the service mailbox's Contacts folder chosen above.
                myServiceService.CreateItem(CType(nContact, Item), oTORRILORFolderId)
                Return True
            End If
        Catch ex As Independentsoft.Exchange.ServiceRequestException
            ' Only these two exception types are caught; each is logged and rethrown as a plain
            ' Exception with only the message, while any other exception leaves the method
            ' unchanged.
            Log.Error("SRE: " & ex.Message)
            Throw New Exception(ex.Message.ToString)
        Catch ex As Net.WebException
            Log.Error(ex.Message & "")
            Throw New Exception(ex.Message.ToString)
        End Try


    End Function


End Class
