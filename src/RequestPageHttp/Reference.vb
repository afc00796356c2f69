' Defines the serializable response shapes exchanged with a web service. There are five contract
' classes: four response envelopes and one user record. returnCustomer, returnUserList,
' returnUserDetails and returnBoolean share the same leading members: a required responseType,
' then responseState and responseValue at orders 1 and 2, then their own payload at order 3 or
' later. returnUserDetails nests a returnUser, and returnUserList holds an ArrayOfReturnUser. Each
' class keeps unrecognised incoming elements in ExtensionData so they survive a read-then-write
' round trip, and each data-member setter raises PropertyChanged only when the stored value
' changes.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace RequestPageHttp
    
    ''' <summary>
    ''' Envelope for a single customer result. The DataContract Name and Namespace decide the
    ''' element names on the wire, not the class name, so changing those arguments breaks
    ''' compatibility with the service while renaming the class does not. DebuggerStepThrough makes
    ''' the debugger step over these accessors, and SerializableAttribute also exposes the fields to
    ''' field-based serializers, which is why the fields carry their own attributes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="returnCustomer", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class returnCustomer
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Kept out of field-based serialization. It only holds elements the data contract
        ''' serializer could not map, and that serializer reaches it through IExtensibleDataObject
        ''' instead.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Unlike the string fields, this one has no OptionalField marker, which matches the
        ''' IsRequired setting on its property.
        ''' </summary>
        Private responseTypeField As rtype
        
        ''' <summary>
        ''' OptionalField lets field-based deserialization accept a stream that lacks this field,
        ''' leaving it Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private responseStateField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private responseValueField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private customer_idField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private customer_companyNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private customer_OfficeEndPointField As String
        
        ''' <summary>
        ''' Browsable(false) hides this property from property grids. During a read the serializer
        ''' fills it with unknown elements and writes them back on the next write. The setter raises
        ''' no PropertyChanged, so bound views are not told when it is replaced.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired makes deserialization fail when the responseType element is missing, and the
        ''' value is written even when it equals its default. Having no Order, it is emitted before
        ''' the ordered members 1 to 5.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property responseType() As rtype
            Get
                Return Me.responseTypeField
            End Get
            Set
                ' Compares with Equals, so assigning a value equal to the stored one changes
                ' nothing and fires no notification.
                If (Me.responseTypeField.Equals(value) <> true) Then
                    Me.responseTypeField = value
                    Me.RaisePropertyChanged("responseType")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' With EmitDefaultValue false, a Nothing string is left out of the message entirely rather
        ''' than written as a nil element. Order 1 places this member directly after responseType.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property responseState() As String
            Get
                Return Me.responseStateField
            End Get
            Set
                ' ReferenceEquals compares string instances, not text. Assigning a different
                ' String object with the same characters still stores it and raises
                ' PropertyChanged, while reassigning the same instance, or Nothing over Nothing,
                ' does nothing.
                If (Object.ReferenceEquals(Me.responseStateField, value) <> true) Then
                    Me.responseStateField = value
                    Me.RaisePropertyChanged("responseState")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property responseValue() As String
            Get
                Return Me.responseValueField
            End Get
            Set
                If (Object.ReferenceEquals(Me.responseValueField, value) <> true) Then
                    Me.responseValueField = value
                    Me.RaisePropertyChanged("responseValue")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' The customer fields follow the status members at orders 3 to 5. Any left as Nothing are
        ''' omitted from the message, so a reader must treat a missing element as Nothing rather
        ''' than as an empty string.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property customer_id() As String
            Get
                Return Me.customer_idField
            End Get
            Set
                If (Object.ReferenceEquals(Me.customer_idField, value) <> true) Then
                    Me.customer_idField = value
                    Me.RaisePropertyChanged("customer_id")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property customer_companyName() As String
            Get
                Return Me.customer_companyNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.customer_companyNameField, value) <> true) Then
                    Me.customer_companyNameField = value
                    Me.RaisePropertyChanged("customer_companyName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Property customer_OfficeEndPoint() As String
            Get
                Return Me.customer_OfficeEndPointField
            End Get
            Set
                If (Object.ReferenceEquals(Me.customer_OfficeEndPointField, value) <> true) Then
                    Me.customer_OfficeEndPointField = value
                    Me.RaisePropertyChanged("customer_OfficeEndPoint")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Raised by every data-member setter with the property name as a plain string. Those
        ''' strings must match the property names exactly, or bound views refresh the wrong member
        ''' or none.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected, so a derived class can raise the same notification for its own members.
        ''' RaiseEvent does nothing when no handler is attached, so setters also work on instances
        ''' nobody listens to.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Envelope for a list of users: the same status members as returnCustomer, with an
    ''' ArrayOfReturnUser payload at order 3.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="returnUserList", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class returnUserList
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private responseTypeField As rtype
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private responseStateField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private responseValueField As String
        
        ''' <summary>
        ''' Only assignment through the returnValue setter raises PropertyChanged; changes made
        ''' inside the object held here are not reported by this class.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private returnValueField As ArrayOfReturnUser
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Same required, unordered status member as in the other envelopes, so a message without
        ''' it fails to deserialize.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property responseType() As rtype
            Get
                Return Me.responseTypeField
            End Get
            Set
                ' Equal values are ignored, so repeated assignments of the same response type
                ' produce no extra notifications.
                If (Me.responseTypeField.Equals(value) <> true) Then
                    Me.responseTypeField = value
                    Me.RaisePropertyChanged("responseType")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property responseState() As String
            Get
                Return Me.responseStateField
            End Get
            Set
                If (Object.ReferenceEquals(Me.responseStateField, value) <> true) Then
                    Me.responseStateField = value
                    Me.RaisePropertyChanged("responseState")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property responseValue() As String
            Get
                Return Me.responseValueField
            End Get
            Set
                If (Object.ReferenceEquals(Me.responseValueField, value) <> true) Then
                    Me.responseValueField = value
                    Me.RaisePropertyChanged("responseValue")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' A Nothing list is omitted rather than sent as an empty element. A reader therefore sees
        ''' no returnValue at all, which is distinct from a list that is present but empty.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property returnValue() As ArrayOfReturnUser
            Get
                Return Me.returnValueField
            End Get
            Set
                ' A new list object raises PropertyChanged even when its contents match the old
                ' one, since only identity is compared.
                If (Object.ReferenceEquals(Me.returnValueField, value) <> true) Then
                    Me.returnValueField = value
                    Me.RaisePropertyChanged("returnValue")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' User record carried inside returnUserDetails. It has no status members of its own, only
    ''' optional identity and name strings, each dropped from the message when Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="returnUser", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class returnUser
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private objectIdField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private userprincipalnameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private displayNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private mailField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private givenNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private snField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' objectId and userprincipalname have no Order, so the serializer writes them first, in
        ''' ordinal name order, ahead of the ordered members. The element sequence is therefore
        ''' objectId, userprincipalname, displayName, mail, givenName, sn.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property objectId() As String
            Get
                Return Me.objectIdField
            End Get
            Set
                ' As in the envelopes, a different string instance with identical text still
                ' counts as a change and raises PropertyChanged.
                If (Object.ReferenceEquals(Me.objectIdField, value) <> true) Then
                    Me.objectIdField = value
                    Me.RaisePropertyChanged("objectId")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property userprincipalname() As String
            Get
                Return Me.userprincipalnameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.userprincipalnameField, value) <> true) Then
                    Me.userprincipalnameField = value
                    Me.RaisePropertyChanged("userprincipalname")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Order values only rank members, so the absence of an Order 1 leaves no gap in the
        ''' output; displayName simply follows the two unordered members.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property displayName() As String
            Get
                Return Me.displayNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.displayNameField, value) <> true) Then
                    Me.displayNameField = value
                    Me.RaisePropertyChanged("displayName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property mail() As String
            Get
                Return Me.mailField
            End Get
            Set
                If (Object.ReferenceEquals(Me.mailField, value) <> true) Then
                    Me.mailField = value
                    Me.RaisePropertyChanged("mail")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' givenName and sn are stored independently of displayName; nothing here derives one from
        ''' another, so each must be set on its own.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property givenName() As String
            Get
                Return Me.givenNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.givenNameField, value) <> true) Then
                    Me.givenNameField = value
                    Me.RaisePropertyChanged("givenName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Property sn() As String
            Get
                Return Me.snField
            End Get
            Set
                If (Object.ReferenceEquals(Me.snField, value) <> true) Then
                    Me.snField = value
                    Me.RaisePropertyChanged("sn")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Raised for each data member using its exact property name; ExtensionData changes are not
        ''' reported.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Builds a fresh PropertyChangedEventArgs per call with this instance as sender; nothing
        ''' happens when no handler is attached.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Envelope for a single user's details: the shared status members plus one nested returnUser
    ''' at order 3. The nested object keeps its own ExtensionData and its own PropertyChanged event,
    ''' separate from this one.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="returnUserDetails", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class returnUserDetails
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private responseTypeField As rtype
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private responseStateField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private responseValueField As String
        
        ''' <summary>
        ''' Replacing the nested user raises returnValue here. Changing a property on the nested
        ''' returnUser raises only that object's own PropertyChanged, so a listener on this envelope
        ''' does not see it.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private returnValueField As returnUser
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property responseType() As rtype
            Get
                Return Me.responseTypeField
            End Get
            Set
                If (Me.responseTypeField.Equals(value) <> true) Then
                    Me.responseTypeField = value
                    Me.RaisePropertyChanged("responseType")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property responseState() As String
            Get
                Return Me.responseStateField
            End Get
            Set
                If (Object.ReferenceEquals(Me.responseStateField, value) <> true) Then
                    Me.responseStateField = value
                    Me.RaisePropertyChanged("responseState")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property responseValue() As String
            Get
                Return Me.responseValueField
            End Get
            Set
                If (Object.ReferenceEquals(Me.responseValueField, value) <> true) Then
                    Me.responseValueField = value
                    Me.RaisePropertyChanged("responseValue")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' A Nothing user is omitted from the message. When present, the nested object is written
        ''' under returnUser's own contract name and member order.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property returnValue() As returnUser
            Get
                Return Me.returnValueField
            End Get
            Set
                ' Assigning the same returnUser instance again is ignored; any other instance,
                ' even with equal fields, raises the notification.
                If (Object.ReferenceEquals(Me.returnValueField, value) <> true) Then
                    Me.returnValueField = value
                    Me.RaisePropertyChanged("returnValue")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Envelope whose payload is a plain Boolean instead of a reference type, which changes how the
    ''' payload is required and emitted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="returnBoolean", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class returnBoolean
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private responseTypeField As rtype
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private responseStateField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private responseValueField As String
        
        ''' <summary>
        ''' Like responseTypeField, this has no OptionalField marker. It starts as False until set,
        ''' so a new instance reports False rather than an absent value.
        ''' </summary>
        Private returnValueField As Boolean
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property responseType() As rtype
            Get
                Return Me.responseTypeField
            End Get
            Set
                If (Me.responseTypeField.Equals(value) <> true) Then
                    Me.responseTypeField = value
                    Me.RaisePropertyChanged("responseType")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property responseState() As String
            Get
                Return Me.responseStateField
            End Get
            Set
                If (Object.ReferenceEquals(Me.responseStateField, value) <> true) Then
                    Me.responseStateField = value
                    Me.RaisePropertyChanged("responseState")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property responseValue() As String
            Get
                Return Me.responseValueField
            End Get
            Set
                If (Object.ReferenceEquals(Me.responseValueField, value) <> true) Then
                    Me.responseValueField = value
                    Me.RaisePropertyChanged("responseValue")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Unlike the reference-typed payloads, this one is IsRequired and has no EmitDefaultValue
        ''' false. False is therefore always written instead of being dropped, and a message missing
        ''' returnValue fails to deserialize rather than quietly reading as False.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=3)>  _
        Public Property returnValue() As Boolean
            Get
                Return Me.returnValueField
            End Get
            Set
                ' Boolean Equals compares values, so setting True over True raises nothing, while
                ' a change from False to True raises returnValue once.
                If (Me.returnValueField.Equals(value) <> true) Then
                    Me.returnValueField = value
                    Me.RaisePropertyChanged("returnValue")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Listeners receive the property name as a string; a handler must compare it against these
        ''' exact names, for example returnValue, to react to the payload changing.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Each setter calls this only after storing the new value, so a handler reading the
        ''' property inside the event sees the updated value.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
