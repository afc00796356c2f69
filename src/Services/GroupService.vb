' Reads the group list from the web service into the shared global settings, keeps only groups
' that have an OOF template, and orders them with the configured all-users group first and the
' rest by descending priority. It then returns fresh copies of those groups.
' GetGroupsExceptAllUsers calls GetGroups and drops the all-users group by name. Both methods take
' the all-users group name from mySettingsOof, and GetGroups tries to refresh
' gSettings.GlobalSettings.GroupInfoList on every call.
Imports NLog
Namespace Services
Public Class GroupService
    Private Shared Log As Logger = LogManager.GetLogger("GroupService")

    Public Shared Function GetGroups() As List(Of GroupModel)
        Dim ListOut As New List(Of GroupModel)
        Dim ListTemp As New List(Of GroupModel)
        Dim ListGroupUsers As New Dictionary(Of GroupModel, List(Of OofUser))
        Try
            ' If the service call throws, the exception is swallowed and GroupInfoList keeps its
            ' previous contents, so the loop below works on the earlier list.
            gSettings.GlobalSettings.GroupInfoList = gSettings.cWS.Service_Group_Read_All
        Catch ex As Exception
        End Try
        For iGroup As Integer = 0 To gSettings.GlobalSettings.GroupInfoList.Count - 1
            Dim myG As GroupModel = gSettings.GlobalSettings.GroupInfoList(iGroup)
            Log.Debug("Prepare: " & myG.Groupname & " --- Template: " & myG.OOFTemplate)
            ' Groups without a template are only logged and never reach the result.
            If String.IsNullOrEmpty(myG.OOFTemplate) Then
                Log.Debug("Empty Template in: " & myG.Groupname)
            Else
                Dim dfeg As String = mySettingsOof.INI_AllUsersGroup
                Log.Debug("Groupname NAME x is: " & dfeg)
                If myG.Groupname.ToLower = mySettingsOof.INI_AllUsersGroup.ToLower Then
                    Log.Debug("Groupname x is: " & mySettingsOof.INI_AllUsersGroup & "  -> Set CheckinAD to False")
                End If

                If myG.Groupname.ToLower = "All Users (oof)".ToLower Then
                    Log.Debug("Groupname x is: <All Users (oof)> -> Set CheckinAD to False")
                End If
                If myG.Groupname.ToLower = "Alle Benutzer".ToLower Then
                    Log.Debug("Groupname x is: <Alle Benutzer> -> Set CheckinAD to False")
                End If

                ListTemp.Add(myG)
            End If
        Next

        ' With no templated groups, the empty list is returned and sorting is skipped.
        If ListTemp.Count = 0 Then
            Log.Debug("Groups Count 0!!! Exit here, because not Group with template exist")
            Return ListOut
        End If
        Log.Debug("Groups Count: " & ListTemp.Count)
        'Bubble-Sort
        For i As Integer = 0 To ListTemp.Count - 2
            For j As Integer = i + 1 To ListTemp.Count - 1
                ' A case-insensitive match on the all-users group is swapped into slot i and ends
                ' the inner scan. Otherwise a higher priority at j is swapped forward, unless slot
                ' i already holds the all-users group. Example: priorities [1, 3, all-users]
                ' become [3, 1, all-users] and then [all-users, 1, 3] at i=0, then [all-users, 3,
                ' 1] at i=1.
                If ListTemp(j).Groupname.ToLower = mySettingsOof.INI_AllUsersGroup.ToLower Then
                    Dim IHelper As GroupModel = ListTemp(j)
                    ListTemp(j) = ListTemp(i)
                    ListTemp(i) = IHelper
                    Exit For
                ElseIf ListTemp(i).Groupname.ToLower <> mySettingsOof.INI_AllUsersGroup.ToLower AndAlso ListTemp(j).Priority > ListTemp(i).Priority Then
                    Dim IHelper As GroupModel = ListTemp(j)
                    ListTemp(j) = ListTemp(i)
                    ListTemp(i) = IHelper
                End If

            Next
        Next
        For Each RecTemp As GroupModel In ListTemp
            ' Only name, priority, template and openEnd are copied, so the returned objects are
            ' separate from the GlobalSettings entries and any other properties keep their
            ' constructor defaults.
            Dim myNewG As New GroupModel()
            myNewG.Groupname = RecTemp.Groupname
            myNewG.Priority = RecTemp.Priority
            myNewG.OOFTemplate = RecTemp.OOFTemplate
            myNewG.openEnd = RecTemp.openEnd
            ListOut.Add(myNewG)
        Next

        Return ListOut
    End Function

    Public Shared Function GetGroupsExceptAllUsers() As List(Of GroupModel)
        Dim allUsersGroup As String = mySettingsOof.INI_AllUsersGroup
        ' This filter uses an exact, case-sensitive Equals, unlike the lowercased comparisons
        ' inside GetGroups.
        Return GetGroups.Where(Function(x) Not x.Groupname.Equals(allUsersGroup)).ToList
    End Function
End Class
End Namespace
