' Defines the request bodies for three service operations: fetching a document by name, uploading
' a byte array under a file name, and uploading with extra path details. All three classes carry
' the same webcode, customer and pass values at positions 0 to 2, followed by operation-specific
' fields. The DataContractSerializer writes members in ascending Order, so wire position comes
' from those numbers, not from field names. Because EmitDefaultValue is false, any field left as
' Nothing is left out of the message entirely.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace RequestPageHttp
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these members, and EditorBrowsable Advanced
    ''' hides the class from default IntelliSense lists.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class GetFileRequestBody
        
        ''' <summary>
        ''' Order fixes this element's position in the serialized body, and a Nothing value is
        ''' omitted rather than sent as an empty element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public webcode As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public customer As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public pass As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public DocumentName As String
        
        ''' <summary>
        ''' Leaves every field Nothing, so an instance built this way serializes with no members
        ''' until fields are assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Parameters follow the same sequence as the Order values, so positional calls line up
        ''' with the message layout.
        ''' </summary>
        Public Sub New(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal DocumentName As String)
            MyBase.New
            Me.webcode = webcode
            Me.customer = customer
            Me.pass = pass
            Me.DocumentName = DocumentName
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UploadFileRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public webcode As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public customer As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public pass As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public filename As String
        
        ''' <summary>
        ''' An empty array is still written, because only Nothing counts as the default. The bytes
        ''' are carried as base64 text in the XML body.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public content() As Byte
        
        ''' <summary>
        ''' With all fields Nothing, including content, an upload built this way sends no file data
        ''' unless the fields are set afterward.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal filename As String, ByVal content() As Byte)
            MyBase.New
            Me.webcode = webcode
            Me.customer = customer
            Me.pass = pass
            Me.filename = filename
            Me.content = content
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UploadAnyFileRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public webcode As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public customer As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public pass As String
        
        ''' <summary>
        ''' The three path fields take Order 3 to 5, which moves filename and content to positions 6
        ''' and 7. Their positions therefore differ from UploadFileRequestBody's.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sPath As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public sLocation As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public sPathRelative As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public filename As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public content() As Byte
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Takes all eight values in Order sequence. The three path strings sit between pass and
        ''' filename, so positional arguments must not be swapped with those of
        ''' UploadFileRequestBody's constructor.
        ''' </summary>
        Public Sub New(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal sPath As String, ByVal sLocation As String, ByVal sPathRelative As String, ByVal filename As String, ByVal content() As Byte)
            MyBase.New
            Me.webcode = webcode
            Me.customer = customer
            Me.pass = pass
            Me.sPath = sPath
            Me.sLocation = sLocation
            Me.sPathRelative = sPathRelative
            Me.filename = filename
            ' The array reference is stored directly, so later changes to the caller's array
            ' before serialization appear in the sent content.
            Me.content = content
        End Sub
    End Class
    
End Namespace
