' Keeps a list of users as XML in the personal notes of a contact in a service mailbox, and keeps
' one inbox rule named CI-Out-of-Office Manager, through the shared Microsoft Graph client
' _mssService. Creating the user contact first removes every contact filed under the fixed name,
' then adds a fresh one. Creating a rule likewise deletes same-named rules before adding. Each
' public function returns False rather than throwing when an exception is caught.
Imports Microsoft.Graph
Imports NLog
Imports Azure.Identity
Imports System.Web
Imports galnetix.modXMLHelper
Imports System.Security.Cryptography

Partial Public Class clsMSGOoFService

    '''<summary>
    ''' Delete _ci-oof-temp-users1@defaultdomain.com
    ''' </summary>
    Public Async Function Service_TempOofUsers_Delete(userIdServiceMailbox As String) As Task(Of Boolean)
        Try
            Dim NameServiceMailbox = "_ci-oof-temp-users1@defaultdomain.com"

            ' The filter matches on FileAs, the field Create sets to this same fixed name, so it
            ' finds contacts left by earlier Create calls.
            Dim contacts = _mssService.Users(userIdServiceMailbox).Contacts.Request().Filter("fileAs eq '" & NameServiceMailbox & "'").GetAsync().Result

            Dim sourceMailboxContact As String = String.Empty

            ' Every matching contact is deleted, so duplicates are cleared too; with no matches
            ' the loop is skipped and the result is True.
            For indInfo As Integer = 0 To contacts.Count - 1
                Dim contact As Contact = contacts(indInfo)
                Console.WriteLine(contact.Id)
                sourceMailboxContact = contact.Id

                ' A contact with an empty Id ends the whole call with True, so any later matches
                ' are not deleted.
                If String.IsNullOrEmpty(sourceMailboxContact) = True Then
                    Return True
                End If

                Await _mssService.Users(userIdServiceMailbox).Contacts(sourceMailboxContact).Request() _
                        .DeleteAsync()

            Next

            Return True
        Catch ex As Exception
            Log.Error(ex, "Failed Service_TempOofUsers_Delete.")
            Return False
        End Try

    End Function

    '''<summary>
    ''' Create _ci-oof-temp-users1@defaultdomain.com
    ''' </summary>
    Public Async Function Service_TempOofUsers_Create(userIdServiceMailbox As String, users As List(Of String)) As Task(Of Boolean)
        Try

            ' Delete catches its own errors and returns False, and that result is ignored here, so
            ' creation still goes ahead after a failed delete.
            Try
                Dim result = Await Service_TempOofUsers_Delete(userIdServiceMailbox)
            Catch ex As Exception
                Return False
            End Try

            Dim NameServiceMailbox = "_ci-oof-temp-users1@defaultdomain.com"

            Dim saveContract As New Contact

            Dim addres = New EmailAddress()
            addres.Address = NameServiceMailbox

            Dim listaddres = New List(Of EmailAddress)
            listaddres.Add(addres)

            saveContract.EmailAddresses = listaddres
            saveContract.GivenName = NameServiceMailbox
            ' FileAs must equal the fixed name, or a later Delete would not find this contact.
            saveContract.FileAs = NameServiceMailbox

            ' The user list is serialized to XML and stored in PersonalNotes.
            Dim xmltext = xmlService_TempOofUsersToXml(users)
            saveContract.PersonalNotes = xmltext

            Dim resultContract = Await _mssService.Users(userIdServiceMailbox).Contacts.Request().AddAsync(saveContract)

            Return True
        Catch ex As Exception
            Log.Error(ex, "Failed to Service_TempOofUsers_Create.")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Works like Service_TempOofUsers_Create, but the caller gives the name and the notes content,
    ''' and nothing is deleted first, so repeated calls add duplicate contacts.
    ''' </summary>
    Public Async Function Service_Universal_Create(userIdServiceMailbox As String, servicemail As String, content As String) As Task(Of Boolean)
        Try
            Dim saveContract As New Contact

            Dim addres = New EmailAddress()
            addres.Address = servicemail

            Dim listaddres = New List(Of EmailAddress)
            listaddres.Add(addres)

            saveContract.EmailAddresses = listaddres
            saveContract.GivenName = servicemail
            saveContract.FileAs = servicemail

            Dim xmltext = content
            saveContract.PersonalNotes = xmltext

            Dim resultContract = Await _mssService.Users(userIdServiceMailbox).Contacts.Request().AddAsync(saveContract)

            Return True
        Catch ex As Exception
            Log.Error(ex, "Failed to Service_TempOofUsers_Create.")
            Return False
        End Try

    End Function

    Public Async Function DeleteMessageRule(userIdMailbox As String, sRuleID As String) As Task(Of Boolean)
        Try
            Log.Debug("DeleteMessageRule:" & sRuleID)
            Await _mssService.Users(userIdMailbox).MailFolders.Inbox.MessageRules(sRuleID).Request().DeleteAsync()
            Return True
        Catch ex As Exception
            Log.Error(ex, "Failed to DeleteMessageRule.")
            Return False
        End Try
    End Function

    Public Async Function CreateMessageRule(userIdMailbox As String, OoFrule As MessageRule) As Task(Of Boolean)
        Try
            Log.Debug("CreateMessageRule:" & OoFrule?.DisplayName)

            ' A null rule is treated as success, and existing rules are left in place.
            If OoFrule Is Nothing Then Return True

            'delete existing CI-Out-of-Office Manager rule

            Dim result = Await _mssService.Users(userIdMailbox).MailFolders.Inbox.MessageRules.Request().Filter($"displayName eq 'CI-Out-of-Office Manager'").GetAsync()
            ' Removes every rule with this display name so that repeated calls don't pile up
            ' copies. DeleteMessageRule reports a failure as False instead of throwing, so the
            ' loop continues and the new rule is still added.
            For ind As Integer = 0 To result.Count - 1
                Dim save = result(ind)
                Await DeleteMessageRule(userIdMailbox, save.Id)
            Next

            Dim resultsaveOoFrule = Await _mssService.Users(userIdMailbox).MailFolders.Inbox.MessageRules.Request().AddAsync(OoFrule)
            Return True
        Catch ex As Exception
            Log.Error(ex, "Failed to CreateMessageRule.")
            Return False
        End Try
    End Function

    Public Enum myFormat As Integer
        htm = 0
        rtf = 1
        txt = 2
    End Enum

End Class
