Imports System.Collections.Concurrent

''' <summary>
''' Cached file, which can be updated in runtime. Control with <see cref="FileCache.Refresh"/>
''' </summary>
Public Class GlobalFileCache
    Private Sub New()
    End Sub

    ''' <summary>
    ''' One FileCache per path. Keys ignore case, so paths that differ only in case share an entry.
    ''' </summary>
    Private Shared ReadOnly _cachedFile As New ConcurrentDictionary(Of String, FileCache)(StringComparer.InvariantCultureIgnoreCase)

    Public Shared Function ReadCached(filename As String) As String
        Return _cachedFile.GetOrAdd(filename, Function(f) New FileCache(filename)).ReadAllText
    End Function

    Public Shared Function Exists(filename As String) As Boolean
        ' Adds a cache entry even when the file is missing.
        Return _cachedFile.GetOrAdd(filename, Function(f) New FileCache(filename)).Exist
    End Function

End Class
