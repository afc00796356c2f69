' Maintains out-of-office state and forwarding for mailbox users, plus the stored list of
' temporarily absent users. HandleTempDates compares the users stored before this run with the
' current temporary list. For users who dropped out, it turns off out-of-office and clears their
' forwarding rules, then writes the merged list back. SetForwardInfo clears a user's rules, sets
' forwarding through the directory controller, or replaces the inbox rule through Microsoft Graph,
' depending on the user's flags and the settings. Clearing goes through ResetForwardInfo or
' ResetCIRulesAsync. SaveCUSState stores a snapshot of the current out-of-office users and prunes
' older entries.
Option Strict Off
Option Explicit On

Imports galnetix.modGlobal

Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports Microsoft.Graph
Imports Independentsoft.Exchange
Imports System.ServiceModel.Duplex
Imports System.DirectoryServices.ActiveDirectory

Partial Public Class clsMSGOoFService
    ''' <summary>
    ''' Runs only when SaveOOFState is set. Creation is awaited before the cleanup call, so the new
    ''' snapshot exists before entries beyond the limit of 30 are removed. As an Async Sub it
    ''' returns nothing to await, so the caller resumes at the first Await and exceptions here do
    ''' not reach the caller's Try.
    ''' </summary>
    Private Async Sub SaveCUSState(sServiceUser As String, sCUSName As String, lOusersOutOfOffice As List(Of String))
        If SaveOOFState Then
            Await Service_CUS_Create(sServiceUser, sCUSName, lOusersOutOfOffice)
            Await Service_CUS_Delete_olderThen(sServiceUser, 30)
        End If
    End Sub
    ''' <summary>
    ''' Reconciles DBTempBevoreAction (users stored as temporary before this run) with strTempListe
    ''' (users temporary now). A stored user missing from the current list is switched back to in
    ''' office and has forwarding cleared, unless they are in UsersErrorList or SetOnly is set.
    ''' SetOnly users and failed users are put back into strTempListe so they stay stored. Example:
    ''' stored [a, b], current [a], no errors: a is kept, b is reset, and [a] is saved.
    ''' </summary>
    Private Async Sub HandleTempDates(selectValues As String, sExtensions As String, sServiceUser As String, ByVal CustomerSettings As Settings)
        Dim tmpOoFUser As OofUser

        ' When JustSwitchFullDay is on, nothing is reconciled and the stored list is not
        ' rewritten.
        If CustomerSettings.JustSwitchFullDay Then
            LogMe(NLog.LogLevel.Debug, $"HandleTempDATES Appointment is not FullDay. Option to set is disabled.")
            Exit Sub
        End If
        LogMe(NLog.LogLevel.Debug, "HandleTempDates (DoWork)")

        ' With an empty current list, every stored temporary user is reset except those in the
        ' error list, and none is reset with SetOnly.
        If strTempListe.Count = 0 Then
            LogMe(NLog.LogLevel.Debug, "Templiste Count = 0 (DoWork)")

            If DBTempBevoreAction.Count > 0 Then
                For i = 0 To DBTempBevoreAction.Count - 1

                    ' prüfen ob user-aus-DB in Fehlerliste ist (weil er im Fehler enthalten ist) --> dann nicht ZURÜCKSETZEN
                    Dim bFoundinErrorList As Boolean = False
                    ' Addresses are compared lower-cased, so a difference only in case still
                    ' counts as a match.
                    For k = 0 To UsersErrorList.Count - 1
                        If (DBTempBevoreAction(i).ToLower = UsersErrorList(k).Mail.ToLower) Then
                            bFoundinErrorList = True
                            Exit For
                        End If
                    Next
                    If bFoundinErrorList Then
                        LogMe(NLog.LogLevel.Error, $"User is in ERRORList while something happens at Exchange: {DBTempBevoreAction(i)} - no TEMP-State will be changed")
                        Continue For
                    End If

                    ' SetOnly keeps the user stored as temporary instead of resetting them; the
                    ' case-sensitive Contains check only prevents an exact duplicate.
                    If CustomerSettings.SetOnly Then
                        LogMe(NLog.LogLevel.Debug, $"User {DBTempBevoreAction(i)} skipped while SETONLY in ToofUsers: ")
                        If Not strTempListe.Contains(DBTempBevoreAction(i)) Then
                            strTempListe.Add(DBTempBevoreAction(i))
                        End If
                        Continue For
                    End If

                    Try
                        ' The user's data is read fresh. A Nothing result skips the user without
                        ' re-adding them, so they drop out of the stored list.
                        tmpOoFUser = Await GetUserDataMSG(DBTempBevoreAction(i), selectValues, sExtensions, True)
                        If tmpOoFUser IsNot Nothing Then
                            LogMe(NLog.LogLevel.Debug, "Set state for " & DBTempBevoreAction(i) & " to oofstate.disabled = inside Office")

                            ' The state is changed on the local object first and then sent by
                            ' UpdateUserOOFManagerMailBoxSettings.
                            tmpOoFUser.OofSettings.State = OutOfOfficeState.Disabled

                            Await UpdateUserOOFManagerMailBoxSettings(tmpOoFUser)

                            ' Users matching the customer's GroupInfoList keep their forwarding
                            ' rules.
                            If Not CheckforIgnore(tmpOoFUser, CustomerSettings.GroupInfoList) Then
                                ' ResetForwardInfo is not awaited, so the debug line below is
                                ' written before the rules are gone. Its errors are logged inside
                                ' it and do not reach this Catch.
                                ResetForwardInfo(tmpOoFUser)
                                LogMe(NLog.LogLevel.Debug, $"Forwarding reset in TEMPUSER.")
                            Else
                                LogMe(NLog.LogLevel.Debug, $"Forwarding skipped")
                            End If

                        End If
                    Catch ex As Exception
                        ' A failed reset is logged as an error. The user is re-added,
                        ' so they stay in the stored list and are retried next run.
                        LogMe(NLog.LogLevel.Error, $"ERROR in TEMP-APPOINTMENT: {ex.ToString}")
                        If Not strTempListe.Contains(DBTempBevoreAction(i)) Then
                            strTempListe.Add(DBTempBevoreAction(i))
                        End If
                    End Try
                Next
            Else
                LogMe(NLog.LogLevel.Debug, "DBTMP count = 0 (DoWork)...")
            End If
        Else
            ' Liste temp User
            LogMe(NLog.LogLevel.Debug, "Templiste is to compare...")

            Dim bFound As Boolean = False
            ' Each stored user is looked up case-insensitively in the current list. The error-list
            ' check runs for every user but only matters when the user is not found.
            For ii = 0 To DBTempBevoreAction.Count - 1
                bFound = False
                For i = 0 To strTempListe.Count - 1
                    If DBTempBevoreAction(ii).ToLower = strTempListe(i).ToLower Then
                        bFound = True
                        Exit For
                    End If
                Next
                LogMe(NLog.LogLevel.Debug, "Userfound - checking Templiste: " & DBTempBevoreAction(ii) & " --- " & bFound)

                Dim bFoundinErrorList = False
                For i = 0 To UsersErrorList.Count - 1
                    If (DBTempBevoreAction(ii).ToLower = UsersErrorList(i).Mail.ToLower) Then
                        bFoundinErrorList = True
                        Exit For
                    End If
                Next

                If (bFound) Then
                    ' CONTINUE - weil BEIDE LISTEN IDENTISCH
                    Continue For
                Else
                    ' prüfen ob user-aus-DB in Fehlerliste ist (weil er im Fehler enthalten ist) --> dann nicht ZURÜCKSETZEN
                    If (bFoundinErrorList) Then
                        LogMe(NLog.LogLevel.Error, $"User is in ERRORList while something happens at Exchange: {DBTempBevoreAction(ii)} - no TEMP-State will be changed")
                        Continue For
                    Else
                        ' LISTE DB-AVTIVE-TMP größer als Templiste-->
                        ' User kann zurückgesetzt werden, da: 
                        ' NICHT in Templiste vorhanden, oder er ist in der DB-TMP-Liste enthalten, weil er in der zweiten Datenbankabfrage TEMP-MSG-OOO-User dazu kommt, jedoch im ersten durchlauf Nicht zu den aktiven zählt

                        LogMe(NLog.LogLevel.Debug, "Handle User from ToofUsers: " & DBTempBevoreAction(ii))

                        Try
                            ' Same SetOnly rule as in the empty-list branch: the user is kept
                            ' stored instead of being reset.
                            If CustomerSettings.SetOnly Then
                                LogMe(NLog.LogLevel.Debug, $"User {DBTempBevoreAction(ii)} skipped while SETONLY in ToofUsers: ")
                                If Not strTempListe.Contains(DBTempBevoreAction(ii)) Then
                                    strTempListe.Add(DBTempBevoreAction(ii))
                                End If
                            Else
                                LogMe(NLog.LogLevel.Debug, $"Clear User from ToofUsers: {DBTempBevoreAction(ii)}")
                                tmpOoFUser = Await GetUserDataMSG(DBTempBevoreAction(ii), selectValues, sExtensions, True)
                                If tmpOoFUser IsNot Nothing Then
                                    LogMe(NLog.LogLevel.Debug, "Set state for " & DBTempBevoreAction(ii) & " to oofstate.disabled = inside Office")

                                    tmpOoFUser.OofSettings.State = OutOfOfficeState.Disabled

                                    Await UpdateUserOOFManagerMailBoxSettings(tmpOoFUser)

                                    If Not CheckforIgnore(tmpOoFUser, CustomerSettings.GroupInfoList) Then
                                        ResetForwardInfo(tmpOoFUser)
                                        LogMe(NLog.LogLevel.Debug, $"Forwarding reset in TEMPUSER.")
                                    Else
                                        LogMe(NLog.LogLevel.Debug, $"Forwarding skipped")
                                    End If

                                End If
                            End If
                        Catch ex As Exception
                            LogMe(NLog.LogLevel.Error, $"ERROR in TEMP-APPOINTMENT: {ex.ToString}")
                            ' Re-adding keeps a user whose reset threw in the stored list, so the
                            ' reset is attempted again on a later run.
                            If Not strTempListe.Contains(DBTempBevoreAction(ii)) Then
                                strTempListe.Add(DBTempBevoreAction(ii))
                            End If
                        End Try
                    End If
                End If
            Next
        End If

        ' Insert value of Errorlist into Templist - user must be in DB as OOFTMPUSER
        For i = 0 To UsersErrorList.Count - 1
            ' This runs after both branches, so an error-list user who was skipped above still
            ' stays stored as temporary.
            If Not strTempListe.Contains(UsersErrorList(i).Mail) Then
                strTempListe.Add(UsersErrorList(i).Mail)
            End If
        Next

        ' Update TMP-User in DB
        Await Service_TempOofUsers_Create(sServiceUser, strTempListe)

    End Sub
    ''' <summary>
    ''' Wraps ResetCIRulesAsync so that a failure of the Graph query or a deletion is logged, not
    ''' thrown. Being an Async Sub, it cannot be awaited. Where the rules must be gone before the
    ''' next step, SetForwardInfo calls ResetCIRulesAsync directly.
    ''' </summary>
    Public Async Sub ResetForwardInfo(user As OofUser)
        Try
            Await ResetCIRulesAsync(user)
        Catch ex As Exception
            Log.Error($"ResetForwardInfo ERROR: {ex.ToString}")
        End Try
    End Sub

    Private Async Function ResetCIRulesAsync(user As OofUser) As System.Threading.Tasks.Task
        ' remove all CI Rules for CURRENT user
        Dim lrules As IMailFolderMessageRulesCollectionPage 'Microsoft.Graph
        ' Only inbox rules whose display name equals 'CI-Out-of-Office Manager' are fetched, so
        ' rules under any other name are left untouched.
        lrules = Await _mssService.Users(user.ObjectSid).MailFolders.Inbox.MessageRules.Request.Filter("displayName eq 'CI-Out-of-Office Manager'").GetAsync()

        Dim rule As MessageRule
        Dim response As Boolean
        For i = 0 To lrules.Count - 1
            rule = lrules(i)
            ' Each deletion is waited on with .Result, so rules are removed one at a time in list
            ' order.
            response = DeleteMessageRule(user.ObjectSid, rule.Id).Result
        Next

    End Function

    ''' <summary>
    ''' Decides how forwarding is applied for one user. If fwdInfoOnly is set or user.AltRecipient
    ''' is empty, old rules are cleared. Otherwise ForwardOverADOnly sends info.AltRecipient to the
    ''' directory controller; without it, the Graph rule built by CreateMSGForwardRule is created
    ''' after the old rules are removed.
    ''' </summary>
    Public Async Sub SetForwardInfo(user As OofUser, info As ForwardInfo, cSettings As Settings)
        Dim value As Boolean

        ' Uses the global GroupInfoList, not the one in cSettings. When it matches, clearing old
        ' rules is skipped on the fwdInfoOnly, Graph and empty-recipient paths, while a new Graph
        ' rule is still created.
        Dim ignoreWhileLocked = modBase.CheckforIgnore(user, gSettings.GlobalSettings.GroupInfoList)
        If user.fwdInfoOnly Then ' if true only reset fwdinfo (if user is not in an excluded CUS)
            Try
                'remove all CI Rules for CURRENT user
                Log.Debug($"SetForwardInfo-Reset 1a")
                If Not ignoreWhileLocked Then
                    ResetForwardInfo(user)
                Else
                    Log.Debug($"SetForwardInfo-Reset: Skip ResetForwardInfo, ignoreWhileLocked is TRUE")
                End If
            Catch ex As Exception
                Log.Error($"SetForwardInfo-Reset ERROR: {ex.ToString}")
            End Try
            Log.Trace($"SetForwardInfo-Reset Done")
        Else
            Log.Trace($"SetForwardInfo 1b")

            ' Whether to forward depends on the user's AltRecipient, while the address that is
            ' written comes from info.
            If Not String.IsNullOrEmpty(user.AltRecipient) Then
                Log.Trace($"SetForwardInfo 2")

                If cSettings.ForwardOverADOnly Then
                    Log.Trace($"SetForwardInfo 3a")

                    ' If the directory is not connected, nothing is changed and no Graph rule is
                    ' created in its place.
                    If ADConnected Then
                        If Not String.IsNullOrEmpty(info.AltRecipient) Then
                            ' info.DeliverAndRedirect is passed through unchanged with the target
                            ' address.
                            myADcontroller.SetForwardingAddressForUser(user, info.AltRecipient, info.DeliverAndRedirect)
                        Else
                            Log.Debug($"info.altrecipient is empty.")
                        End If
                    End If

                    Log.Trace($"SetForwardInfo 4a")
                Else
                    Log.Trace($"SetForwardInfo 3b")

                    Dim clientread As Independentsoft.Exchange.Rule = Nothing
                    Dim clientcreate As MessageRule

                    clientcreate = CreateMSGForwardRule(user, info)

                    If clientread IsNot Nothing Then
                        'COMPARE RULES!
                        If CompareMSGForwardRuleIsEqual(info, clientread, clientcreate) Then
                            Dim sLogMessage = $"SetForwardInfo - Rule is same, continue! User: {user.Mail}"
                            Log.Info($"SetForwardInfo - Rule is same, continue! User: {user.Mail}")
                            gSettings.InfoMessages.Add(sLogMessage)
                        Else
                            'true if reset should be executed
                            Dim bIgnoreReset As Boolean = False
                            Try
                                'remove all CI Rules for CURRENT user
                                Log.Debug($"SetForwardInfo-Reset 4b")
                                If Not ignoreWhileLocked Then
                                    ResetForwardInfo(user)
                                Else
                                    bIgnoreReset = True
                                    Log.Debug($"SetForwardInfo-Reset: Skip ResetForwardInfo, ignoreWhileLocked is TRUE")
                                End If
                            Catch ex As Exception
                                Log.Error($"SetForwardInfo-Reset ERROR: {ex.ToString}")
                            End Try
                            Log.Trace($"SetForwardInfo-Reset Done")

                            Log.Debug("SetForwardInfo Create Rule: " & user.Mail)

                            If bIgnoreReset Then
                                ResetForwardInfo(user)
                            End If

                            value = Await CreateMessageRule(user.ObjectSid, clientcreate)
                        End If
                    Else
                        ' On Azure, old rules are not cleared before the new one is created.
                        If Not gSettings.IsAzure Then
                            'remove all CI Rules for CURRENT user
                            Try
                                Log.Debug($"SetForwardInfo-Reset 4c")
                                If Not ignoreWhileLocked Then
                                    ' Awaited here, unlike ResetForwardInfo, so the old rules are
                                    ' deleted before the new one is created.
                                    Await ResetCIRulesAsync(user)
                                Else
                                    Log.Debug($"SetForwardInfo-Reset: Skip ResetForwardInfo, ignoreWhileLocked is TRUE")
                                End If
                            Catch ex As Exception
                                Log.Error($"SetForwardInfo-Reset ERROR: {ex.ToString}")
                            End Try
                            Log.Trace($"SetForwardInfo-Reset Done")
                        End If

                        Log.Debug("SetForwardInfo 7b: Mailbox: " & user.Mail)

                        ' Blocks on .Result until the create call finishes, so this path returns
                        ' only after Graph has answered.
                        value = CreateMessageRule(user.ObjectSid, clientcreate).Result
                    End If
                End If
            Else
                'remove all CI Rules for CURRENT user
                Try
                    Log.Debug($"SetForwardInfo-Reset 1")
                    If Not ignoreWhileLocked Then
                        ' A user without a forwarding address has any old rules cleared unless
                        ' ignoreWhileLocked is set.
                        ResetForwardInfo(user)
                    Else
                        Log.Debug($"SetForwardInfo-Reset: Skip ResetForwardInfo, ignoreWhileLocked is TRUE")
                    End If
                Catch ex As Exception
                    Log.Error($"SetForwardInfo-Reset ERROR: {ex.ToString}")
                End Try
                Log.Trace($"SetForwardInfo-Reset Done")
            End If
        End If

        Log.Trace($"SetForwardInfo 8 Exit")
    End Sub

End Class
