' Reads the current Windows domain and checks user credentials by binding to LDAP with them and
' running one search.
Imports System.DirectoryServices
Imports NLog
Imports System.Security.Principal

Module modActiveDirectory

    Private Log As Logger = LogManager.GetLogger("modActiveDirectory")

    Function GetDomainName() As String
        Dim sDomain As String = WindowsIdentity.GetCurrent().Name
        Log.Debug("xdom: " & sDomain)
        sDomain = Mid(sDomain, 1, InStr(sDomain, "\") - 1)

        Return sDomain
    End Function


    ''' <summary>
    ''' Funktion, die den Benutzer gegen das AD authentifiziert
    ''' </summary>
    ''' <param name="strDomain">Domäne</param>
    ''' <param name="strLoginName">anzumeldender Benuter</param>
    ''' <param name="strPassword">Passwort des Benutzers</param>
    Function AuthenticateUser(strDomain As String, strLoginName As String, strPassword As String) As Boolean
        Dim up As Boolean = False
        Dim myDirectory As DirectoryEntry

        Try
            ' *authenticate with password.
            Log.Debug("sdom: " & strDomain)
            ' An empty password is refused up front, as an LDAP bind with it could succeed without
            ' checking the account.
            If String.IsNullOrEmpty(strPassword) Then Return False
            myDirectory = New DirectoryEntry("LDAP://" & strDomain, strLoginName, strPassword)
            Using myDirectory
                Using mySearcher As New DirectorySearcher(myDirectory)
                    mySearcher.PageSize = 9000
                    ' The entry binds only when first used, so bad credentials throw here and the
                    ' Catch returns False; the search result itself is ignored.
                    mySearcher.FindOne()
                    up = True
                End Using
            End Using
        Catch exp As Exception
            up = False
        End Try

        Return up
    End Function

End Module
