' Serves as the base type for directory objects. Attribute values are kept in a name-keyed
' Properties dictionary filled by Fetch, either from a DirectoryEntry, from an IADSource, or from
' an ADCache when one is passed and already holds the object. The Public accessors read a separate
' ChangesCache of pending edits first and fall back to Properties, and setters write only to that
' change cache. CommitChanges gets the entry from an ADController, copies each pending edit onto
' it through Update, commits and then clears the edits. Ten configurable name slots expose extra
' string attributes, and equality compares distinguished names ignoring case.
Imports System.ComponentModel
Imports Independentsoft.Webdav.Exchange
Imports System.Runtime.Serialization
Imports System.DirectoryServices

Namespace ActiveDirectory

    <Serializable()> _
    <DataContract()> _
    Public Class ADObject

        ''' <summary>
        ''' Names an attribute read through CustomADAttribute1; the same pattern repeats for slots 2
        ''' to 10. The value comes from Properties, so the named attribute must have been loaded
        ''' there, for example through LoadStringProperties, or an empty string results.
        ''' </summary>
        Public CustomADAttribute1Name As String = String.Empty
        Public ReadOnly Property CustomADAttribute1 As String
            Get
                Return GetCustomProperty(CustomADAttribute1Name)
            End Get
        End Property

        Public CustomADAttribute2Name As String = String.Empty
        Public ReadOnly Property CustomADAttribute2 As String
            Get
                Return GetCustomProperty(CustomADAttribute2Name)
            End Get
        End Property

        Public CustomADAttribute3Name As String = String.Empty
        Public ReadOnly Property CustomADAttribute3 As String
            Get
                Return GetCustomProperty(CustomADAttribute3Name)
            End Get
        End Property

        Public CustomADAttribute4Name As String = String.Empty
        Public ReadOnly Property CustomADAttribute4 As String
            Get
                Return GetCustomProperty(CustomADAttribute4Name)
            End Get
        End Property

        Public CustomADAttribute5Name As String = String.Empty
        Public ReadOnly Property CustomADAttribute5 As String
            Get
                Return GetCustomProperty(CustomADAttribute5Name)
            End Get
        End Property

        Public CustomADAttribute6Name As String = String.Empty
        Public ReadOnly Property CustomADAttribute6 As String
            Get
                Return GetCustomProperty(CustomADAttribute6Name)
            End Get

        End Property

        Public CustomADAttribute7Name As String = String.Empty
        Public ReadOnly Property CustomADAttribute7 As String
            Get
                Return GetCustomProperty(CustomADAttribute7Name)
            End Get
        End Property

        Public CustomADAttribute8Name As String = String.Empty
        Public ReadOnly Property CustomADAttribute8 As String
            Get
                Return GetCustomProperty(CustomADAttribute8Name)
            End Get
        End Property

        Public CustomADAttribute9Name As String = String.Empty
        Public ReadOnly Property CustomADAttribute9 As String
            Get
                Return GetCustomProperty(CustomADAttribute9Name)
            End Get
        End Property

        Public CustomADAttribute10Name As String = String.Empty
        Public ReadOnly Property CustomADAttribute10 As String
            Get
                Return GetCustomProperty(CustomADAttribute10Name)
            End Get
        End Property

        Private Function GetCustomProperty(ByVal attributeName As String) As String
            ' An unset slot returns an empty string without a lookup; a set name that was never
            ' loaded also ends as an empty string through GetStringProperty.
            If String.IsNullOrEmpty(attributeName) Then Return String.Empty Else Return GetStringProperty(attributeName)
        End Function

#Region "Construction"
        'Публичный метод фабрики, возвращает ADObject
        Public Shared Function GetObject(ByVal de As DirectoryEntry) As ADObject
            ' Fetches without a cache, so every value comes straight from the entry.
            Dim obj As New ADObject()
            obj.Fetch(de, Nothing)
            Return obj
        End Function

        ''' <summary>
        ''' Protected, so instances come from the shared factory methods or from subclasses.
        ''' </summary>
        Protected Sub New()
        End Sub

        Public Overridable Sub Fetch(adSource As IADSource)
            ' Loading is left entirely to the source; subclasses such as ADGroup call this first
            ' and then load their own attributes.
            adSource.FetchADObject(Me)
        End Sub

        Public Sub Fetch(ByVal de As System.DirectoryServices.DirectoryEntry)
            Fetch(de, Nothing)
        End Sub

        Public Overridable Sub Fetch(ByVal de As DirectoryServices.DirectoryEntry, cache As ADCache)

            ' Clearing drops values from any earlier fetch. Pending edits in ChangesCache are left
            ' alone and keep shadowing the fresh values.
            Properties.Clear()

            Dim entryGuid = de.Guid

            ' objectGUID and whenChanged are set before the cache check, so they are present on
            ' both the cached and the uncached paths.
            SetObjectProperty("objectGUID", entryGuid)
            ' The value is a boxed Date and never Nothing, so whenChanged is always stored;
            ' WhenChanged later turns it into text with CType.
            SetObjectProperty("whenChanged", ADController.GetProperty(Of Date)(de, "whenChanged", Nothing))

            ' On a cache hit only keys from the two attribute lists are copied. path is not among
            ' them, so Path reads as empty for objects loaded this way.
            If cache IsNot Nothing AndAlso cache.CacheContains(Me) Then
                Dim values = cache.GetFromCache(Me)

                ' Both lists are flattened into one key sequence. Keys missing from the cached
                ' values are skipped rather than set to defaults.
                For Each key In {StringAttributeList, StringArrayAttributeList}.SelectMany(Function(f) f)
                    If values.ContainsKey(key) Then
                        Properties.Add(key, values(key))
                    End If

                Next

                ' memberOf is read from the entry even on a cache hit, overwriting the cached
                ' list. A failed read is ignored and the cached value, if any, stays.
                Try
                    SetObjectProperty("memberOf", ADController.GetProperty(Of String())(de, "memberOf", New String() {}))
                Catch ex As Exception
                End Try

                ' Returning here keeps the server reads below from running.
                Return
            End If

            'если в кеше нет - грузим с сервера
            Dim entryName = de.Name

            ' path comes from the entry itself rather than from an attribute, and is set only on
            ' this uncached path.
            SetStringProperty("path", de.Path)
            For Each prop In StringAttributeList
                ' A failed read is tried once more; a second failure propagates out of Fetch.
                Try
                    SetStringProperty(prop, ADController.GetProperty(Of String)(de, prop, String.Empty))
                Catch ex As Exception
                    SetStringProperty(prop, ADController.GetProperty(Of String)(de, prop, String.Empty))
                End Try
            Next

            For Each prop In StringArrayAttributeList
                ' The empty-array default is kept by SetObjectProperty, so MemberOf, ObjectClass
                ' and ProxyAddresses give an empty array rather than Nothing when the read falls
                ' back to it.
                SetObjectProperty(prop, ADController.GetProperty(Of String())(de, prop, New String() {}))
            Next
        End Sub
#End Region

#Region "Properties"

#Region "Read-only properties"
        ''' <summary>
        ''' These shared lists drive both the server read and the cache copy in Fetch, so a name
        ''' added here is loaded on both paths.
        ''' </summary>
        Public Shared ReadOnly StringArrayAttributeList() As String = {"memberOf", "objectClass", "proxyAddresses"}
        Public Shared ReadOnly StringAttributeList() As String = {"cn", "displayName", "name", "distinguishedName"}

        Public ReadOnly Property MemberOf As IEnumerable(Of String)
            Get
                Return DirectCast(Me.GetPropertyPublic("memberOf"), String())
            End Get
        End Property
        Public ReadOnly Property ProxyAddresses As IEnumerable(Of String)
            Get
                Return DirectCast(Me.GetPropertyPublic("proxyAddresses"), String())
            End Get
        End Property
#End Region

        Public Overridable Sub CommitChanges(ByVal controller As ADController)
            ' Using disposes the entry even when Update or the commit throws. MakeClean runs only
            ' after a successful commit, so the pending edits survive a failed one.
            Using de As DirectoryEntry = controller.GetDirectoryEntry(Me)
                Update(de)
                de.CommitChanges()
                Me.MakeClean()
            End Using
        End Sub

        ''' <summary>
        ''' Only names in ChangesCache are written, so untouched attributes are never sent.
        ''' displayName goes through GetStringPropertyPublic, turning a pending Nothing into an
        ''' empty string; other keys go through CStr, which leaves Nothing as Nothing.
        ''' </summary>
        Protected Overridable Sub Update(ByVal de As DirectoryEntry)
            If Me.IsDirty Then 'если объект находится в состоянии dirty (изменен)
                For Each key In Me.ChangesCache.Keys
                    If key = "displayName" Then
                        ADController.SetProperty(de, key, Me.GetStringPropertyPublic(key))
                    Else
                        ADController.SetProperty(de, key, CStr(Me.GetPropertyPublic(key)))
                    End If

                Next
            End If
        End Sub

#Region "ActiveDirectory Static Properties"
        ''' <summary>
        ''' CN, Name and Path read Properties directly, so they ignore pending edits and return an
        ''' empty string when the attribute is missing.
        ''' </summary>
        Public ReadOnly Property CN As String
            Get
                Return Me.GetStringProperty("cn")
            End Get
        End Property
        Public ReadOnly Property Name() As String
            Get
                Return Me.GetStringProperty("name")
            End Get
        End Property
        Public ReadOnly Property Path As String
            Get
                Return Me.GetStringProperty("path")
            End Get
        End Property
#End Region

#Region "ActiveDirectory Dynamic Properties"
        ''' <summary>
        ''' Setting only records a pending edit and makes IsDirty True; the directory changes on
        ''' CommitChanges.
        ''' </summary>
        Public Property DisplayName() As String
            Get
                Return CType(Me.GetStringPropertyPublic("displayName"), String)
            End Get
            Set(ByVal value As String)
                Me.SetPropertyPublic("displayName", value)
            End Set
        End Property
        ''' <summary>
        ''' Reads the stored Date through GetStringProperty, whose CType converts it to text.
        ''' </summary>
        Public ReadOnly Property WhenChanged() As String
            Get
                Return Me.GetStringProperty("whenChanged")
            End Get
        End Property
        ''' <summary>
        ''' If objectGUID is absent, CType turns Nothing into Guid.Empty instead of throwing.
        ''' </summary>
        Public ReadOnly Property ObjectGUID() As Guid
            Get
                Return CType(Me.GetObjectProperty("objectGUID"), Guid)
            End Get
        End Property
        Public ReadOnly Property ObjectClass() As IEnumerable(Of String)
            Get
                Return DirectCast(Me.GetObjectProperty("objectClass"), String())
            End Get
        End Property

        Public ReadOnly Property DistinguishedName() As String
            Get
                Return CType(Me.GetStringPropertyPublic("distinguishedName"), String)
            End Get
        End Property

        Public ReadOnly Property DistinguishedNameParts() As String()
            Get
                ' Splits on every comma, so "CN=Box,OU=Sales,DC=corp" gives three parts; empty
                ' segments are dropped and escaped commas are also split.
                Return DistinguishedName.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
            End Get
        End Property
#End Region

        Public Overrides Function ToString() As String
            ' Uses the pending display name if one was set.
            Return DisplayName
        End Function
#End Region

#Region "Changes Caching"
        'объект содержит выделенное хранилище именнованных значений - ChangesCache
        'клиентский код через объектное свойство может иницировать назначение нового значение, при этом значение (имя аттрибута и новое значение) записываются в Cache.
        'при следующем обращении к объектному свойству, в начале проверяется, если ли значение для данного свойства в Cache, если есть, то возвращается значение из Cache. если в Cache значения нет, то возвращется нужное значение из основного хранилища - Properties.

#Region "Properties"
        Private _changesCache As Dictionary(Of String, Object) 'stores changed values by name (for untyped rw properties)

        ''' <summary>
        ''' The dictionary is created on first access. IsDirty and MakeClean check the field
        ''' directly, so they never create it.
        ''' </summary>
        Protected ReadOnly Property ChangesCache() As Dictionary(Of String, Object)
            Get
                If _changesCache Is Nothing Then
                    _changesCache = New Dictionary(Of String, Object)
                End If
                Return _changesCache
            End Get
        End Property

        Public ReadOnly Property IsDirty() As Boolean
            Get
                Return If(_changesCache Is Nothing, False, _changesCache.Count > 0)
            End Get
        End Property
#End Region

#Region "Methods"
        Public Sub MakeClean()
            If _changesCache IsNot Nothing Then
                _changesCache.Clear()
            End If
        End Sub

        ''' <summary>
        ''' Adds or overwrites, so the last value set before a commit wins.
        ''' </summary>
        Protected Sub AddToCache(ByVal attrName As String, ByVal value As Object)
            If Not CacheContains(attrName) Then
                ChangesCache.Add(attrName, value)
            Else
                ChangesCache.Item(attrName) = value
            End If
        End Sub

        Protected Function CacheContains(ByVal attrName As String) As Boolean
            Return ChangesCache.ContainsKey(attrName)
        End Function
#End Region
#End Region

#Region "Directory Properties Handling"
        ''' <summary>
        ''' Objects of different subclasses are equal when their distinguished names match ignoring
        ''' case; a pending distinguishedName edit takes part in the comparison.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing OrElse Not TypeOf obj Is ADObject Then Return False
            Return String.Compare(Me.DistinguishedName, DirectCast(obj, ADObject).DistinguishedName, True) = 0
        End Function

        Protected ReadOnly Property Properties() As Dictionary(Of String, Object)
            Get
                If _properties Is Nothing Then
                    _properties = New Dictionary(Of String, Object)
                End If
                Return _properties
            End Get
        End Property
        Private _properties As Dictionary(Of String, Object)

        Public Sub SetStringProperty(ByVal propertyName As String, _
                                     ByVal value As String)
            ' Null or empty strings become Nothing, so the key is removed rather than set to an
            ' empty value; readers get String.Empty back through GetStringProperty.
            SetObjectProperty(propertyName, IIf(String.IsNullOrEmpty(value), Nothing, value))
        End Sub

        Public Sub SetObjectProperty(ByVal propertyName As String, _
                                     ByVal value As Object)
            ' Storing Nothing deletes the key, so this method never leaves a Nothing value in
            ' Properties.
            If Properties.ContainsKey(propertyName) Then
                If value Is Nothing Then
                    Properties.Remove(propertyName)
                Else
                    Properties(propertyName) = value
                End If
            Else
                If Not value Is Nothing Then
                    Properties.Add(propertyName, value)
                End If
            End If
        End Sub

        Public Function GetStringProperty(ByVal propertyName As String) As String
            ' CType works for strings and converts a Date to text, but an array value would fail
            ' the cast.
            Dim val As String = CType(GetObjectProperty(propertyName), String)
            If String.IsNullOrEmpty(val) Then
                Return String.Empty
            Else
                Return val
            End If
        End Function
        Protected Function GetObjectProperty(ByVal propertyName As String, Optional ByVal defaultValue As Object = Nothing) As Object
            Return If(Properties.ContainsKey(propertyName), Properties(propertyName), defaultValue)
        End Function

        ''' <summary>
        ''' Joins any string sequence, so {"a","b"} gives "a b". Nothing or any other type,
        ''' including a lone String, which is a sequence of Char, gives an empty string.
        ''' </summary>
        Public Shared Function GetStringFromArray(ByVal array As Object, ByVal Optional separator As String = " ") As String
            If array Is Nothing Then
                Return String.Empty
            ElseIf TypeOf (array) Is IEnumerable(Of String) Then
                Return String.Join(separator, DirectCast(array, IEnumerable(Of String)).ToArray())
            Else
                Return String.Empty
            End If
        End Function
        Public Shared Function FormatHexString(ByVal data() As Byte) As String
            Return FormatHexString(data, 0, data.Length)
        End Function

        Public Shared Function FormatHexString(ByVal data() As Byte, ByVal startIndex As Integer, ByVal length As Integer) As String
            ' BitConverter yields "0A-FF" for bytes 10 and 255, and removing the dashes gives
            ' "0AFF".
            Return System.BitConverter.ToString(data, startIndex, length).Replace("-", "")
        End Function
#End Region

#Region "Active Directory Properties Handling"
        Protected Function GetStringPropertyPublic(ByVal propertyName As String) As Object
            Dim val As String = CType(GetPropertyPublic(propertyName), String)
            If String.IsNullOrEmpty(val) Then
                Return String.Empty
            Else
                Return val
            End If
        End Function

        ''' <summary>
        ''' Pending edits shadow fetched values. A pending Nothing is returned as Nothing because
        ''' only the key's presence is checked, not its value.
        ''' </summary>
        Protected Function GetPropertyPublic(ByVal propertyName As String) As Object
            If Me.CacheContains(propertyName) Then
                Return ChangesCache(propertyName)
            Else
                Return Me.GetObjectProperty(propertyName)
            End If
        End Function

        Protected Sub SetPropertyPublic(ByVal propertyName As String, ByVal value As Object)
            ' Records the edit only; Properties keeps the fetched value until the next fetch.
            AddToCache(propertyName, value)
        End Sub

        ''' <summary>
        ''' Unlike Fetch, these helpers neither clear Properties nor use the fixed lists, so they
        ''' can fill other names, such as those used by the custom slots.
        ''' </summary>
        Protected Sub LoadStringProperties(ByVal de As DirectoryEntry, ByVal propNames() As String)
            For Each propName As String In propNames
                SetStringProperty(propName, ADController.GetPropertyAsString(de, propName))
            Next
        End Sub

        Protected Sub LoadBytesProperties(ByVal de As DirectoryEntry, ByVal propNames() As String)
            For Each propName As String In propNames
                SetObjectProperty(propName, ADController.GetProperty(de, propName))
            Next
        End Sub

        Protected Sub LoadMultiStringProperties(ByVal de As DirectoryEntry, ByVal propNames() As String)
            For Each propName As String In propNames
                SetObjectProperty(propName, ADController.GetPropertyAsStringArray(de, propName))
            Next
        End Sub
#End Region
    End Class
End Namespace
