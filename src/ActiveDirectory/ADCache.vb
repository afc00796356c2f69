' Keeps an in-memory cache of Active Directory objects, keyed by object GUID: for each key it
' stores an attribute dictionary, the whenChanged text and a deep clone of the object.
' AddToCache(obj, properties) is the main entry point. It replaces an entry whose whenChanged
' differs, merges into one whose whenChanged matches, and counts the changes so that a caller can
' tell when the cache differs from what was saved. Save writes only the CacheContainer and Load
' reads only that back; the clones and the email collections live in memory only. All access to
' the container and the clone dictionary goes through SyncLock on _syncRoot.
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Runtime.Serialization
Imports NLog

Namespace ActiveDirectory

''' <summary>
''' REALISER: Active directory
''' 
''' Contains  a buffered clones od Active Directory objects to prevent Active Directory server to brake down
''' </summary>
Public Class ADCache

    ''' <summary>
    ''' Only DeleteItemByStringProperty logs, writing one debug line for each key it removes.
    ''' </summary>
    Private Shared Log As Logger = LogManager.GetLogger("ADCache")

    ' Changes in the cache since last save
    Private _changes As Integer = 0


    ''' <summary>
    ''' Save writes this type as a whole with BinaryFormatter, which requires the Serializable
    ''' attribute. Both dictionaries are keyed by GetKey and keep the same key set, because every
    ''' add, remove or clear in this class touches both.
    ''' </summary>
    <Serializable>
    <DataContract> _
        Public Class CacheContainer

        ''' <summary>
        ''' Maps each key to the whenChanged text its properties were taken at; CacheContains and
        ''' AddToCache compare it with &lt;&gt; against the object's WhenChanged.
        ''' </summary>
        Public TimeDictionary As Dictionary(Of String, String)

        ''' <summary>
        ''' Maps each key to a Dictionary(Of String, Object) of attribute values, held as Object, so
        ''' the casts in every reader must match what AddToCache stores.
        ''' </summary>
        Public PropDictionary As Dictionary(Of String, Object)

        Public Sub New()
            TimeDictionary = New Dictionary(Of String, String)()
            PropDictionary = New Dictionary(Of String, Object)()
        End Sub
    End Class

#Region " Variables "


    Private _externalEmails As New HashSet(Of String)


    ''' <summary>
    ''' The same set instance is returned every time and is not guarded by _syncRoot, so callers add
    ''' to it directly.
    ''' </summary>
    Public ReadOnly Property ExternalEmails() As HashSet(Of String)
            Get
                Return _externalEmails
            End Get
        End Property


    Private _internalEmails As New Dictionary(Of String, String)

        ''' <summary>
        ''' Like ExternalEmails, this returns the live dictionary rather than a copy.
        ''' </summary>
        Public ReadOnly Property InternalEmails() As Dictionary(Of String, String)
            Get
                Return _internalEmails
            End Get
        End Property
#End Region

#Region " Methods "

    ''' <summary>
    ''' Every member that takes an ADObject gets its key here from the text form of ObjectGUID;
    ''' changing the format would leave entries loaded from an earlier saved file unmatched.
    ''' </summary>
    Public Function GetKey(obj As ADObject) As String
            Return obj.ObjectGUID.ToString()
        End Function

        ' Count of changes in the cache since last save
        Public ReadOnly Property Changes() As Integer
            Get
                Return _changes
            End Get
        End Property

        Private ReadOnly _syncRoot As New Object()
        Private ReadOnly _adObjects As New Dictionary(Of String, ADObject)()
        Private ReadOnly _container As New CacheContainer()

        Private Shared ReadOnly _serializer As New BinaryFormatter()

        ''' <summary>
        ''' loads the cache from a file
        ''' </summary>
        Public Sub Load(stream As Stream)
            SyncLock _syncRoot
                ' Load neither changes the change counter nor fills _adObjects, so GetCached
                ' returns nothing for loaded entries until AddToCache runs for them.
                Dim cache As CacheContainer = DirectCast(_serializer.Deserialize(stream), CacheContainer)

                'Add not loaded items to objects[]
                For Each key As String In cache.PropDictionary.Keys
                    ' Entries already in memory take precedence over the file, and the file's
                    ' TimeDictionary must hold every key of its PropDictionary.
                    If (Not _container.PropDictionary.ContainsKey(key)) Then
                        _container.PropDictionary.Add(key, cache.PropDictionary(key))
                        _container.TimeDictionary.Add(key, cache.TimeDictionary(key))
                    End If
                Next
            End SyncLock
        End Sub

        ''' <summary>
        ''' saves everything to file
        ''' </summary>
        Public Sub Save(stream As Stream)
            SyncLock _syncRoot
                ' The change counter is left as it is here, so it stays nonzero until MakeClean is
                ' called.
                _serializer.Serialize(stream, _container)
            End SyncLock
        End Sub

        Public Sub MakeClean()
            _changes = 0
        End Sub

        ''' <summary>
        ''' checks if the problem is in the cache
        ''' </summary>
        Public Function CacheContains(obj As ADObject) As Boolean
            SyncLock _syncRoot
                ' key not in cache
                Dim key As String = GetKey(obj)
                ' The result is True only when the key is present and its stored whenChanged text
                ' equals obj.WhenChanged; an entry with any other date counts as not cached.
                If (Not _container.TimeDictionary.ContainsKey(key)) Then
                    Return False
                End If

                ' if key is in cache but dates are different
                If _container.TimeDictionary(key) <> obj.WhenChanged Then
                    Return False
                End If
            End SyncLock

            Return True
        End Function

        ''' <summary>
        ''' adds object to cache if was not registered in the cashe
        ''' </summary>
        Public Sub AddToCache(obj As ADObject)
            SyncLock _syncRoot

                Dim key As String = GetKey(obj)

                ' Removing and then adding replaces any earlier clone, so _adObjects holds at most
                ' one clone per key, the latest one.
                If (Me._adObjects.ContainsKey(key)) Then

                    Me._adObjects.Remove(key)
                End If

                ' If DeepClone or the cast throws, the error is swallowed; the old clone was
                ' already removed, so the key is then absent from _adObjects.
                Try
                    Me._adObjects.Add(key, DirectCast(Helper.DeepClone(obj), ADObject))

                Catch e As Exception

                    ' nothing to do
                End Try
            End SyncLock
        End Sub

        Public Function GetCached() As List(Of ADObject)
            SyncLock _syncRoot
                ' The new list lets callers enumerate without the lock, but its items are the
                ' stored clones themselves.
                Return New List(Of ADObject)(_adObjects.Values)
            End SyncLock
        End Function

        ''' <summary>
        ''' adds AD object and asc properties to the cache
        ''' </summary>
        Public Sub AddToCache(obj As ADObject, properties As Dictionary(Of String, Object))
            SyncLock _syncRoot
                Dim key As String = GetKey(obj)

                ' Copies the caller's dictionary so that later changes to it do not alter the
                ' cached entry; the values themselves are shared.
                Dim newprops As Dictionary(Of String, Object) = properties.ToDictionary(Function(k) k.Key, Function(v) v.Value)

                ' For a new key or a different whenChanged, the entry is replaced whole. Remove on
                ' a missing key just returns False, so this branch also works for first-time adds.
                If _container.TimeDictionary.ContainsKey(key) = False OrElse _container.TimeDictionary(key) <> obj.WhenChanged Then
                    _container.TimeDictionary.Remove(key)
                    _container.PropDictionary.Remove(key)
                    _container.TimeDictionary.Add(key, obj.WhenChanged)
                    _container.PropDictionary.Add(key, newprops)
                    _changes += 1
                    ' This Return leaves the sub before the AddToCache(obj) call at its end, so
                    ' this branch stores or refreshes no clone in _adObjects.
                    Return

                Else
                    ' if AD Object and cache have the same date., merge properties of the cached object and the new one

                    Dim curprops As Dictionary(Of String, Object) = DirectCast(_container.PropDictionary(key), Dictionary(Of String, Object))
                    Dim hasChanged As Boolean = False

                    Try
                        ' When whenChanged is the same, new keys are added and differing values
                        ' are overwritten, while keys found only in the cached entry are kept.
                        ' Example: cached {mail: a, cn: x} and new {mail: b, sn: y} give {mail: b,
                        ' cn: x, sn: y}, and _changes grows by one, not two.
                        For Each pair As KeyValuePair(Of String, Object) In newprops
                            If (curprops.ContainsKey(pair.Key) = False) Then
                                curprops.Add(pair.Key, pair.Value)
                                hasChanged = True

                            ElseIf curprops(pair.Key).Equals(pair.Value) = False Then
                                ' if properties could be loaded with different permissions time to time. Use only one value

                                ' even if string is different the properties are same
                                curprops(pair.Key) = pair.Value
                                hasChanged = True
                            End If
                        Next

                    Catch e As Exception

                        ' remove old properties
                        _container.TimeDictionary.Remove(key)
                        ' Any failure while merging, such as a cached value of Nothing whose
                        ' Equals call throws, falls back to replacing the whole entry with
                        ' newprops.
                        _container.PropDictionary.Remove(key)

                        ' add new properties
                        _container.TimeDictionary.Add(key, obj.WhenChanged)
                        _container.PropDictionary.Add(key, newprops)
                        hasChanged = True

                    End Try

                    ' Identical properties leave _changes unchanged, so re-adding an unchanged
                    ' object does not count as a change.
                    If hasChanged Then
                        _changes += 1
                    End If
                End If
            End SyncLock

            ' Runs after the lock is released and refreshes the deep clone; only the same-date
            ' path reaches it.
            AddToCache(obj)
        End Sub

        ''' <summary>
        ''' gets the cache list of the
        ''' </summary>
        Public Function GetKeys() As List(Of String)
            SyncLock _syncRoot
                ' The copied key list lets the caller iterate while the cache keeps changing.
                Return New List(Of String)(_container.PropDictionary.Keys)
            End SyncLock
        End Function

        Public Function GetFromCache(key As String) As Dictionary(Of String, Object)
            SyncLock _syncRoot
                If _container.PropDictionary.ContainsKey(key) Then
                    Dim props As Dictionary(Of String, Object) = DirectCast(_container.PropDictionary(key), Dictionary(Of String, Object))

                    ' The result is a new dictionary, so adding or removing keys in it leaves the
                    ' cache untouched; Nothing means the key is not cached.
                    Return props.ToDictionary(Function(f) f.Key,
                                          Function(f) f.Value)

                End If
            End SyncLock

            Return Nothing
        End Function


        Public Function GetFromCache(obj As ADObject) As Dictionary(Of String, Object)
            SyncLock _syncRoot
                Dim key As String = GetKey(obj)
                If _container.PropDictionary.ContainsKey(key) Then
                    Dim props As Dictionary(Of String, Object) = DirectCast(_container.PropDictionary(key), Dictionary(Of String, Object))
                    ' fastes way of copy
                    Return props.ToDictionary(Function(f) f.Key, Function(f) f.Value)

                End If
            End SyncLock

            Return Nothing
        End Function


        ''' <summary>
        ''' clears the cache
        ''' </summary>
        Public Sub Clear()
            SyncLock _syncRoot

                ' Empties both container dictionaries, the clones and the change counter; the
                ' email collections are left as they are.
                _container.TimeDictionary.Clear()
                _container.PropDictionary.Clear()

                _adObjects.Clear()

                MakeClean()
            End SyncLock
        End Sub

        Public ReadOnly Property ItemsCount() As Integer
            Get
                SyncLock _syncRoot
                    Return _container.PropDictionary.Count
                End SyncLock
            End Get
        End Property


        Public ReadOnly Property PropertiesCount() As Integer
            Get
                SyncLock _syncRoot
                    Dim total As Integer = 0
                    Try
                        For Each pair As KeyValuePair(Of String, Object) In _container.PropDictionary
                            ' Sums the attribute counts of all entries; for example, entries with
                            ' 3 and 5 attributes give 8. If any value is not a Dictionary(Of
                            ' String, Object), the cast throws and the property reports 0.
                            total += DirectCast(pair.Value, Dictionary(Of String, Object)).Count
                        Next
                        Return total
                    Catch
                        Return 0
                    End Try
                End SyncLock
            End Get
        End Property
#End Region

        Public Function GetItemByStringProperty(propertyName As String, propertyValue As String) As String
            SyncLock _syncRoot
                For Each pair As KeyValuePair(Of String, Object) In _container.PropDictionary
                    Dim dic As Dictionary(Of String, Object) = DirectCast(pair.Value, Dictionary(Of String, Object))
                    Dim lookupValue As Object = Nothing
                    If dic.TryGetValue(propertyName, lookupValue) Then
                        ' The comparison ignores case and uses the value's ToString text. The
                        ' first match in enumeration order wins, and that entry must contain
                        ' distinguishedName, since the indexer throws when the key is absent.
                        If [String].Compare(propertyValue, lookupValue.ToString(), True) = 0 Then
                            Return CStr(dic(ADAttributes.DISTINGUISHED_NAME))
                        End If
                    End If
                Next
            End SyncLock
            Return Nothing
        End Function

        Public Sub DeleteItemByStringProperty(propertyName As String, propertyValue As String)
            SyncLock _syncRoot
                ' Keys are gathered first because removing from a Dictionary while enumerating it
                ' makes the enumerator throw.
                Dim toDeleteKeys As New List(Of String)()

                For Each pair As KeyValuePair(Of String, Object) In _container.PropDictionary
                    Dim dic As Dictionary(Of String, Object) = DirectCast(pair.Value, Dictionary(Of String, Object))
                    Dim lookupValue As Object = Nothing
                    If dic.TryGetValue(propertyName, lookupValue) Then
                        If [String].Compare(propertyValue, lookupValue.ToString(), True) = 0 Then
                            toDeleteKeys.Add(pair.Key)
                        End If
                    End If
                Next

                ' Removes entries from both container dictionaries only; _adObjects and _changes
                ' are not touched.
                toDeleteKeys.ForEach(Sub(f)
                                         Log.Debug("Deleting item {0} with property {1}:{2}", f, propertyName, propertyValue)
                                         _container.PropDictionary.Remove(f)
                                         _container.TimeDictionary.Remove(f)
                                     End Sub)

            End SyncLock
        End Sub

    End Class
End Namespace
