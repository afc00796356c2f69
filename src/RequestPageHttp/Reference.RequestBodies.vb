' Data-contract request bodies, one class per service operation, which the serializer turns into
' message elements. Each class only holds values: a parameterless constructor lets the serializer
' create it, and a second constructor copies every argument into the public field of the same name
' without checks. The DataMember Order values fix the sequence in which members are written and
' read, so the body matches the element order the other side expects. String members set
' EmitDefaultValue to false, so a Nothing string is left out of the message rather than sent as an
' element.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Runtime.Serialization
Imports System.ServiceModel


Namespace RequestPageHttp
    
    ''' <summary>
    ''' The DataContract namespace and the class name together form the element identity the
    ''' serializer writes. Changing either means the serialized body no longer matches what the
    ''' receiving side reads.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class GetUserDetailsFromCustomerByWebCodeRequestBody
        
        ''' <summary>
        ''' The four strings go out in the order webcode, customer, pass, userNameOrEmail.
        ''' Renumbering any Order value changes that sequence on the wire.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public webcode As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public customer As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public pass As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public userNameOrEmail As String
        
        ''' <summary>
        ''' Leaves every field Nothing. If the body is sent as is, all four members are omitted
        ''' because of EmitDefaultValue false, giving an empty body element.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Arguments are stored exactly as passed. For example, passing Nothing for userNameOrEmail
        ''' drops only that element, while webcode, customer and pass are still written.
        ''' </summary>
        Public Sub New(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal userNameOrEmail As String)
            MyBase.New
            Me.webcode = webcode
            Me.customer = customer
            Me.pass = pass
            Me.userNameOrEmail = userNameOrEmail
        End Sub
    End Class
    
    ''' <summary>
    ''' Same four members with the same orders as the previous body. Only the contract name differs,
    ''' and the serializer takes it from the class name.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class GetUserFullFromCustomerByWebCodeRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public webcode As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public customer As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public pass As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public userNameOrEmail As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The arguments follow the field order 0 to 3, so positional calls line up with the
        ''' serialized sequence.
        ''' </summary>
        Public Sub New(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal userNameOrEmail As String)
            MyBase.New
            Me.webcode = webcode
            Me.customer = customer
            Me.pass = pass
            Me.userNameOrEmail = userNameOrEmail
        End Sub
    End Class
    
    ''' <summary>
    ''' Extends the four shared strings with three more members at orders 4 to 6.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class GetCIUserFullFromCustomerByWebCodeRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public webcode As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public customer As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public pass As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public userNameOrEmail As String
        
        ''' <summary>
        ''' Comes after the four shared strings at order 4. As a string with EmitDefaultValue false,
        ''' it disappears from the body when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public AdditionaPropertiesToLoadCSV As String
        
        ''' <summary>
        ''' The Boolean flags keep the default EmitDefaultValue, so False is still written. A
        ''' receiver therefore always gets both flags at orders 5 and 6.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
        Public bthumbnailPhoto As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
        Public bjpegPhoto As Boolean
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Parameter order mirrors Order 0 to 6. Swapping the two Boolean arguments would silently
        ''' exchange the flags, since both have the same type.
        ''' </summary>
        Public Sub New(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal userNameOrEmail As String, ByVal AdditionaPropertiesToLoadCSV As String, ByVal bthumbnailPhoto As Boolean, ByVal bjpegPhoto As Boolean)
            MyBase.New
            Me.webcode = webcode
            Me.customer = customer
            Me.pass = pass
            Me.userNameOrEmail = userNameOrEmail
            Me.AdditionaPropertiesToLoadCSV = AdditionaPropertiesToLoadCSV
            Me.bthumbnailPhoto = bthumbnailPhoto
            Me.bjpegPhoto = bjpegPhoto
        End Sub
    End Class
    
    ''' <summary>
    ''' Three strings plus an enum member. Unlike the strings, the enum is always serialized.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class GetServiceStateRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public webcode As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public customer As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public pass As String
        
        ''' <summary>
        ''' No EmitDefaultValue setting here, so even the enum's default value is written at order 3
        ''' rather than omitted.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public ssService As ServiceStates
        
        ''' <summary>
        ''' Leaves the strings Nothing, which are then omitted, and ssService at its default value,
        ''' which is still sent.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Stores ssService as given. The value must be one the receiving side's enum contract
        ''' knows, or deserialization there can fail.
        ''' </summary>
        Public Sub New(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal ssService As ServiceStates)
            MyBase.New
            Me.webcode = webcode
            Me.customer = customer
            Me.pass = pass
            Me.ssService = ssService
        End Sub
    End Class
    
    ''' <summary>
    ''' Same member layout and orders as GetServiceStateRequestBody. Only the contract name taken
    ''' from the class name differs.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class GetServiceStateAndLicencesRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public webcode As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public customer As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public pass As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public ssService As ServiceStates
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies the four arguments unchanged, in the same order as the serialized members.
        ''' </summary>
        Public Sub New(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal ssService As ServiceStates)
            MyBase.New
            Me.webcode = webcode
            Me.customer = customer
            Me.pass = pass
            Me.ssService = ssService
        End Sub
    End Class
    
    ''' <summary>
    ''' Again the same four members and orders. The class name alone distinguishes this contract
    ''' from the two previous ones.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/")>  _
    Public Class GetServiceStateAndLicences_2019RequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public webcode As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public customer As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public pass As String
        
        ''' <summary>
        ''' ssService is written even at its default value, matching the other service-state bodies.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public ssService As ServiceStates
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Same copying constructor as the other service-state bodies. Arguments map one to one to
        ''' orders 0 to 3.
        ''' </summary>
        Public Sub New(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal ssService As ServiceStates)
            MyBase.New
            Me.webcode = webcode
            Me.customer = customer
            Me.pass = pass
            Me.ssService = ssService
        End Sub
    End Class
End Namespace
