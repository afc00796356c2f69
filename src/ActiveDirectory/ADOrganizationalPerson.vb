Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.DirectoryServices

Namespace ActiveDirectory

    ''' <summary>
    ''' Abstract base for people entries. It adds string and multi-valued attributes on top of the
    ''' base lists.
    ''' </summary>
    <Serializable()> _
    <DataContract()> _
    Public MustInherit Class ADOrganizationalPerson
        Inherits ADObject

#Region "Construction"
        ''' <summary>
        ''' Runs the base Fetch first and only then hands Me to the source, so the source fills this
        ''' class's person attributes after the base class has set up its own state.
        ''' </summary>
        Public Overrides Sub Fetch(adSource As IADSource)
            MyBase.Fetch(adSource)
            adSource.FetchADOrganizationalPerson(Me)
        End Sub
        ''' <summary>
        ''' Runs the base Fetch, then fills Properties from one of two places: the cache, when it
        ''' already holds this object, or otherwise the directory entry. Either way, only names
        ''' listed in StringAttributeList or MultiStringAttributeList are filled here. Any other
        ''' attribute read by a property in this class stays absent, and its getter falls back to
        ''' its default.
        ''' </summary>
        Public Overrides Sub Fetch(ByVal de As DirectoryEntry, cache As ADCache)
            MyBase.Fetch(de, cache)

            ' Properties was cleared by the base Fetch, but Add throws on a duplicate key. A name
            ' must not appear in both lists here or in the base lists.
            If cache IsNot Nothing AndAlso cache.CacheContains(Me) Then
                ' The cached values are looked up by attribute name. Only names in the two lists
                ' are copied, so extra cached keys are ignored. For example, cached keys "mail",
                ' "sn" and "foo" add only "mail" and "sn".
                Dim values = cache.GetFromCache(Me)
                For Each attr In StringAttributeList
                    ' The ContainsKey check leaves a name out of Properties when the cache has no
                    ' value for it. Its getter then falls back to its default instead of reading a
                    ' stored Nothing.
                    If values.ContainsKey(attr) Then
                        Properties.Add(attr, values(attr))
                    End If
                Next
                ' Same copy for the multi-valued names. A cached value must already be a String
                ' array, because the array getters DirectCast it to String().
                For Each attr In MultiStringAttributeList
                    If values.ContainsKey(attr) Then
                        Properties.Add(attr, values(attr))
                    End If
                Next
            Else
                ' The string loader stores empty values as absent keys, so their getters return an
                ' empty string.
                LoadStringProperties(de, StringAttributeList)
                ' Both loaders read from the same entry. The single-valued names are loaded first,
                ' then the multi-valued ones, into the same Properties collection.
                LoadMultiStringProperties(de, MultiStringAttributeList)
            End If


        End Sub
        ''' <summary>
        ''' The class is MustInherit, so only subclasses can call this constructor. It adds nothing
        ''' beyond the base constructor.
        ''' </summary>
        Protected Sub New()
            MyBase.New()
        End Sub
#End Region

#Region "Properties"
#Region "Static Properties"
        ''' <summary>
        ''' Each string property below passes one attribute name to both its getter and its setter.
        ''' That name must be spelled the same in both places and must appear in
        ''' StringAttributeList; otherwise Fetch never loads a value for it.
        ''' </summary>
        Public Property Company() As String
            Get
                ' CType to String on the helper's result. An absent attribute comes back as an
                ' empty string, so callers need no Nothing check.
                Return CType(GetStringPropertyPublic("company"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("company", value)
            End Set
        End Property

        Public Property StreetAddress() As String
            Get
                Return CType(GetStringPropertyPublic("streetAddress"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("streetAddress", value)
            End Set
        End Property

        Public Property CountryName() As String
            Get
                ' "c" and "CO" are separate attributes. CountryName reads "c" and Country reads
                ' "CO".
                Return CType(GetStringPropertyPublic("c"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("c", value)
            End Set
        End Property
        Public Property Country() As String
            Get
                Return CType(GetStringPropertyPublic("CO"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("CO", value)
            End Set
        End Property

        Public Property Department() As String
            Get
                Return CType(GetStringPropertyPublic("department"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("department", value)
            End Set
        End Property

        ''' <summary>
        ''' Reads the single-valued "mail" attribute. Unlike the Other* properties, this class has
        ''' no multi-valued counterpart for mail.
        ''' </summary>
        Public Property Mail() As String
            Get
                Return CType(GetStringPropertyPublic("mail"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("mail", value)
            End Set
        End Property

        Public Property Title() As String
            Get
                Return CType(GetStringPropertyPublic("title"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("title", value)
            End Set
        End Property

        Public Property FacsimileTelephoneNumber() As String
            Get
                Return CType(GetStringPropertyPublic("facsimileTelephoneNumber"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("facsimileTelephoneNumber", value)
            End Set
        End Property
        ''' <summary>
        ''' Gives the first character of GivenName as a one-character string. For example, "Anna"
        ''' gives "A": the Char from GivenName(0) comes out of IIf as Object and is converted to
        ''' String on return. An empty or missing given name gives "".
        ''' </summary>
        Public ReadOnly Property FirstCharGivenName() As String
            Get
                Try
                    ' IIf evaluates both branches, so GivenName(0) runs even for an empty name and
                    ' throws. The Catch turns that into an empty string.
                    Return IIf(Not String.IsNullOrEmpty(GivenName), GivenName(0), "")
                Catch ex As Exception
                    ' Any exception in the Try becomes an empty string, not just the one thrown by
                    ' indexing an empty name.
                    Return String.Empty
                End Try

            End Get
        End Property

        ''' <summary>
        ''' The key is all lower case, "givenname", and the entry in StringAttributeList matches it
        ''' exactly.
        ''' </summary>
        Public Property GivenName() As String
            Get
                Return CType(GetStringPropertyPublic("givenname"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("givenname", value)
            End Set
        End Property

        Public Property Division() As String
            Get
                Return CType(GetStringPropertyPublic("division"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("division", value)
            End Set
        End Property

        Public Property Initials() As String
            Get
                Return CType(GetStringPropertyPublic("initials"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("initials", value)
            End Set
        End Property

        Public Property Manager() As String
            Get
                Return CType(GetStringPropertyPublic("manager"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("manager", value)
            End Set
        End Property

        Public ReadOnly Property OtherFacsimileTelephoneNumberString() As String
            Get
                ' Joins with a space. For example, {"1","2"} gives "1 2", and no values give an
                ' empty string.
                Return GetStringFromArray(OtherFacsimileTelephoneNumber)
            End Get
        End Property

        Public Property OtherFacsimileTelephoneNumber() As String()
            Get
                ' Unlike the string properties, this reads only loaded values with an empty-array
                ' default. A value assigned through the setter is held in ChangesCache and is not
                ' returned here.
                Return DirectCast(Me.GetObjectProperty("otherFacsimileTelephoneNumber", New String() {}), String())
            End Get
            Set(ByVal value As String())
                ' The whole array is handed to SetPropertyPublic as one value, so replacing one
                ' phone number means assigning a full new array.
                Me.SetPropertyPublic("otherFacsimileTelephoneNumber", value)
            End Set
        End Property

        ''' <summary>
        ''' Joined view of OtherHomePhone. It follows the same rule as the other *String properties,
        ''' so no values give an empty string.
        ''' </summary>
        Public ReadOnly Property OtherHomePhoneString() As String
            Get
                Return GetStringFromArray(OtherHomePhone)
            End Get
        End Property

        Public Property OtherHomePhone() As String()
            Get
                ' The default is a new empty array created on each call, so an absent attribute
                ' never returns Nothing. A stored value that is not a String() makes DirectCast
                ' throw InvalidCastException.
                Return DirectCast(Me.GetObjectProperty("otherHomePhone", New String() {}), String())
            End Get
            Set(ByVal value As String())
                Me.SetPropertyPublic("otherHomePhone", value)
            End Set
        End Property

        Public Property HomePhone() As String
            Get
                Return CType(GetStringPropertyPublic("homePhone"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("homePhone", value)
            End Set
        End Property

        Public Property Comment() As String
            Get
                ' Comment is stored in the "info" attribute.
                Return CType(GetStringPropertyPublic("info"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("info", value)
            End Set
        End Property

        ''' <summary>
        ''' Joined view of OtherIpPhone. For example, {"100","200"} gives "100 200".
        ''' </summary>
        Public ReadOnly Property OtherIpPhoneString() As String
            Get
                Return GetStringFromArray(OtherIpPhone)
            End Get
        End Property

        Public Property OtherIpPhone() As String()
            Get
                ' Reads "otherIpPhone", which is separate from the single-valued "ipPhone" behind
                ' IpPhone.
                Return DirectCast(Me.GetObjectProperty("otherIpPhone", New String() {}), String())
            End Get
            Set(ByVal value As String())
                Me.SetPropertyPublic("otherIpPhone", value)
            End Set
        End Property

        Public Property Mobile() As String
            Get
                Return CType(GetStringPropertyPublic("mobile"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("mobile", value)
            End Set
        End Property

        ''' <summary>
        ''' Joined view of OtherPager, built from the loaded array only.
        ''' </summary>
        Public ReadOnly Property OtherPagerString() As String
            Get
                Return GetStringFromArray(OtherPager)
            End Get
        End Property

        Public Property OtherPager() As String()
            Get
                ' Reads "otherPager", which is separate from the single-valued "pager" behind the
                ' Pager property.
                Return DirectCast(Me.GetObjectProperty("otherPager", New String() {}), String())
            End Get
            Set(ByVal value As String())
                Me.SetPropertyPublic("otherPager", value)
            End Set
        End Property

        Public Property PersonalTitle() As String
            Get
                Return CType(GetStringPropertyPublic("personalTitle"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("personalTitle", value)
            End Set
        End Property

        ''' <summary>
        ''' The single-valued key is "wWWHomePage", with that exact casing. Its multi-valued
        ''' counterpart, OtherWWWHomePage, uses "url" instead.
        ''' </summary>
        Public Property WWWHomePage() As String
            Get
                Return CType(GetStringPropertyPublic("wWWHomePage"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("wWWHomePage", value)
            End Set
        End Property

        ''' <summary>
        ''' Joined view of the "url" values behind OtherWWWHomePage.
        ''' </summary>
        Public ReadOnly Property OtherWWWHomePageString() As String
            Get
                Return GetStringFromArray(OtherWWWHomePage)
            End Get
        End Property

        Public Property OtherWWWHomePage() As String()
            Get
                ' The attribute behind OtherWWWHomePage is "url", matching
                ' MultiStringAttributeList.
                Return DirectCast(Me.GetObjectProperty("url", New String() {}), String())
            End Get
            Set(ByVal value As String())
                Me.SetPropertyPublic("url", value)
            End Set
        End Property

        Public Property PhysicalDeliveryOfficeName() As String
            Get
                Return CType(GetStringPropertyPublic("physicalDeliveryOfficeName"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("physicalDeliveryOfficeName", value)
            End Set
        End Property

        Public Property TelephoneNumber() As String
            Get
                Return CType(GetStringPropertyPublic("telephoneNumber"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("telephoneNumber", value)
            End Set
        End Property

        ''' <summary>
        ''' Joined view of OtherTelephoneNumber. No values give an empty string.
        ''' </summary>
        Public ReadOnly Property OtherTelephoneNumberString() As String
            Get
                Return GetStringFromArray(OtherTelephoneNumber)
            End Get
        End Property

        Public Property OtherTelephoneNumber() As String()
            Get
                ' Stored under "otherTelephone", matching MultiStringAttributeList.
                Return DirectCast(Me.GetObjectProperty("otherTelephone", New String() {}), String())
            End Get
            Set(ByVal value As String())
                Me.SetPropertyPublic("otherTelephone", value)
            End Set
        End Property

        Public Property State() As String
            Get
                ' State is stored in "st".
                Return CType(GetStringPropertyPublic("st"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("st", value)
            End Set
        End Property

        Public Property PostalCode() As String
            Get
                Return CType(GetStringPropertyPublic("postalCode"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("postalCode", value)
            End Set
        End Property

        ''' <summary>
        ''' The key is "Description", with a capital D. It must stay spelled exactly like the entry
        ''' in StringAttributeList, or the loaded value will not be found.
        ''' </summary>
        Public Property Description() As String
            Get
                Return CType(GetStringPropertyPublic("Description"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("Description", value)
            End Set
        End Property

        ''' <summary>
        ''' The key is all lower case, "middlename", to match StringAttributeList.
        ''' </summary>
        Public Property MiddleName() As String
            Get
                Return CType(GetStringPropertyPublic("middlename"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("middlename", value)
            End Set
        End Property

        Public Property SurName() As String
            Get
                ' SurName is stored in "sn".
                Return CType(GetStringPropertyPublic("sn"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("sn", value)
            End Set
        End Property


        Public Property Location() As String
            Get
                ' Location is stored in "l".
                Return CType(GetStringPropertyPublic("l"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("l", value)
            End Set
        End Property

        Public Property IpPhone() As String
            Get
                Return CType(GetStringPropertyPublic("ipPhone"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("ipPhone", value)
            End Set
        End Property

        ''' <summary>
        ''' Joined view of OtherMobile. For example, {"a"} gives "a".
        ''' </summary>
        Public ReadOnly Property OtherMobileString() As String
            Get
                Return GetStringFromArray(OtherMobile)
            End Get
        End Property

        Public Property OtherMobile() As String()
            Get
                ' Reads "otherMobile", which is separate from the single-valued "mobile" behind
                ' Mobile.
                Return DirectCast(Me.GetObjectProperty("otherMobile", New String() {}), String())
            End Get
            Set(ByVal value As String())
                Me.SetPropertyPublic("otherMobile", value)
            End Set
        End Property

        ''' <summary>
        ''' Single-valued "pager". The multi-valued pager numbers live under "otherPager".
        ''' </summary>
        Public Property Pager() As String
            Get
                Return CType(GetStringPropertyPublic("pager"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("pager", value)
            End Set
        End Property

        ''' <summary>
        ''' Reads "postOfficeBox", the last of the single-valued names in StringAttributeList.
        ''' </summary>
        Public Property PostOfficeBox() As String
            Get
                Return CType(GetStringPropertyPublic("postOfficeBox"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("postOfficeBox", value)
            End Set
        End Property

#End Region

#Region "Attribute Lists"
        ''' <summary>
        ''' Built on first read and then shared by all instances. The same array is returned each
        ''' time, so changing an element changes what every later Fetch loads.
        ''' </summary>
        Public Shared ReadOnly Property StringAttributeList() As String()
            Get
                ' The array is built only when the backing field is still Nothing, so it is built
                ' once per process. Every later read, from any subclass or instance, gets that
                ' same array.
                If _stringAttributeList Is Nothing Then
                    ' Names must match the getter keys exactly, case included, because Properties
                    ' uses the default case-sensitive comparer. Examples are "Description", "CO",
                    ' "givenname" and "middlename".
                    _stringAttributeList = {"company", "manager", _
                                            "postalCode", "info", "l", "CO", "c", "st", "postOfficeBox", "initials", _
                                                "Description", "streetAddress", "mail", "department", "facsimileTelephoneNumber", _
                                                "givenname", "homePhone", "ipPhone", "mobile", "pager", "physicalDeliveryOfficeName", _
                                                "sn", "middlename", "telephoneNumber", "title", "personalTitle", "division", _
                                                "wWWHomePage"}
                End If
                Return _stringAttributeList
            End Get
        End Property
        ''' <summary>
        ''' Lazily built list of the multi-valued names. Fetch uses it both for the cache copy loop
        ''' and for LoadMultiStringProperties.
        ''' </summary>
        Public Shared ReadOnly Property MultiStringAttributeList() As String()
            Get
                If _multiStringAttributeList Is Nothing Then
                    ' Multi-valued attributes, loaded and cached as string arrays.
                    _multiStringAttributeList = {"otherFacsimileTelephoneNumber", "otherHomePhone", "otherIpPhone", _
                                                 "otherMobile", "otherTelephone", "url", "otherPager"}
                End If
                Return _multiStringAttributeList
            End Get
        End Property
#End Region

#End Region

#Region "Private members"
        ''' <summary>
        ''' Backing field for StringAttributeList. It is Nothing until the first read. Because it is
        ''' Shared, it is not part of any instance's serialized data.
        ''' </summary>
        Private Shared _stringAttributeList() As String
        ''' <summary>
        ''' Backing field for MultiStringAttributeList. It is filled on first read, and the same
        ''' array is then used by every instance of every subclass.
        ''' </summary>
        Private Shared _multiStringAttributeList() As String
#End Region

    End Class
End Namespace
