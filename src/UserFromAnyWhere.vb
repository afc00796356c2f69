' Keeps one instance of this class per ASP.NET session, stored under the session key
' "UserFromAnywhere", and serves the base class's user and group dictionaries through the
' process-wide HttpRuntime cache. Each cache key is a fixed prefix plus the MD5 hex hash of the
' cache file path. Each entry depends on that file, so changing or deleting the file evicts it and
' the next call reloads through the base class. Errors are logged and turned into Nothing or an
' empty dictionary rather than thrown.
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.Caching
Imports galnetix.ActiveDirectory
Imports NLog
Imports System.Security.Cryptography
Imports System.Text

Public Class UserFromAnyWhere
    Inherits UserFromAnyWhereBase

    ''' <summary>
    ''' Name des logger der klasse
    ''' </summary>
    Private Shared ReadOnly Log As CILogger = LogManager.GetCurrentClassLogger(GetType(CILogger))

#Region "Klassenvariablen für Singleton"

    ''' <summary>
    ''' Felder für das Singleton-Pattern
    ''' </summary>
    Private Shared _instanceLocker As Object = New Object()

#End Region

    ''' <summary>
    ''' Serializes Users_FromCache on this instance only; other sessions hold other instances and do
    ''' not wait on it.
    ''' </summary>
    Private _userCacheLocker As New Object()


#Region "Konstruktor"

    ''' <summary>
    ''' Privater Konstruktor
    ''' </summary>
    Private Sub New()
        ' Distinguishes instances in log lines, since each session gets its own.
        tDebugId = Guid.NewGuid()
    End Sub

    ''' <summary>
    ''' Gibt den Namen der aufrufenden Funktion zurück
    ''' </summary>
    Private Shared Function DetailedLogInfos(ByVal aId As Guid) As String
        ' Frame 0 is this function and frame 1 is its caller, Instance, so frame 2 names whoever
        ' asked for the instance.
        Dim methodName = New StackTrace().GetFrame(2).GetMethod().Name
        Dim className = New StackTrace().GetFrame(2).GetMethod().DeclaringType.Name

        Dim tTick As Long = DateTime.Now.Ticks
        Dim tThread As Integer = Threading.Thread.CurrentThread.ManagedThreadId

        Return String.Format("(Called by {0}.{1} at {2} in thread {3} for UserFromAnyWhere {4})", className, methodName, tTick, tThread, aId)
    End Function


#End Region

#Region "Singleton"

    Public Shared Function Instance() As UserFromAnyWhere
        Try
            SyncLock _instanceLocker
                ' Outside a request HttpContext.Current is Nothing, so this line throws; the Catch
                ' logs it and returns Nothing.
                If HttpContext.Current.Session Is Nothing Then
                    Return Nothing
                Else
                    ' The shared lock makes the check and the store atomic across all sessions, so
                    ' one session never ends up with two instances.
                    If HttpContext.Current.Session("UserFromAnywhere") Is Nothing Then
                        Dim tNewInstance = New UserFromAnyWhere()
                        HttpContext.Current.Session("UserFromAnywhere") = tNewInstance
                        Log.Info(String.Format("New instance created by {0}", DetailedLogInfos(tNewInstance.tDebugId)))
                    End If

                    Return DirectCast(HttpContext.Current.Session("UserFromAnywhere"), UserFromAnyWhere)
                End If
            End SyncLock

        Catch ex As Exception

            Log.Error(String.Format("Error in Instance: {0}", ex.ToString))

            Return Nothing

        End Try
    End Function

#End Region

#Region "MD5-Hash anlegen"

    ''' <summary>
    ''' Sixteen hash bytes become 32 uppercase hex characters; on any failure the raw path is
    ''' returned, so the key is still unique per file.
    ''' </summary>
    Private Function getHash(filename As String) As String

        Try
            Using md5Provider As MD5 = MD5.Create()
                Dim hashBytes As Byte() = md5Provider.ComputeHash(Encoding.UTF8.GetBytes(filename))

                Dim hashString As New StringBuilder()
                For i As Integer = 0 To hashBytes.Length - 1
                    hashString.Append(hashBytes(i).ToString("X2"))
                Next

                Return hashString.ToString()
            End Using

        Catch ex As Exception

            Return filename

        End Try

    End Function

#End Region

#Region "Cache"

    Public Overrides Function Users_FromCache() As Dictionary(Of String, ADUser)

        SyncLock _userCacheLocker

            Try
                Dim tCacheFileName = PathHelper.GetUsersCacheFileName(gSettings.GlobalSettings.CustomerID)
                ' Gives a key such as "AdUsersDict_" followed by 32 hex characters, so each
                ' customer's file gets its own entry.
                Dim tCacheKey = String.Format("{0}_{1}", "AdUsersDict", getHash(tCacheFileName))

                Dim tUsers = DirectCast(HttpRuntime.Cache.Get(tCacheKey), Dictionary(Of String, ADUser))

                If tUsers Is Nothing Then
                    ' Cache hat nicht den Inhalt des Caches -> neu laden!
                    tUsers = MyBase.Users_FromCache()
                    ' The file dependency removes the entry when the file changes, and the next
                    ' call reloads from the base class.
                    HttpRuntime.Cache.Insert(tCacheKey, tUsers, New CacheDependency(tCacheFileName))
                End If

                Return tUsers

            Catch ex As Exception
                Log.Error(String.Format("Users_FromCache: {0}", ex))

                ' The empty result is not cached, so the next call tries to load again.
                Return New Dictionary(Of String, ADUser)()
            End Try

        End SyncLock

    End Function

    ''' <summary>
    ''' No lock is taken here, so concurrent misses each call the base loader, and the later Insert
    ''' replaces the earlier entry.
    ''' </summary>
    Public Overrides Function Groups_FromCache() As Dictionary(Of String, ADUser)

        Try
            Dim tCacheFileName = PathHelper.GetGroupsCacheFileName(gSettings.GlobalSettings.CustomerID)
            Dim tCacheKey = String.Format("{0}_{1}", "AdGroupsDict", getHash(tCacheFileName))

            Dim tGroups = DirectCast(HttpRuntime.Cache.Get(tCacheKey), Dictionary(Of String, ADUser))

            If tGroups Is Nothing Then
                ' Cache hat nicht den Inhalt des Caches -> neu laden!
                tGroups = MyBase.Groups_FromCache()
                HttpRuntime.Cache.Insert(tCacheKey, tGroups, New CacheDependency(tCacheFileName))
            End If

            Return tGroups

        Catch ex As Exception
            Log.Error(String.Format("Groups_FromCache: {0}", ex))

            Return New Dictionary(Of String, ADUser)()
        End Try

    End Function


    ''' <summary>
    ''' UFAHBDebugID
    ''' </summary>
    ''' <remarks>
    ''' Zum Debug
    ''' </remarks>
    Private tDebugId As Guid

#End Region


End Class
