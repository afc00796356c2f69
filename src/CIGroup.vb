' Holds one directory group as a mutable value type: its name, description, distinguished name,
' visibility flags, the string in xDataX and the list of member OofUser entries. The one-argument
' constructor sets every field except DistinguishedName and HideFromAddressLists and creates the
' member list. ToString yields the name.
Imports System

Public Structure CIGroup
    Private _distinguishedName As String
    Public Property DistinguishedName As String
        Get
            Return Me._distinguishedName
        End Get
        Set(ByVal value As String)
            Me._distinguishedName = value
        End Set
    End Property

    ''' <summary>
    ''' Because CIGroup is a Structure, it also has the implicit parameterless form. That form
    ''' leaves Users and every string as Nothing, so only this constructor gives a usable member
    ''' list.
    ''' </summary>
    Public Sub New(name As String)
        Me._name = name
        Me._description = String.Empty
        Me._hidden = False
        Me._xDataX = String.Empty
        Me._users = New List(Of OofUser)
    End Sub
    Private _xDataX As String
    Public Property xDataX As String
        Get
            Return _xDataX
        End Get
        Set(ByVal value As String)
            _xDataX = value
        End Set
    End Property

    Private _name As String
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Private _description As String
    Public Property Description As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    Private _hidden As Boolean
    Public Property Hidden As Boolean
        Get
            Return _hidden
        End Get
        Set(ByVal value As Boolean)
            _hidden = value
        End Set
    End Property

    ''' <summary>
    ''' List is a reference type, so copies of the structure share this one list. A user added
    ''' through a copy also shows up in the original.
    ''' </summary>
    Private _users As List(Of OofUser)

    Public ReadOnly Property Users As List(Of OofUser)
        Get
            Return _users
        End Get
    End Property

    Private _HideFromAddressLists As Boolean
    Public Property HideFromAddressLists As Boolean
        Get
            Return _HideFromAddressLists
        End Get
        Set(value As Boolean)
            _HideFromAddressLists = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return _name
    End Function
End Structure
