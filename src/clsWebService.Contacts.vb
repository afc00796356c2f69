' These routines keep a contacts folder on an Exchange mailbox in step with user records, using
' the Independentsoft EWS client. Each user is stored as one contact: the address and name fields
' carry searchable values, and the body holds the user serialized by xmlService_UserToXml.
' Service_Contact_Create finds an existing contact by email and updates only the fields that
' differ, or creates a new contact. Service_Contact_Read rebuilds a user from a contact body, and
' Service_Contact_Read_All pages through the folder and calls it for each contact.
' Service_Contact_Read_Cloud_All instead gathers address-book entries through name resolution.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.DirectoryServices
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Xml
Imports Newtonsoft.Json
Imports Independentsoft.Exchange
Imports Telerik.Web.UI
Imports System.Globalization.CultureInfo
Imports SautinSoft
Imports Newtonsoft.Json.Linq
Imports System.Text.Json
Imports System.Threading
Imports Microsoft.Graph
Imports NLog
Imports System.Runtime
Imports Settings

Partial Public Class clsWebService

#Region "Service Functions"

    ''' <summary>
    ''' Service_Contact_Create
    ''' </summary>
    ''' <param name="user"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Service_Contact_Create(ByVal user As OofUser, ByVal z As Integer) As Boolean
        ' The caller's mail and Login are saved here because the method suffixes them in place;
        ' the Finally block puts them back on every exit path, including exceptions.
        Dim orgMail As String = user.mail
        Dim orgLogin As String = user.Login
        Try

            user.mail = user.mail & "-" & z.ToString()
            user.Login = user.Login & "-" & z.ToString()

            ' The service connection has to be ready before myServiceService is used below; the
            ' folder is the Contacts folder of the mailbox named in the global settings.
            Me.InitServiceMailbox()

            Dim myMailbox As Independentsoft.Exchange.Mailbox = New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)
            Dim myFolder As Independentsoft.Exchange.StandardFolderId = New StandardFolderId(StandardFolder.Contacts, myMailbox)

            ' A contact counts as already present when its first email address equals the suffixed
            ' mail exactly.
            Dim myFilter As Independentsoft.Exchange.IsEqualTo = New IsEqualTo(ContactPropertyPath.Email1Address, user.mail)

            ' The search is paged at 100 items, and offset holds the start of the next page. If
            ' several contacts match, oContact ends up holding the last one found.
            Dim offset As Integer = 0
            Dim oContact As Independentsoft.Exchange.Contact = Nothing
            While True
                Dim view As IndexedPageView = New IndexedPageView(offset, IndexBasePoint.Beginning, 100)
                Dim findItemResponse As FindItemResponse = myServiceService.FindItem(myFolder, AppointmentPropertyPath.AllPropertyPaths, myFilter, view)

                ' Only Contact items are fetched in full with GetContact, because the FindItem
                ' results are used just for their ItemIds.
                For i As Integer = 0 To findItemResponse.Items.Count - 1
                    If TypeOf findItemResponse.Items(i) Is Independentsoft.Exchange.Contact Then
                        oContact = myServiceService.GetContact(findItemResponse.Items(i).ItemId)
                    End If
                Next

                ' The server reports the offset at which the next page would start. For example,
                ' with 250 matches the reported offset moves from 100 to 200 to 250, and the loop
                ' stops once it reaches the total.
                If findItemResponse.IndexedPagingOffset >= findItemResponse.TotalItemsInView Then
                    Exit While
                End If

                offset = findItemResponse.IndexedPagingOffset

                ' BgwInfo reports paging progress to listeners as the current offset against the
                ' total.
                RaiseEvent BgwInfo(findItemResponse.IndexedPagingOffset, findItemResponse.TotalItemsInView)
            End While

            ' The body is serialized before any update or create, so it contains the suffixed mail
            ' and Login. This call can also run directory lookups for delegates.
            Dim crypted As String = xmlService_UserToXml(user)

            #Region "Contact Update"

            ' Update path: each field below is compared with the user value and written only when
            ' it differs, so an unchanged contact costs no UpdateItem calls.
            If oContact IsNot Nothing Then

                Log.Debug("GivenName = " & oContact.GivenName)
                Log.Debug("Surname = " & oContact.Surname)
                Log.Debug("Email1Address = " & oContact.Email1Address)
                Log.Debug("----------------------------------------------------------------")

                ' Each update sends a single property, waits 500 ms and then reloads the contact.
                ' The next comparison therefore checks the stored values, not the local copy that
                ' was read before the update.
                If oContact.Email1Address = user.mail Then

                Else
                    Dim propertyMail As Independentsoft.Exchange.Property = New Independentsoft.Exchange.Property(ContactPropertyPath.Email1Address, user.mail)
                    Dim result As UpdateItemResponse = myServiceService.UpdateItem(oContact.ItemId, propertyMail)
                    Thread.Sleep(500)
                    oContact = myServiceService.GetContact(oContact.ItemId)
                End If

                ' Contact Subject
                If oContact.Subject = user.mail Then

                Else
                    ' The subject is set to the same suffixed mail, which gives
                    ' Service_Contact_Read_All a value it can pass back into Service_Contact_Read.
                    Dim propertyMail As Independentsoft.Exchange.Property = New Independentsoft.Exchange.Property(ItemPropertyPath.Subject, user.mail)
                    Dim result As UpdateItemResponse = myServiceService.UpdateItem(oContact.ItemId, propertyMail)
                    Thread.Sleep(500)
                    oContact = myServiceService.GetContact(oContact.ItemId)
                End If


                If oContact.GivenName = user.givenName Then

                Else
                    Dim propertyMail As Independentsoft.Exchange.Property = New Independentsoft.Exchange.Property(ContactPropertyPath.GivenName, user.givenName)
                    Dim result As UpdateItemResponse = myServiceService.UpdateItem(oContact.ItemId, propertyMail)
                    Thread.Sleep(500)
                    oContact = myServiceService.GetContact(oContact.ItemId)
                End If


                If oContact.Surname = user.sn Then

                Else
                    Dim propertyMail As Independentsoft.Exchange.Property = New Independentsoft.Exchange.Property(ContactPropertyPath.Surname, user.sn)
                    Dim result As UpdateItemResponse = myServiceService.UpdateItem(oContact.ItemId, propertyMail)
                    Thread.Sleep(500)
                    oContact = myServiceService.GetContact(oContact.ItemId)
                End If

                ' AssistantName holds the login, which is the field Service_Contact_Read searches
                ' when it is given a value without "@".
                If oContact.AssistantName = user.Login Then

                Else
                    Dim propertyMail As Independentsoft.Exchange.Property = New Independentsoft.Exchange.Property(ContactPropertyPath.AssistantName, user.Login)
                    Dim result As UpdateItemResponse = myServiceService.UpdateItem(oContact.ItemId, propertyMail)
                    Thread.Sleep(500)
                    oContact = myServiceService.GetContact(oContact.ItemId)
                End If

                If oContact.CompanyName = user.company Then

                Else
                    Dim propertyMail As Independentsoft.Exchange.Property = New Independentsoft.Exchange.Property(ContactPropertyPath.CompanyName, user.company)
                    Dim result As UpdateItemResponse = myServiceService.UpdateItem(oContact.ItemId, propertyMail)
                    Thread.Sleep(500)
                    oContact = myServiceService.GetContact(oContact.ItemId)
                End If


                If oContact.BusinessPhone = user.TelephoneNumber Then

                Else
                    Dim propertyMail As Independentsoft.Exchange.Property = New Independentsoft.Exchange.Property(ContactPropertyPath.BusinessPhone, user.TelephoneNumber)
                    Dim result As UpdateItemResponse = myServiceService.UpdateItem(oContact.ItemId, propertyMail)
                    Thread.Sleep(500)
                    oContact = myServiceService.GetContact(oContact.ItemId)
                End If


                If oContact.Email1DisplayName = user.DisplayName Then

                Else
                    Dim propertyMail As Independentsoft.Exchange.Property = New Independentsoft.Exchange.Property(ContactPropertyPath.Email1DisplayName, user.DisplayName)
                    Dim result As UpdateItemResponse = myServiceService.UpdateItem(oContact.ItemId, propertyMail)
                    Thread.Sleep(500)
                    oContact = myServiceService.GetContact(oContact.ItemId)
                End If

                If oContact.Email1DisplayAs = user.DisplayName Then

                Else
                    Dim propertyMail As Independentsoft.Exchange.Property = New Independentsoft.Exchange.Property(ContactPropertyPath.Email1DisplayAs, user.DisplayName)
                    Dim result As UpdateItemResponse = myServiceService.UpdateItem(oContact.ItemId, propertyMail)
                    Thread.Sleep(500)
                    oContact = myServiceService.GetContact(oContact.ItemId)
                End If

                ' Both bodies are passed through xmlService_GetXmlFromCryptedString before they
                ' are compared. The contact is rewritten only when the decoded XML differs, not
                ' merely when the stored text differs.
                Dim xml_db As String = xmlService_GetXmlFromCryptedString(oContact.BodyPlainText)
                Dim xml_xml As String = xmlService_GetXmlFromCryptedString(crypted)

                If xml_db = xml_xml Then

                Else
                    Dim propertyBody As Independentsoft.Exchange.Property = New Independentsoft.Exchange.Property(ItemPropertyPath.BodyPlainText, crypted)
                    Dim result As UpdateItemResponse = myServiceService.UpdateItem(oContact.ItemId, propertyBody)
                    Thread.Sleep(500)
                    oContact = myServiceService.GetContact(oContact.ItemId)
                End If

                ' The original values are restored before the early return. The Finally block
                ' restores them again as well.
                user.mail = orgMail
                user.Login = orgLogin

                Return True
            End If

            #End Region

            #Region "Contact Create"

            ' Create path, reached only when no matching contact was found. The contact gets the
            ' same field mapping that the update path checks, plus an SMTP address type and a
            ' plain-text body.
            Dim contact As Independentsoft.Exchange.Contact = New Independentsoft.Exchange.Contact
            contact.Email1Address = user.mail
            contact.Subject = user.mail
            contact.GivenName = user.givenName
            contact.Surname = user.sn
            contact.AssistantName = user.Login
            contact.FileAsMapping = CType(11, Independentsoft.Exchange.FileAsMapping)
            contact.CompanyName = user.company
            contact.BusinessPhone = user.TelephoneNumber
            contact.Email1DisplayName = user.DisplayName
            contact.Email1DisplayAs = user.DisplayName
            contact.Email1Type = "SMTP"
            ' The body type is Text so that the serialized user can be read back through
            ' BodyPlainText in Service_Contact_Read.
            contact.Body = New Independentsoft.Exchange.Body(crypted) With {
                    .Type = Independentsoft.Exchange.BodyType.Text
                }

            ' The new contact is placed in the same Contacts folder that was searched, so the next
            ' call with the same user and z takes the update path.
            Dim CreateItemResponse = myServiceService.CreateItem(contact, myFolder)
            #End Region

            user.mail = orgMail
            user.Login = orgLogin

            Return True
        Catch exEx As Independentsoft.Exchange.ServiceRequestException
            Log.[Error]("SRE: " & exEx.Message)
            Throw New System.Exception(exEx.Message.ToString())
        Catch exWeb As WebException
            Log.[Error](exWeb.Message & "")
            Throw New System.Exception(exWeb.Message.ToString())
        Finally
            user.mail = orgMail
            user.Login = orgLogin
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Builds a user list from the address book by resolving each single letter from "a" to "z".
    ''' Entries are deduplicated by email address, and each user carries only Login, DisplayName and
    ''' the address given to the constructor.
    ''' </summary>
    Function Service_Contact_Read_Cloud_All() As List(Of OofUser)
        Dim listOofUser As List(Of OofUser) = New List(Of OofUser)
        ' The sorted list serves only as a seen-set keyed by email address; the returned list
        ' keeps the order in which entries were first found.
        Dim listCloudUsers As SortedList(Of String, CloudUsers) = New SortedList(Of String, CloudUsers)

        Try

            For i As Integer = Asc("a") To Asc("z")

                ' Progress is reported as the character code against Asc("z"), so it runs from 97
                ' to 122 of 122 rather than starting at zero.
                RaiseEvent BgwInfo(i, Asc("z"))

                Dim c As String = Chr(i)

                Try

                    ' ResolveNames is called with the letter and True. Each letter is wrapped in
                    ' its own Try, so a service or network error only skips that letter and the
                    ' loop moves on to the next one.
                    Dim result As Independentsoft.Exchange.ResolveNamesResponse = myServiceService.ResolveNames(c, True)

                    For o As Integer = 0 To result.Resolutions.Count - 1
                        Dim con = result.Resolutions(o)

                        If Not con Is Nothing Then
                            If Not con.Mailbox Is Nothing Then
                                Dim cm = con.Mailbox

                                Log.Debug("Name = " & cm.Name)
                                Log.Debug("EmailAddress = " & cm.EmailAddress)

                                Dim newCloudUser As CloudUsers = New CloudUsers With {.Name = cm.Name, .EMail = cm.EmailAddress}
                                ' An address already seen under an earlier letter is skipped, so a
                                ' mailbox matched by both "a" and "b" appears only once.
                                If Not listCloudUsers.ContainsKey(cm.EmailAddress) Then
                                    listCloudUsers.Add(cm.EmailAddress, newCloudUser)

                                    Dim user = New OofUser(cm.EmailAddress) With {
                                        .Login = cm.EmailAddress,
                                        .DisplayName = cm.Name
                                    }

                                    listOofUser.Add(user)
                                End If


                            End If

                            ' Resolved contacts, as opposed to mailboxes, are only logged and
                            ' never added to the result.
                            If Not con.Contact Is Nothing Then
                                Dim cc = con.Contact

                                Log.Debug("GivenName = " & cc.GivenName)
                                Log.Debug("GivenName = " & cc.Surname)
                                Log.Debug("EmailAddress = " & cc.Email1Address)
                            End If

                        End If
                    Next

                Catch exEx As Independentsoft.Exchange.ServiceRequestException
                    Log.Debug("Error: " & exEx.Message)
                Catch exWeb As WebException
                    Log.Debug("Error: " & exWeb.Message)
                End Try

            Next

            ' The list is returned after all 26 letters have been tried, even if every one of them
            ' failed and the list is empty.
            Return listOofUser

        Catch exEx As Independentsoft.Exchange.ServiceRequestException
            Log.Debug("Error: " & exEx.Message)
            Log.Debug("Error: " & exEx.XmlMessage)
        Catch exWeb As WebException
            Log.Debug("Error: " & exWeb.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lists every user stored in the Contacts folder by paging through all items 100 at a time and
    ''' re-reading each contact through Service_Contact_Read. Service and network errors on a page
    ''' are rethrown as a plain Exception.
    ''' </summary>
    Function Service_Contact_Read_All() As List(Of OofUser)
        Dim listOofUser As List(Of OofUser) = New List(Of OofUser)

        Try
            Me.InitServiceMailbox()

            Dim myMailbox As Independentsoft.Exchange.Mailbox = New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)
            Dim myFolder As Independentsoft.Exchange.StandardFolderId = New StandardFolderId(StandardFolder.Contacts, myMailbox)

            Dim offset As Integer = 0
            While True
                Dim view As IndexedPageView = New IndexedPageView(offset, IndexBasePoint.Beginning, 100)
                ' No filter is applied here, unlike in Service_Contact_Create, so every item in
                ' the folder is visited.
                Dim findItemResponse As FindItemResponse = myServiceService.FindItem(myFolder, AppointmentPropertyPath.AllPropertyPaths, view)

                For i As Integer = 0 To findItemResponse.Items.Count - 1

                    ' Progress is reported per item within a page (index against count minus one),
                    ' and then per page after the inner loop.
                    RaiseEvent BgwInfo(i, findItemResponse.Items.Count - 1)

                    If TypeOf findItemResponse.Items(i) Is Independentsoft.Exchange.Contact Then

                        ' Any exception while reading a single contact is logged, and that
                        ' contact is left out of the list.
                        Try

                            ' The subject is passed to Service_Contact_Read as the lookup key,
                            ' which repeats the search by email or login for each contact. Any
                            ' exception from that lookup is caught just below, and the contact is
                            ' left out of the list.
                            Dim user As OofUser = Me.Service_Contact_Read(findItemResponse.Items(i).Subject)

                            ' Contacts with an empty subject, or whose lookup returned Nothing,
                            ' are logged and left out of the list rather than added as empty
                            ' users.
                            If Not String.IsNullOrEmpty(findItemResponse.Items(i).Subject) Then
                                If Not user Is Nothing Then
                                    listOofUser.Add(user)
                                Else
                                    Log.Debug("USER IS NOTHING (Subject)= " & findItemResponse.Items(i).Subject)
                                End If
                            Else
                                Log.Debug("USER Subject is empty= " & findItemResponse.Items(i).Subject)
                            End If

                        Catch ex As Exception
                            Log.Error("Contact_Read_All: " & ex.Message)
                        End Try
                    End If
                Next

                ' The paging stop rule is the same as in Service_Contact_Create: stop once the
                ' reported next offset reaches the total.
                If findItemResponse.IndexedPagingOffset >= findItemResponse.TotalItemsInView Then
                    Exit While
                End If

                offset = findItemResponse.IndexedPagingOffset

                RaiseEvent BgwInfo(findItemResponse.IndexedPagingOffset, findItemResponse.TotalItemsInView)
            End While

        Catch exEx As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & exEx.Message)
            Throw New System.Exception(exEx.Message.ToString())
        Catch exWeb As WebException
            Log.Error(exWeb.Message & "")
            Throw New System.Exception(exWeb.Message.ToString())
        End Try

        Return listOofUser
    End Function

    ''' <summary>
    ''' Returns the user stored in the body of the matching contact, or Nothing if no contact
    ''' matches or if an EWS or network error occurs.
    ''' </summary>
    Function Service_Contact_Read(ByVal sUserMail As String) As OofUser
        Me.InitServiceMailbox()

        Dim myMailbox As Independentsoft.Exchange.Mailbox = New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)
        Dim myFolder As Independentsoft.Exchange.StandardFolderId = New StandardFolderId(StandardFolder.Contacts, myMailbox)

        Dim aUser As OofUser = Nothing

        Try
            Dim myFilter As Independentsoft.Exchange.IsEqualTo

            ' A key containing "@" is matched against the first email address; any other key is
            ' matched against AssistantName, where the login is stored.
            If sUserMail.IndexOf("@") > -1 Then
                myFilter = New IsEqualTo(ContactPropertyPath.Email1Address, sUserMail)

            Else
                myFilter = New IsEqualTo(ContactPropertyPath.AssistantName, sUserMail)
            End If
            ' This is a single FindItem call with no paging. If several contacts match, each one
            ' is parsed in turn and the last one becomes the result.
            Dim findItemResponse As FindItemResponse = myServiceService.FindItem(StandardFolder.Contacts, ContactPropertyPath.AllPropertyPaths, myFilter)

            For i As Integer = 0 To findItemResponse.Items.Count - 1
                If TypeOf findItemResponse.Items(i) Is Independentsoft.Exchange.Contact Then
                    Dim c As Independentsoft.Exchange.Contact = myServiceService.GetContact(findItemResponse.Items(i).ItemId)

                    Log.Debug("GivenName = " & c.GivenName)
                    Log.Debug("Surname = " & c.Surname)
                    Log.Debug("CompanyName = " & c.CompanyName)
                    Log.Debug("BusinessAddress = " & c.BusinessAddress)
                    Log.Debug("BusinessPhone = " & c.BusinessPhone)
                    Log.Debug("Email1DisplayName = " & c.Email1DisplayName)
                    Log.Debug("Email1Address = " & c.Email1Address)
                    Log.Debug("----------------------------------------------------------------")

                    ' The plain-text body is preferred; Body.Text is used only when no plain-text
                    ' body came back and a body object exists.
                    Dim xml As String = c.BodyPlainText

                    If xml Is Nothing AndAlso c.Body IsNot Nothing Then
                        xml = c.Body.Text
                    End If

                    ' ExchangeID records the contact's item id on the rebuilt user.
                    aUser = xmlService_XmlToUser(xml)
                    aUser.ExchangeID = c.ItemId.Id

                End If
            Next

        Catch exEx As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & exEx.Message)
        Catch exWeb As WebException
            Log.Error(exWeb.Message & "")
        End Try

        Return aUser
    End Function

    ''' <summary>
    ''' Anwendereinstellungen XML aus UserObj erstellen
    ''' </summary>
    ''' <param name="User">User ger schrieben werden soll</param>
    ''' <returns>Anwendereinstellungen als XML String</returns>
    ''' <remarks>0. Initial Version</remarks>
    Public Function xmlService_UserToXml(ByVal User As OofUser) As String
        ' Serializes the user into an XML document with root torrilorUser and returns it after
        ' passing it through xmlService_CreateCryptedString. Any failure is logged and rethrown as
        ' a plain Exception with the message.
        Dim xml As String
        Dim s As StringWriter = New StringWriter

        Try
            Dim tw As XmlTextWriter = New XmlTextWriter(s)

            ' Formatting.None writes the XML with no indentation or line breaks, so the whole
            ' document is one line.
            tw.Formatting = System.Xml.Formatting.None

            ' WriteStartDocument emits an XML declaration. Because the target is a StringWriter,
            ' that declaration reports UTF-16 encoding.
            tw.WriteStartDocument()

            ' The ServiceVersion attribute must be written straight after the root start tag and
            ' before any child element, or XmlTextWriter rejects it.
            tw.WriteStartElement("torrilorUser")

            tw.WriteAttributeString("ServiceVersion", "1.0")
            tw.WriteElementString("sAMAccountName", User.Login)
            tw.WriteElementString("msExchHideFromAddressLists", User.HideFromAddressLists.ToString())
            tw.WriteElementString("displayName", User.DisplayName)
            tw.WriteElementString("mail", User.Mail)
            tw.WriteElementString("altRecipient", User.AltRecipient)
            tw.WriteElementString("givenName", User.givenName)
            tw.WriteElementString("sn", User.sn)
            tw.WriteElementString("initials", User.initials)
            tw.WriteElementString("description", User.Description)
            tw.WriteElementString("PhysicalDeliveryOfficeName", User.PhysicalDeliveryOfficeName)
            tw.WriteElementString("telephoneNumber", User.TelephoneNumber)
            tw.WriteElementString("otherTelephone", User.otherTelephone)
            tw.WriteElementString("mailNickname", User.MailNickName)
            tw.WriteElementString("wWWHomepage", User.wWWHomepage)
            tw.WriteElementString("url", User.url)
            tw.WriteElementString("streetAddress", User.streetAdress)
            tw.WriteElementString("postOfficeBox", User.postOfficeBox)
            tw.WriteElementString("l", User.l)
            tw.WriteElementString("st", User.st)
            tw.WriteElementString("postalCode", User.postalCode)
            tw.WriteElementString("CO", User.CO)
            tw.WriteElementString("UserPrincipalName", User.UserPrincipalName)
            tw.WriteElementString("logonWorkstations", User.logonWorkstations)
            tw.WriteElementString("profilePath", User.profilePath)
            tw.WriteElementString("scriptPath", User.scriptPath)
            tw.WriteElementString("homeDirectory", User.homeDirectory)
            tw.WriteElementString("homeDrive", User.homeDrive)
            tw.WriteElementString("homePhone", User.homePhone)
            tw.WriteElementString("otherHomePhone", User.otherHomePhone)
            tw.WriteElementString("pager", User.pager)
            tw.WriteElementString("otherPager", User.otherPager)
            tw.WriteElementString("mobile", User.mobile)
            tw.WriteElementString("otherMobile", User.otherMobile)
            tw.WriteElementString("facsimileTelephoneNumber", User.FacsimileTelephoneNumber)
            tw.WriteElementString("otherFacsimileTelephoneNumber", User.otherFacsimileTelephoneNumber)
            tw.WriteElementString("ipPhone", User.ipPhone)
            tw.WriteElementString("otherIpPhone", User.otherIpPhone)
            tw.WriteElementString("info", User.info)
            tw.WriteElementString("title", User.title)
            tw.WriteElementString("preferredLanguage", User.preferredLanguage)
            tw.WriteElementString("department", User.department)
            tw.WriteElementString("company", User.company)
            tw.WriteElementString("manager", User.manager)
            tw.WriteElementString("distinguishedName", User.DistinguishedName)
            tw.WriteElementString("personalTitle", User.personalTitle)
            tw.WriteElementString("extensionName", User.extensionName)
            tw.WriteElementString("OurDisplayName", User.OurDisplayName)
            tw.WriteElementString("deliverAndRedirect", User.DeliverAndRedirect.ToString())

            ' xData is read at indexes 1 to 15, one element per extension attribute, so it must
            ' have at least 16 entries.
            For i As Integer = 1 To 15
                tw.WriteElementString("extensionAttribute" & i.ToString(), User.xData(i))
            Next

            ' Each group in MemberOf becomes a Group child of memberOf; an empty MemberOf still
            ' writes an empty memberOf element.
            tw.WriteStartElement("memberOf")

            For i As Integer = 0 To User.MemberOf.Count - 1
                tw.WriteElementString("Group", User.MemberOf(i))
            Next

            tw.WriteEndElement()

            tw.WriteStartElement("msExchDelegateListBL")

            For i As Integer = 0 To User.delegateBL.Count - 1
                Try
                    ' The flag is cleared before the directory lookup and set again only if the
                    ' lookup returns. When GetUserByDistinguishedName throws, the flag stays False
                    ' and the error is logged without stopping the loop.
                    ReadDelegateBL = False
                    Dim itm As OofUser = myADcontroller.GetUserByDistinguishedName(User.delegateBL(i))
                    ReadDelegateBL = True

                    ' A delegate is written only when the resolved user has a non-empty mail
                    ' address, and it is written by OurDisplayName rather than by its
                    ' distinguished name.
                    If Not String.IsNullOrEmpty(itm.Mail) Then
                        tw.WriteElementString("msExchDelegateUser", itm.OurDisplayName)
                    End If
                Catch ex As Exception
                    Log.Debug(User.delegateBL(i) & " User.delegateBL Ex: " & ex.Message)
                End Try
            Next

            tw.WriteEndElement()

            ' Public delegates follow the same pattern as the delegate list above, with their own
            ' flag, and each resolved entry is written as a child element also named
            ' publicDelegatesBL.
            tw.WriteStartElement("publicDelegatesBL")

            For i As Integer = 0 To User.publicDelegatesBL.Count - 1

                Try
                    ReadPublicDelegatesBL = False

                    Dim itm As OofUser = myADcontroller.GetUserByDistinguishedName(User.publicDelegatesBL(i))
                    ReadPublicDelegatesBL = True

                    If Not String.IsNullOrEmpty(itm.Mail) Then
                        tw.WriteElementString("publicDelegatesBL", itm.OurDisplayName)
                    End If
                Catch ex As Exception
                    Log.Debug(User.publicDelegatesBL(i) & " User.delegateBL Ex: " & ex.Message)
                End Try
            Next

            tw.WriteEndElement()

            tw.WriteEndElement()
            tw.Flush()

            ' The root is closed and the writer flushed before s.ToString is read, so the string
            ' passed on is the complete document.
            Dim cryptedString As String = xmlService_CreateCryptedString(s.ToString)

            tw = Nothing

            xml = cryptedString
        Catch ex As Exception
            ' Failures here include exceptions from xmlService_CreateCryptedString and a Nothing
            ' MemberOf or delegate list. Only the message is kept in the exception that is
            ' rethrown.
            Log.[Error]("UserToXml - " & ex.Message)
            Throw New System.Exception(ex.Message.ToString())
        End Try

        Return xml
    End Function

End Class
