Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace RequestPageHttp
    
    ''' <summary>
    ''' WCF data contract named returnString in the tempuri.org namespace; members take part in the
    ''' contract only through DataMember attributes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/", Name:="returnString"),  _
     System.SerializableAttribute()>  _
    Public Class returnString
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Keeps unknown elements received during deserialization so they can be written back out;
        ''' excluded from Serializable formatting.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private responseTypeField As rtype
        
        ''' <summary>
        ''' OptionalField lets serialized data that lacks this field still deserialize.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private responseStateField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private responseValueField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private returnValueField As String
        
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
        ''' Required: deserialization fails when the element is missing. Having no Order, it is
        ''' written before the ordered members.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property responseType() As rtype
            Get
                Return Me.responseTypeField
            End Get
            Set
                ' PropertyChanged fires only when the new value differs by Equals.
                If (Me.responseTypeField.Equals(value) <> true) Then
                    Me.responseTypeField = value
                    Me.RaisePropertyChanged("responseType")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' With EmitDefaultValue False a null string is left out of the output; Order 1 to 3 fixes
        ''' the element sequence after responseType.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property responseState() As String
            Get
                Return Me.responseStateField
            End Get
            Set
                ' ReferenceEquals compares instances, so assigning an equal string that is a
                ' different object still raises PropertyChanged.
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
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property returnValue() As String
            Get
                Return Me.returnValueField
            End Get
            Set
                If (Object.ReferenceEquals(Me.returnValueField, value) <> true) Then
                    Me.returnValueField = value
                    Me.RaisePropertyChanged("returnValue")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Lets bound UI or other listeners react to property changes.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' The sender is this instance; with no handlers attached, RaiseEvent does nothing.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
