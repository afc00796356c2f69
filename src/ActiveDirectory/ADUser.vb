Imports System.DirectoryServices
Imports System.Runtime.Serialization

Namespace ActiveDirectory

''' <summary>
''' A directory user. Loaded from a DirectoryEntry (through the cache like ADContact) or from an
''' IADSource such as JsonADSource for the Graph users cache file.
''' </summary>
<Serializable(), DataContract()> _
Public Class ADUser
    Inherits ADOrganizationalPerson

    ''' <summary>
    ''' Builds a user from a directory entry. The overridden Fetch below takes the properties from
    ''' the cache when it already holds this object; otherwise it reads them from the entry.
    ''' </summary>
    Public Shared Function GetUser(ByVal de As DirectoryEntry, ByVal cache As ADCache) As ADUser
        Dim u As New ADUser
        u.Fetch(de, cache)
        Return u
    End Function

    ''' <summary>
    ''' MyBase.Fetch fills the common attributes first. The source's FetchADUser then adds the user
    ''' attributes, so values it sets for the same names win.
    ''' </summary>
    Public Shared Function GetUser(adSource As IADSource) As ADUser
        Dim u As New ADUser
        u.Fetch(adSource)
        Return u
    End Function

    ''' <summary>
    ''' A group of the groups cache file, held as a user that carries only the group's mail.
    ''' </summary>
    Public Shared Function GetUserFromGroup(mail As String) As ADUser
        Dim u As New ADUser
        u.SetStringProperty("mail", mail)
        ' objectClass is held as a one-element string array, the same shape
        ' JsonADSource.FetchADObject stores.
        u.SetObjectProperty("objectClass", New String() {"group"})
        Return u
    End Function

    ''' <summary>
    ''' Being private, this constructor leaves the Shared GetUser and GetUserFromGroup factories as
    ''' the only way to create instances.
    ''' </summary>
    Private Sub New()
        ' no direct instantiation...
        ' use factory method iso
    End Sub

    Public Overrides Sub Fetch(adSource As IADSource)
        MyBase.Fetch(adSource)
        ' This runs after the base fetch. For JsonADSource it overwrites sAMAccountName with
        ' onPremisesSamAccountName when that is present, and it sets the extension attributes only
        ' if onPremisesExtensionAttributes is an object.
        adSource.FetchADUser(Me)
    End Sub

    Public Overrides Sub Fetch(ByVal de As DirectoryEntry, ByVal cache As galnetix.ActiveDirectory.ADCache)
        MyBase.Fetch(de, cache)

        ' A cache hit replaces the properties wholesale instead of merging them with what the
        ' entry holds.
        If cache IsNot Nothing AndAlso cache.CacheContains(Me) Then
            Dim myProps As Dictionary(Of String, Object) = cache.GetFromCache(Me)
            ' Clearing discards what MyBase.Fetch just loaded. The cached dictionary must
            ' therefore hold the base attributes too; the miss path fills it from Me.Properties
            ' after both the base load and the user load.
            Me.Properties.Clear()
            For Each kvp As KeyValuePair(Of String, Object) In myProps
                Me.Properties.Add(kvp.Key, kvp.Value)
            Next
            cache.AddToCache(Me)
        Else
            ' Inside ADUser, the unqualified StringAttributeList and MultiStringAttributeList
            ' resolve to the Shadows lists below, not to the base lists.
            LoadStringProperties(de, StringAttributeList)
            LoadMultiStringProperties(de, MultiStringAttributeList)
            If cache IsNot Nothing Then
                ' The whole Properties collection is stored, including what the base fetch loaded,
                ' so a later hit can restore the object completely.
                cache.AddToCache(Me, Me.Properties)
            End If
        End If
    End Sub

#Region "Properties"
    Public ReadOnly Property Login() As String
        Get
            Return CType(GetStringPropertyPublic("sAMAccountName"), String)
        End Get
    End Property

    Public ReadOnly Property MailNickName() As String
        Get
            Return CType(GetStringPropertyPublic("mailNickname"), String)
        End Get
    End Property

    Public ReadOnly Property UserPrincipalName() As String
        Get
            Return CType(GetStringPropertyPublic("userPrincipalName"), String)
        End Get
    End Property

    Public ReadOnly Property LogonWorkstationString() As String
        Get
            ' logonWorkstation is multi-valued. An absent value defaults to an empty array before
            ' it is passed to GetStringFromArray.
            Return GetStringFromArray(Me.GetObjectProperty("logonWorkstation", New String() {}))
        End Get
    End Property

    Public ReadOnly Property ProfilePath() As String
        Get
            Return CType(GetStringPropertyPublic("profilePath"), String)
        End Get
    End Property

    Public ReadOnly Property ScriptPath() As String
        Get
            Return CType(GetStringPropertyPublic("scriptPath"), String)
        End Get
    End Property

    Public ReadOnly Property HomeDirectory() As String
        Get
            Return CType(GetStringPropertyPublic("homeDirectory"), String)
        End Get
    End Property

    Public ReadOnly Property HomeDrive() As String
        Get
            Return CType(GetStringPropertyPublic("homeDrive"), String)
        End Get
    End Property

    Public ReadOnly Property PreferredLanguage() As String
        Get
            Return CType(GetStringPropertyPublic("preferredLanguage"), String)
        End Get
    End Property

    Public ReadOnly Property DepartmentNumber() As String
        Get
            Return CType(GetStringPropertyPublic("departmentNumber"), String)
        End Get
    End Property

    Public ReadOnly Property ExchangeHomeServerName() As String
        Get
            Return CType(GetStringPropertyPublic("msExchHomeServerName"), String)
        End Get
    End Property

    Public ReadOnly Property EmployeeType() As String
        Get
            Return CType(GetStringPropertyPublic("employeeType"), String)
        End Get
    End Property

    Public ReadOnly Property ExchangeAssistantName() As String
        Get
            Return CType(GetStringPropertyPublic("msExchAssistantName"), String)
        End Get
    End Property

    ''' <summary>
    ''' extensionAttribute1 to extensionAttribute15, as CIUser's xData(1..15).
    ''' </summary>
    Default Public ReadOnly Property Item(i As Integer) As String
        Get
            ' The name is built without a range check. Only 1 to 15 are loaded by either fetch
            ' path; Item(16), for example, asks for extensionAttribute16, which nothing fills.
            Return CType(GetStringPropertyPublic("extensionAttribute" & i.ToString), String)
        End Get
    End Property
#End Region

#Region "Attribute Lists"
    ''' <summary>
    ''' Loaded in addition to the base lists; no name may repeat one of them.
    ''' </summary>
    Public Shared Shadows ReadOnly Property StringAttributeList() As String()
        Get
            If _stringAttributeList Is Nothing Then
                ' The list is built on first read and then reused. It holds 12 fixed names plus 15
                ' extension attributes, 27 in all.
                Dim l As New List(Of String) From {"sAMAccountName", "mailNickname", "userPrincipalName", _
                                                   "profilePath", "scriptPath", "homeDirectory", "homeDrive", _
                                                   "preferredLanguage", "departmentNumber", "msExchHomeServerName", _
                                                   "employeeType", "msExchAssistantName"}
                ' For example, i = 1 adds "extensionAttribute1" and i = 15 adds
                ' "extensionAttribute15".
                For i As Integer = 1 To 15
                    l.Add("extensionAttribute" & i.ToString)
                Next
                _stringAttributeList = l.ToArray
            End If
            Return _stringAttributeList
        End Get
    End Property

    Public Shared Shadows ReadOnly Property MultiStringAttributeList() As String()
        Get
            If _multiStringAttributeList Is Nothing Then
                ' logonWorkstation is the only multi-valued user attribute, and it is read as a
                ' string array.
                _multiStringAttributeList = {"logonWorkstation"}
            End If
            Return _multiStringAttributeList
        End Get
    End Property

    ''' <summary>
    ''' These fields stay Nothing until the matching property is first read.
    ''' </summary>
    Private Shared _stringAttributeList() As String
    Private Shared _multiStringAttributeList() As String
#End Region

End Class

End Namespace
