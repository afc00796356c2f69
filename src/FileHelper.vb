' Loads a customer's cached directory JSON and looks up single user records in it. GetJsonFromFile
' picks the source file and prefers the customer's zipped msgraph export, which it keeps in the
' shared _cacheJson dictionary after the first read. GetContentFromZip extracts the text of the
' matching zip entry. TryReadUserFromCachefile parses that text and searches its value array by
' several identifying fields. Failures are logged through NLog and come back as empty strings or
' Nothing rather than exceptions.
Imports System
Imports System.IO
Imports System.Text
Imports NLog
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports System.IO.Compression
Public Class FileHelper

    Private Shared Log As Logger = LogManager.GetLogger("FileHelper")

    ''' <summary>
    ''' Keys are "users-" or "groups-" followed by the customer ID, e.g. "groups-7". Nothing here
    ''' removes or refreshes an entry, so a zip changed on disk is not reread while the process
    ''' runs.
    ''' </summary>
    Public Shared _cacheJson As New Dictionary(Of String, String)


    Public Shared Function GetJsonFromFile(filename As String, customerID As Integer) As String
        Dim ex As String = filename & ".zip"
        ' Any filename containing ad_groups switches the lookups below to the groups export. All
        ' other filenames use the users export.
        Dim isGroup As Boolean = filename.Contains("ad_groups")
        Dim ex2 As String = filename
        If ex2.Contains("\") Then ex2 = ex2.Substring(filename.LastIndexOf("\") + 1)

        Dim ex_zip_file = Path.Combine(PathHelper.GetCustomerPath(customerID), "ad_users_msgraph.json.zip")
        Dim ex_file = Path.Combine(PathHelper.GetCustomerPath(customerID), "ad_users_msgraph.json")
        If isGroup Then
            ex_zip_file = Path.Combine(PathHelper.GetCustomerPath(customerID), "ad_groups_msgraph.json.zip")
            ex_file = Path.Combine(PathHelper.GetCustomerPath(customerID), "ad_groups_msgraph.json")
        End If

        Dim json = String.Empty
        ' Sources are tried in this order: the cached or zipped msgraph export, then the unzipped
        ' msgraph JSON, then filename plus .zip, then filename itself. If none exists, the empty
        ' string is returned. A zip that yields no text still returns here and is not cached, so
        ' the next call reads it again.
        If File.Exists(ex_zip_file) Then
            If isGroup Then
                If Not _cacheJson.ContainsKey("groups-" & customerID) Then
                    json = GetContentFromZip(ex_zip_file)
                    If Not String.IsNullOrEmpty(json) Then _cacheJson.Add("groups-" & customerID, json)
                Else
                    json = _cacheJson("groups-" & customerID)
                End If
            Else
                If Not _cacheJson.ContainsKey("users-" & customerID) Then
                    json = GetContentFromZip(ex_zip_file)
                    If Not String.IsNullOrEmpty(json) Then _cacheJson.Add("users-" & customerID, json)
                Else
                    json = _cacheJson("users-" & customerID)
                End If
            End If
            Return json
        End If

        ' This unzipped export is read from disk on every call and is not cached.
        If File.Exists(ex_file) Then
            Using sr As StreamReader = FileUtils.OpenText(ex_file)
                json = sr.ReadToEnd()
            End Using

            Return json
        End If

        If File.Exists(ex) Then
            json = GetContentFromZip(ex)
        ElseIf File.Exists(filename) Then
            Using sr As StreamReader = FileUtils.OpenText(filename)
                json = sr.ReadToEnd()
            End Using
        End If

        Return json
    End Function 'GetJsonFromFile

    Public Shared Function GetContentFromZip(sZipFileName As String) As String
        ' The entry name is the part after the last backslash minus its last four characters. For
        ' example, C:\c\ad_users_msgraph.json.zip gives ad_users_msgraph.json. The match below is
        ' case-sensitive.
        Dim sFileName As String = sZipFileName.Substring(sZipFileName.LastIndexOf("\") + 1)
        sFileName = sFileName.Substring(0, sFileName.Length - 4)
        Try
            If File.Exists(sZipFileName) Then
                Using archive As ZipArchive = ZipFile.OpenRead(sZipFileName)
                    ' If no entry has that name, FirstOrDefault gives Nothing and Open throws. The
                    ' catch then logs the error and returns an empty string.
                    Using sr As New StreamReader(archive.Entries.Where(Function(x) x.Name.Equals(sFileName, StringComparison.InvariantCulture)).FirstOrDefault.Open, Encoding.UTF8)
                        Return New String(sr.ReadToEnd.ToArray)
                    End Using
                End Using
            End If
            Return String.Empty
        Catch ex As Exception
            Log.Error(ex, "Error on ZIP-File - GetContentFromZip")
            Return String.Empty
        End Try
    End Function

    Public Shared Function TryReadUserFromCachefile(userNameOrEmail As String, fileName As String, customerId As Integer) As JToken
        Dim cacheObj As JToken = Nothing
        Try
            Dim json As String = GetJsonFromFile(fileName, customerId)
            If Not String.IsNullOrEmpty(json) Then
                Dim root = JsonConvert.DeserializeObject(Of JObject)(json)
                ' The query is lowercased once and compared with lowercased field values. The
                ' proxyAddresses stage compares case-insensitively instead.
                userNameOrEmail = userNameOrEmail.ToLower()
                Dim ex_zip_file = Path.Combine(PathHelper.GetCustomerPath(customerId), "ad_users_msgraph.json.zip")
                Try
                    ' Only the users zip decides the matching mode, whatever fileName is. With it,
                    ' fields are tried in stages, each taking the first hit: mail or id, then
                    ' onPremisesSamAccountName, then employeeId or mailNickname, then an smtp:
                    ' proxy address. A record lacking a field makes ToString fail on Nothing, so
                    ' each later stage has its own Try and a failure only skips that stage.
                    If File.Exists(ex_zip_file) Then
                        cacheObj = root.Item("value").Where(Function(m) (m("mail").ToString().ToLower() = userNameOrEmail) Or (m("id").ToString().ToLower() = userNameOrEmail)).FirstOrDefault
                        Try
                            If IsNothing(cacheObj) Then cacheObj = root.Item("value").Where(Function(m) m("onPremisesSamAccountName").ToString().ToLower() = userNameOrEmail).FirstOrDefault
                        Catch ex As Exception
                        End Try

                        If IsNothing(cacheObj) Then
                            Try
                                cacheObj = root.Item("value").Where(Function(m) (m("employeeId").ToString().ToLower() = userNameOrEmail) Or (m("mailNickname").ToString().ToLower() = userNameOrEmail)).FirstOrDefault
                            Catch ex As Exception
                            End Try

                        End If
                        If IsNothing(cacheObj) Then
                            Try
                                cacheObj = root.Item("value").Where(Function(m) m("proxyAddresses").Any(Function(n) n.ToString.Equals("smtp:" & userNameOrEmail, StringComparison.InvariantCultureIgnoreCase))).FirstOrDefault
                            Catch ex As Exception
                            End Try

                        End If
                    Else
                        ' Or does not short-circuit, so every record needs all four fields. One
                        ' missing field throws and sends control to the catch below.
                        cacheObj = root.Item("value").Where(Function(m) (m("mail").ToString().ToLower() = userNameOrEmail) Or (m("id").ToString().ToLower() = userNameOrEmail) Or (m("employeeId").ToString().ToLower() = userNameOrEmail) Or (m("mailNickname").ToString().ToLower() = userNameOrEmail)).FirstOrDefault
                    End If
                Catch ex As Exception
                    ' Control reaches here when the first stage or the single pass throws. This
                    ' retry matches on mail, id and mailNickname only; if it throws too, the outer
                    ' catch logs and Nothing is returned.
                    cacheObj = root.Item("value").Where(Function(m) (m("mail").ToString().ToLower() = userNameOrEmail) Or (m("id").ToString().ToLower() = userNameOrEmail) Or (m("mailNickname").ToString().ToLower() = userNameOrEmail)).FirstOrDefault
                End Try
            Else
                ' Empty JSON becomes an exception so that the outer catch logs it. The caller
                ' still receives Nothing.
                Throw New IOException("No values found in " & fileName)
            End If
        Catch ex As Exception
            Log.Error(ex, "Error occured while trying to read values from cache file: " & customerId.ToString() & " --- " & userNameOrEmail)
        End Try

        Return cacheObj
    End Function


End Class
