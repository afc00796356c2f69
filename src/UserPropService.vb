' Keeps per-user settings as indented JSON files in a Users folder beside the configured XML file,
' with one subfolder per first character of the mail. It also maps customer folder IDs to folders
' under CustomersPath. GetUserProperties reads the user's file or, when it is missing, builds
' defaults and saves them through SaveUserProperties. SaveUserProperties writes only when some
' compared setting differs from a new UserProperties. Writes from every caller in the process
' share one lock.
Imports System.IO
Imports NLog
Imports System.Web.Hosting
Imports System.Web.Configuration
Imports System.Text.RegularExpressions
Imports System.Threading

Public Class UserPropService

    Shared Log As NLog.Logger = NLog.LogManager.GetLogger("UserPropService")


    Private Shared obj As New Object()
    ''' <summary>
    ''' Computed once, when the class is first used, from the application root; it replaces
    ''' |DataDirectory| in the configured customers folder.
    ''' </summary>
    Private Shared ReadOnly _dataDirectory As String = Path.Combine(HostingEnvironment.MapPath("~/"), "App_Data")
    Private Shared _CustomersPath As String = "S:\Customers"
    ''' <summary>
    ''' Reads CustomersFolder on every get, so a value set through the setter is overwritten
    ''' whenever that setting exists. One fixed machine name always gets a fixed path instead.
    ''' </summary>
    Public Shared Property CustomersPath() As String
        Get
            If Not (WebConfigurationManager.AppSettings("CustomersFolder") Is Nothing) Then
                _CustomersPath = WebConfigurationManager.AppSettings("CustomersFolder").Replace("|DataDirectory|", _dataDirectory)
            End If
            If (Environment.MachineName.ToLower = "cis-test-001") Then
                Return "X:\Customers"
            End If

            Return _CustomersPath
        End Get

        Set(ByVal value As String)
            _CustomersPath = value
        End Set
    End Property

    Public Shared Function GetUserProperties(userEmail As String) As UserProperties
        Dim userMail As String = userEmail
        If (String.IsNullOrEmpty(userMail) = True) Then
            Return Nothing
        End If

        Dim res As New UserProperties
        If String.IsNullOrEmpty(gSettings.XmlFilePath) Then
            Return res
        End If

        ' Nur wenn es ein aufgezeichneter Kunde ist.
        If Not gSettings.XmlFilePath.ToLower().Contains("\customers\f") Then
            Return res
        End If

        ' Reached only for XML paths containing \customers\f in any case; other paths get a
        ' default object, and nothing is read or written.
        Dim propFullFileName As String = UserPropService.GetUserPropFile(userMail, False)
        If (File.Exists(propFullFileName) = True) Then
            Dim jsonUserProperties As String = File.ReadAllText(propFullFileName)
            res = Newtonsoft.Json.JsonConvert.DeserializeObject(Of UserProperties)(jsonUserProperties)
        Else
            res.Username = userMail
            res.Email = userMail
            res.Language = gSettings.UserLanguage
            ' This save may write nothing when the new object matches the defaults in every
            ' compared setting.
            UserPropService.SaveUserProperties(userMail, res)
        End If

        Return res
    End Function

    Private Shared Function GetUserPropFile(smail As String, bEnsureExist As Boolean) As String
        ' Pfad für die Benutzereinstellungen
        Dim UserDataPath As String = Path.Combine(gSettings.XmlFilePath.Substring(0, gSettings.XmlFilePath.LastIndexOf("\")), "Users")
        UserDataPath = Path.Combine(UserDataPath, smail.Substring(0, 1))

        If (bEnsureExist) Then
            EnsureDirectroyExist(UserDataPath)
        End If

        Return Path.Combine(UserDataPath, smail & ".json")
    End Function

    Public Shared Function EnsureDirectroyExist(sDir As String) As Boolean
        If (Directory.Exists(sDir)) Then
            Return True
        Else
            Log.Debug($"EnsureDirectroyExist: Directory {sDir} does NOT exist. Try to create it.")
        End If
        ' Makes up to six attempts, pausing 500 ms after one that ran without error yet left no
        ' folder; after an exception it retries at once. It returns False when all six fail.
        For i = 0 To 5
            Try
                Directory.CreateDirectory(sDir)
                If (Directory.Exists(sDir)) Then
                    Return True
                End If
                Thread.Sleep(500)
            Catch ex As Exception
                Log.Error($"EnsureDirectroyExist: {ex}")
            End Try
        Next
        Return False
    End Function

    Public Shared Function GetOOFCustomerPath(customerFolderID As String) As String
        Dim path As String = String.Empty

        ' Accepts one uppercase letter followed by digits, and anything else yields an empty
        ' string. A number beyond Integer range makes CInt throw.
        Dim re = New Regex("^[A-Z]\d+$")
        If re.IsMatch(customerFolderID) = True Then

            Dim iCustomerNo As Integer = CInt(customerFolderID.Substring(1))
            Dim iFolderNo As Integer = 0

            ' Customers are grouped in folders of 100 named after the upper bound. C1234 gives
            ' 1300 and the path CustomersPath\F0001300\C0001234, while C1200 stays in F0001200.
            If (iCustomerNo Mod 100 = 0) Then
                iFolderNo = iCustomerNo
            Else
                iFolderNo = 100 * (1 + iCustomerNo \ 100)
            End If
            path = $"{CustomersPath}\F{iFolderNo:D7}\C{iCustomerNo:D7}"

        Else
            Log.Warn($"The specified customerFolderID:{customerFolderID} can not be used to identify customer path.")
        End If

        Return path
    End Function

    Public Shared Function SaveUserProperties(userEmail As String, userProperties As UserProperties) As Boolean
        Dim userMail As String = userEmail
        If (String.IsNullOrEmpty(userMail) = True) Then
            Return False
        End If

        ' Creates the user's subfolder before any write is tried.
        Dim propFileName As String = GetUserPropFile(userMail, True)

        If (CompareUserPropertiesNeeded(userProperties)) Then
            ' One lock is shared by all users in this process, so two writes never overlap. The
            ' method returns True whether or not a write happened.
            SyncLock obj
                File.WriteAllText(propFileName, Newtonsoft.Json.JsonConvert.SerializeObject(userProperties, Newtonsoft.Json.Formatting.Indented))
            End SyncLock
        End If

        Return True
    End Function
    ''' <summary>
    ''' True when any of six settings differs from a fresh UserProperties. Username and Email are
    ''' not compared, so a change to them alone never triggers a write.
    ''' </summary>
    Private Shared Function CompareUserPropertiesNeeded(UserProperties As UserProperties) As Boolean
        Dim res As Boolean = False
        Dim def As New UserProperties()

        If (Not def.AutoUrl = UserProperties.AutoUrl) Then
            res = True
        End If
        If (Not def.ColorScheme = UserProperties.ColorScheme) Then
            res = True
        End If
        If (Not def.Language = UserProperties.Language) Then
            res = True
        End If
        If (Not def.LastDelegateUser = UserProperties.LastDelegateUser) Then
            res = True
        End If
        If (Not def.TimeZone = UserProperties.TimeZone) Then
            res = True
        End If
        If (Not def.ViewType = UserProperties.ViewType) Then
            res = True
        End If

        Return res
    End Function

End Class
