' Stores three kinds of data as contact items in the Contacts folder of the mailbox named by
' gSettings.GlobalSettings.EWSMail: a group list, a users table, and named CUS user lists. Each
' item is found by its Email1Address. Every method first calls InitServiceMailbox and then works
' through myServiceService, either finding contacts by an exact address or by an address prefix.
' Group and users-table bodies hold XML handled by modXMLHelper, while CUS bodies hold user names
' joined by semicolons. Delete and scan loops read 100 items per page and raise BgwInfo with
' progress between pages. Read methods log service and web errors and return what they have, while
' create and delete methods log them and rethrow them as plain Exceptions.
Imports System.ComponentModel
Imports System.Net
Imports System.Security.Cryptography
Imports System.ServiceModel
Imports System.Web
Imports galnetix.EWS_2016
Imports Independentsoft.Exchange

Partial Public Class clsWebService


#Region "Restore"

    ''' <summary>
    ''' Gibt alle Exchange-Gruppen zurück
    ''' </summary>
    Public Function Service_Group_Read_All() As List(Of GroupModel)
        ' InitServiceMailbox must run first, because every later call goes through
        ' myServiceService.
        Call Me.InitServiceMailbox()

        ' _ret is only assigned after a successful search, so a caught service or web error makes
        ' the function return Nothing rather than an empty list.
        Dim _ret As List(Of GroupModel)
        Dim myMailbox As New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)
        Dim parentFolderId As StandardFolderId = New StandardFolderId(StandardFolder.Contacts, myMailbox)
        Dim strGroupname = "_ci-oof-groups@defaultdomain.com"
        ' The restriction matches only contacts whose Email1Address equals the group address
        ' exactly, not by prefix.
        Dim contactRestriction As New Independentsoft.Exchange.IsEqualTo(ContactPropertyPath.Email1Address, strGroupname)

        Dim _Groups As New List(Of GroupModel)
        Try

            ' There is no page view here, so only the items returned by this single FindItem call
            ' are examined.
            Dim resultContacts As FindItemResponse = myServiceService.FindItem(StandardFolder.Contacts, ContactPropertyPath.AllPropertyPaths, contactRestriction)
            For ind As Integer = 0 To resultContacts.Items.Count - 1
                If TypeOf (resultContacts.Items(ind)) Is Independentsoft.Exchange.Contact Then
                    Dim itmGroup As Independentsoft.Exchange.Contact = CType(resultContacts.Items(ind), Independentsoft.Exchange.Contact)
                    ' The search result is used only for the ItemId. GetContact loads the full
                    ' item so that its plain-text body can be read.
                    Dim objGroup As Independentsoft.Exchange.Contact = myServiceService.GetContact(itmGroup.ItemId)
                    ' Each matching contact replaces _Groups instead of adding to it, so when
                    ' several contacts share the address, the body of the last one in the result
                    ' wins.
                    _Groups = modXMLHelper.xmlService_XmlToGroups(objGroup.BodyPlainText)
                End If
            Next

            _ret = _Groups

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & ex.Message)
        Catch ex As WebException
            Log.Error($"{ex.Message}" & "")
        End Try

        Return _ret

    End Function

    ''' <summary>
    ''' löscht alle Gruppendaten für die Wiederherstellung
    ''' </summary>
    Private Sub Service_Group_Delete()
        Try
            Call Me.InitServiceMailbox()

            Dim myMailbox As New Mailbox(gSettings.GlobalSettings.EWSMail)
            Dim parentFolderId As StandardFolderId = New StandardFolderId(StandardFolder.Contacts, myMailbox)
            Dim strGroupName = "_ci-oof-groups@defaultdomain.com"
            Dim contactRestriction As New IsEqualTo(ContactPropertyPath.Email1Address, strGroupName)

            Log.Debug("Service_Group_Delete")

            ' This is the index-based paging offset sent with each request. It starts at the first
            ' item of the view.
            Dim currentOffset As Integer = 0

            Do

                ' Pages hold 100 items. The loop ends once the returned offset reaches the view
                ' total; otherwise the next request starts at that returned offset less the items deleted.
                Dim pageView As New IndexedPageView(currentOffset, IndexBasePoint.Beginning, 100)
                ' Counts the hard deletes on the current page so that the next offset can be
                ' shifted back by that many.
                Dim deletedCount As Integer = 0

                Dim resultContacts As FindItemResponse = myServiceService.FindItem(parentFolderId, AppointmentPropertyPath.AllPropertyPaths, contactRestriction, pageView)

                For ind As Integer = 0 To resultContacts.Items.Count - 1
                    If TypeOf (resultContacts.Items(ind)) Is Independentsoft.Exchange.Contact Then
                        ' HardDelete removes the item permanently rather than moving it to Deleted
                        ' Items. This is why later pages shift down.
                        myServiceService.DeleteItem(resultContacts.Items(ind).ItemId, DeleteType.HardDelete)
                        deletedCount += 1
                    End If
                Next

                If resultContacts.IndexedPagingOffset >= resultContacts.TotalItemsInView Then
                    Exit Do
                End If

                ' Worked example: 250 matches, the first page returns 100 and all are deleted, and
                ' the returned offset is 100 with a total of 250. The next request then starts at
                ' 100 − 100 = 0, which is where the former item 100 now sits.
                currentOffset = resultContacts.IndexedPagingOffset - deletedCount

                ' Progress is reported only when another page follows. The last page exits before
                ' this line.
                RaiseEvent BgwInfo(resultContacts.IndexedPagingOffset, resultContacts.TotalItemsInView)
            Loop
        Catch sre As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & sre.Message)
            ' The rethrown Exception carries only the message, so callers lose the original
            ' exception type and stack trace.
            Throw New Exception(sre.Message.ToString)
        Catch ex As Exception
            ' Any other failure, including errors from DeleteItem, is also wrapped in a plain
            ' Exception and rethrown.
            Throw New Exception(ex.Message.ToString)
        End Try

    End Sub

#End Region

#Region "Users Table"

    ''' <summary>
    ''' erzeugt das User-Table in Exchange
    ''' </summary>
    ''' <param name="users">Liste der Benutzer mit Berechtigung</param>
    Public Function Service_UsersTable_Create(users As List(Of UsersTableReader)) As Boolean
        ' Stays False unless both contacts have been created.
        Dim _ret As Boolean

        Try
            ' Existing users-table contacts are removed before new ones are written. If that
            ' removal fails, the error is only logged, Delay(1) is called, and creation continues
            ' anyway.
            Call Service_UsersTable_Delete()
        Catch ex As Exception
            Log.Error(ex, "Service_UsersTable_Create:")
            Call Delay(1)
        End Try

        Try
            Call Me.InitServiceMailbox()

            Dim myMailbox As New Mailbox(gSettings.GlobalSettings.EWSMail)
            Dim fldContacts As StandardFolderId = New StandardFolderId(StandardFolder.Contacts, myMailbox)

            Dim strCUSName = "_ci-oof-users@defaultdomain.com"

            Log.Debug("Service_UsersTable_Create: " & strCUSName)

            Dim itmCus As New Contact With {
            .Email1Address = strCUSName,
            .Subject = strCUSName,
            .Surname = strCUSName,
            .FileAsMapping = FileAsMapping.Surname,
            .Email1Type = "SMTP"
            }
            ' The whole user list is serialized to XML and stored as the contact's plain-text
            ' body. Service_UsersTable_Read_All parses it back.
            Dim _Body As String = xmlService_OofUsersToXml(users)
            itmCus.Body = New Body(_Body) With {.Type = BodyType.PlainText}

            ' Creates the primary contact, which Service_UsersTable_Read_All looks up by its exact
            ' Email1Address.
            myServiceService.CreateItem(itmCus, fldContacts)

            Dim strCUSNameBackup = "_ci-oof-users-Backup@defaultdomain.com"

            Log.Debug("Service_UsersTable_Create: " & strCUSNameBackup)

            Dim itmCusBackup As New Contact
            ' This assignment makes itmCusBackup refer to the same Contact object as itmCus, so
            ' the new Contact created on the previous line is discarded. The lines below change
            ' the fields of that shared object.
            itmCusBackup = itmCus
            itmCusBackup.Email1Address = strCUSNameBackup
            itmCusBackup.Subject = strCUSNameBackup
            itmCusBackup.Surname = strCUSNameBackup
            itmCusBackup.FileAsMapping = FileAsMapping.Surname
            itmCusBackup.Email1Type = "SMTP"
            ' The second CreateItem sends the same object with the backup address fields. The
            ' stored item therefore carries the same XML body under the backup name.
            myServiceService.CreateItem(itmCusBackup, fldContacts)

            Log.Debug("Service_UsersTable_Create: DONE")

            _ret = True

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Error("Service_UsersTable_Create SRE: " & ex.Message)
            ' Both service and web errors are rethrown with only their message, so callers never
            ' see False from this function, only an exception.
            Throw New Exception(ex.Message.ToString)
        Catch ex As WebException
            Log.Error("Service_UsersTable_Create:" & ex.Message)
            Throw New Exception(ex.Message.ToString)
        End Try
        Return _ret

    End Function

    ''' <summary>
    ''' Gibt alle User-Einträge zurück
    ''' </summary>
    Public Function Service_UsersTable_Read_All() As List(Of UsersTableReader)
        Call Me.InitServiceMailbox()

        Dim myMailbox As New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)
        Dim parentFolderId As StandardFolderId = New StandardFolderId(StandardFolder.Contacts, myMailbox)
        Dim strCUSName = "_ci-oof-users@defaultdomain.com"
        Dim contactRestriction As New Independentsoft.Exchange.IsEqualTo(ContactPropertyPath.Email1Address, strCUSName)

        Dim lstUsers As New List(Of UsersTableReader)
        Try
            ' The search uses an exact match on the users-table address and no page view.
            Dim resultContacts As FindItemResponse = myServiceService.FindItem(StandardFolder.Contacts, ContactPropertyPath.AllPropertyPaths, contactRestriction)
            For ind As Integer = 0 To resultContacts.Items.Count - 1
                If TypeOf (resultContacts.Items(ind)) Is Independentsoft.Exchange.Contact Then
                    Dim itmCus As Independentsoft.Exchange.Contact = CType(resultContacts.Items(ind), Independentsoft.Exchange.Contact)
                    Dim objCus As Independentsoft.Exchange.Contact = myServiceService.GetContact(itmCus.ItemId)
                    ' Only the first contact that matches is parsed. Exit For ignores any further
                    ' duplicates.
                    lstUsers = modXMLHelper.xmlService_XmlToOofUsers(objCus.BodyPlainText)
                    Exit For
                End If
            Next
        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & ex.Message)
        Catch ex As WebException
            Log.Error($"{ex.Message}" & "")
        End Try

        ' lstUsers starts as an empty list, so it is never Nothing here, even after a caught error
        ' or when no contact is found.
        Log.Debug("Service_UsersTable_Read_All: DONE - Count: " & lstUsers.Count - 1)
        Return lstUsers

    End Function

    ''' <summary>
    ''' löscht alle Benutzer-Table-Daten
    ''' </summary>
    Private Sub Service_UsersTable_Delete()
        Try
            Call Me.InitServiceMailbox()

            Dim myMailbox As New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)
            Dim parentFolderId As StandardFolderId = New StandardFolderId(StandardFolder.Contacts, myMailbox)
            Dim strCUSName = "_ci-oof-users@defaultdomain.com"
            ' This is the same exact-address restriction that Service_UsersTable_Read_All uses.
            ' Only the primary users-table address is matched, not the backup address.
            Dim contactRestriction As New Independentsoft.Exchange.IsEqualTo(ContactPropertyPath.Email1Address, strCUSName)

            Log.Debug("Service_UsersTable_Delete")

            Dim currentOffset As Integer = 0

            ' This loop follows the same paging scheme as Service_Group_Delete. Each page of up to
            ' 100 items is hard-deleted, and the offset is pulled back by the number deleted.
            Do

                Dim pageView As New IndexedPageView(currentOffset, IndexBasePoint.Beginning, 100)
                Dim deletedCount As Integer = 0

                Dim resultContacts As FindItemResponse = myServiceService.FindItem(parentFolderId, AppointmentPropertyPath.AllPropertyPaths, contactRestriction, pageView)

                For ind As Integer = 0 To resultContacts.Items.Count - 1
                    If TypeOf (resultContacts.Items(ind)) Is Independentsoft.Exchange.Contact Then
                        myServiceService.DeleteItem(resultContacts.Items(ind).ItemId, DeleteType.HardDelete)
                        deletedCount += 1
                    End If
                Next

                If resultContacts.IndexedPagingOffset >= resultContacts.TotalItemsInView Then
                    Exit Do
                End If

                ' Example: the first page returns offset 100 out of 180 and 100 contacts are
                ' deleted. The next request then starts at 0, where the remaining 80 now sit.
                currentOffset = resultContacts.IndexedPagingOffset - deletedCount

                RaiseEvent BgwInfo(resultContacts.IndexedPagingOffset, resultContacts.TotalItemsInView)
            Loop
        Catch sre As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & sre.Message)
            Throw New Exception(sre.Message.ToString)
        Catch ex As Exception
            ' Every exception raised in this method reaches Service_UsersTable_Create as a plain
            ' Exception, and that method only logs it.
            Throw New Exception(ex.Message.ToString)
        End Try

    End Sub

#End Region

#Region "CUS History"
    ''' <summary>
    ''' erzeugt oder erweitert eine CUS - verlauf Datei
    ''' </summary>
    ''' <param name="CUSName">Name der CUS-Datei</param>
    ''' <param name="users">Liste der Benutzer mit Berechtigung</param>
    Public Function Service_CUS_Create(CUSName As String, users As List(Of String)) As Boolean
        Dim _ret As Boolean
        Try
            Call Me.InitServiceMailbox()

            Dim myMailbox As New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)
            Dim parentFolderId As StandardFolderId = New StandardFolderId(StandardFolder.Contacts, myMailbox)

            Dim strCUSName = "_ci-oof-cus_" & CUSName & "@defaultdomain.com"

            ' Stays Nothing unless a matching contact is found. This value decides below between
            ' updating and creating.
            Dim CUS As Contact = Nothing
            Dim CUSRestriction As New Independentsoft.Exchange.IsEqualTo(ContactPropertyPath.Email1Address, strCUSName)

            Dim currentOffset As Integer = 0

            Do
                ' Nothing is deleted in this loop, so each next page starts exactly at the
                ' returned offset.
                Dim pageView As New IndexedPageView(currentOffset, IndexBasePoint.Beginning, 100)
                Dim resultCUS As FindItemResponse = myServiceService.FindItem(parentFolderId, AppointmentPropertyPath.AllPropertyPaths, CUSRestriction, pageView)

                For ind As Integer = 0 To resultCUS.Items.Count - 1
                    If TypeOf (resultCUS.Items(ind)) Is Independentsoft.Exchange.Contact Then
                        ' Overwritten for each match on each page, so the last matching contact
                        ' found is the one that gets updated.
                        CUS = myServiceService.GetContact(resultCUS.Items(ind).ItemId)
                    End If
                Next
                If resultCUS.IndexedPagingOffset >= resultCUS.TotalItemsInView Then
                    Exit Do
                End If

                currentOffset = resultCUS.IndexedPagingOffset

                RaiseEvent BgwInfo(resultCUS.IndexedPagingOffset, resultCUS.TotalItemsInView)
            Loop

            If CUS IsNot Nothing Then
                Log.Debug("GivenName = " & CUS.GivenName)
                Log.Debug("Surname = " & CUS.Surname)
                Log.Debug("Email1Address = " & CUS.Email1Address)
                Log.Debug("----------------------------------------------------------------")

                Dim _updProps As New List(Of Independentsoft.Exchange.Property)
                Dim _UserList As String = String.Empty
                ' Joins the names with ";" and no trailing separator. For example, {"a","b","c"}
                ' gives "a;b;c", and an empty list gives an empty string.
                For i = 0 To users.Count - 1
                    _UserList = _UserList & users(i)
                    If i < users.Count - 1 Then
                        _UserList = _UserList & ";"
                    End If
                Next
                ' The new body replaces the stored one rather than appending to it, so the item
                ' afterwards holds only the users passed in this call.
                Dim bodyProperty As New Independentsoft.Exchange.Property(ItemPropertyPath.BodyPlainText, _UserList)
                _updProps.Add(bodyProperty)
                myServiceService.UpdateItem(CUS.ItemId, _updProps)

                ' Returns straight away, so _ret is only used in the create branch.
                Return True

            Else
                ' When no contact has this address yet, a new one is created with the same address
                ' in Email1Address, Subject and Surname.
                Dim newContact As New Contact With {
                .Email1Address = strCUSName,
                .Subject = strCUSName,
                .Surname = strCUSName,
                .FileAsMapping = FileAsMapping.Surname,
                .Email1Type = "SMTP"
                }
                ' Built the same way as in the update branch, so both paths store the same "a;b;c"
                ' format that Service_CUS_Read splits on.
                Dim _Body As String = String.Empty
                For i = 0 To users.Count - 1
                    _Body = _Body & users(i)
                    If i < users.Count - 1 Then
                        _Body = _Body & ";"
                    End If
                Next
                newContact.Body = New Body(_Body) With {.Type = BodyType.PlainText}

                myServiceService.CreateItem(newContact, parentFolderId)

                _ret = True

            End If
        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & ex.Message)
            Throw New Exception(ex.Message.ToString)
        Catch ex As WebException
            Log.Error($"{ex.Message}" & "")
            Throw New Exception(ex.Message.ToString)
        End Try

        ' Any caught error has already been rethrown, so reaching this line means the new contact
        ' was created.
        Return _ret

    End Function

    ''' <summary>
    ''' gibt die Benutzer einer CUS-Datei zurück
    ''' </summary>
    ''' <param name="CUSName">Name der CUS-Datei</param>
    Public Function Service_CUS_Read(CUSName As String) As List(Of String)
        Call Me.InitServiceMailbox()

        ' Left as Nothing when a service or web error is caught before it is assigned.
        Dim _ret As List(Of String)

        Dim myMailbox As New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)
        Dim parentFolderId As StandardFolderId = New StandardFolderId(StandardFolder.Contacts, myMailbox)
        Dim strCUSName = "_ci-oof-cus_" & CUSName & "@defaultdomain.com"
        Dim CUSRestriction As New Independentsoft.Exchange.IsEqualTo(ContactPropertyPath.Email1Address, strCUSName)

        Dim _Users As New List(Of String)

        Try

            Dim resultCUS As FindItemResponse = myServiceService.FindItem(StandardFolder.Contacts, ContactPropertyPath.AllPropertyPaths, CUSRestriction)
            For ind As Integer = 0 To resultCUS.Items.Count - 1
                If TypeOf (resultCUS.Items(ind)) Is Independentsoft.Exchange.Contact Then
                    Dim itmCus As Independentsoft.Exchange.Contact = CType(resultCUS.Items(ind), Independentsoft.Exchange.Contact)
                    Dim objCus As Independentsoft.Exchange.Contact = myServiceService.GetContact(itmCus.ItemId)
                    ' Splitting on ";" reverses the join in Service_CUS_Create. An empty body
                    ' yields one empty-string entry, not an empty array.
                    Dim items As String() = objCus.BodyPlainText.Split(";"c)
                    ' AddRange collects the users of every matching contact, so duplicates of the
                    ' same CUS address are merged rather than replaced.
                    _Users.AddRange(items)
                End If
            Next
            _ret = _Users
        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & ex.Message)
        Catch ex As WebException
            Log.Error($"{ex.Message}" & "")
        End Try

        Return _ret

    End Function

    ''' <summary>
    ''' löscht alle CUS-Files, die älter als X Tage sind
    ''' </summary>
    ''' <param name="xDays">Anzahl Tage</param>
    Public Sub Service_CUS_DeleteOlder(xDays As Integer)
        Try
            Call Me.InitServiceMailbox()

            Dim myMailbox As New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)
            Dim parentFolderId As StandardFolderId = New StandardFolderId(StandardFolder.Contacts, myMailbox)
            Dim strCUSName = "_ci-oof-cus_"
            ' The prefix match is case-insensitive, so every CUS contact is visited regardless of
            ' its name suffix.
            Dim contactRestriction As New Independentsoft.Exchange.Contains(ContactPropertyPath.Email1Address, strCUSName, ContainmentMode.Prefixed, ContainmentComparison.IgnoreCase)

            Log.Debug("Service_CUS_DeleteOlder: " & xDays)

            Dim currentOffset As Integer = 0

            Do

                Dim pageView As New IndexedPageView(currentOffset, IndexBasePoint.Beginning, 100)
                Dim deletedCount As Integer = 0

                Dim resultContacts As FindItemResponse = myServiceService.FindItem(parentFolderId, AppointmentPropertyPath.AllPropertyPaths, contactRestriction, pageView)

                For ind As Integer = 0 To resultContacts.Items.Count - 1
                    If TypeOf (resultContacts.Items(ind)) Is Independentsoft.Exchange.Contact Then
                        ' Each item has its own Try. An item whose name cannot be parsed is logged
                        ' and skipped, and the scan continues with the next item.
                        Try
                            Dim strCus As String = DirectCast(resultContacts.Items(ind), Independentsoft.Exchange.Contact).DisplayName
                            ' Takes the eight characters of DisplayName that follow the
                            ' twelve-character prefix. A DisplayName that is too short throws here
                            ' and is caught below.
                            strCus = strCus.Substring(strCUSName.Length, 8)
                            ' Characters 0–1 are read as the day, 2–3 as the month and 4–7 as the
                            ' year. The strings are converted implicitly to the integers that
                            ' DateSerial expects.
                            Dim cusDate As Date = DateSerial(strCus.Substring(4, 4), strCus.Substring(2, 2), strCus.Substring(0, 2))
                            ' An item is kept only if its date is strictly later than today minus
                            ' xDays. With xDays = 7, an item dated six days ago survives and one
                            ' dated exactly seven days ago is deleted. With xDays = 0, anything
                            ' dated today or earlier is deleted.
                            If cusDate > Today.AddDays(-xDays) Then
                                Continue For
                            End If
                            myServiceService.DeleteItem(resultContacts.Items(ind).ItemId, DeleteType.HardDelete)
                            deletedCount += 1
                        Catch ex As Exception
                            Log.Error("Service_CUS_DeleteOlder: " & ex.Message)
                        End Try
                    End If
                Next

                If resultContacts.IndexedPagingOffset >= resultContacts.TotalItemsInView Then
                    Exit Do
                End If

                ' Only deleted items are subtracted, because kept and skipped items still hold
                ' their positions in the view. For example, offset 100 with 30 deleted gives a
                ' next start of 70.
                currentOffset = resultContacts.IndexedPagingOffset - deletedCount

                RaiseEvent BgwInfo(resultContacts.IndexedPagingOffset, resultContacts.TotalItemsInView)
            Loop
        Catch sre As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & sre.Message)
            Throw New Exception(sre.Message.ToString)
        Catch ex As Exception
            ' A failure outside the per-item Try, such as a FindItem error, stops the scan and is
            ' rethrown with only its message.
            Throw New Exception(ex.Message.ToString)
        End Try

    End Sub

#End Region

End Class
