' Gives the program typed access to a SOAP service through a client proxy, and defines
' data-contract types that carry token and string results. Each service operation on
' RequestPageSoapClient comes as a pair of methods. The advanced form hands a message-contract
' request object straight to the channel held by ClientBase. The plain form builds that request
' and its Body from ordinary arguments, sends it through the interface member, and returns the
' single result field of the response Body. The constructor chosen decides where the binding and
' address come from, and the channel is shared by every call made on one client instance. The
' RequestTokenHttp types hold response fields, raise PropertyChanged only when a setter sees a
' different value, and keep unknown XML elements in ExtensionData so they survive a round trip.
Option Strict On
Option Explicit On

Imports System
Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Runtime.Serialization
Imports System.ServiceModel
Imports System.Xml.Serialization


Namespace RequestPageHttp
    
    ''' <summary>
    ''' Proxy that implements the RequestPageSoap contract by forwarding to the channel of
    ''' ClientBase. The service shape shows in the parameter lists: most operations take webcode,
    ''' customer and pass. A few take fewer: GetSystemsCrypted and GetSystemStatesCrypted take a
    ''' path and a file, GetCISignatureXML and GetCISignature key on webcode and an email, and
    ''' TestConnection takes webcode alone. One client instance can serve many calls in a row,
    ''' because every method uses the same MyBase.Channel.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class RequestPageSoapClient
        Inherits System.ServiceModel.ClientBase(Of galnetix.RequestPageHttp.RequestPageSoap)
        Implements galnetix.RequestPageHttp.RequestPageSoap
        
        ''' <summary>
        ''' Takes the endpoint for the contract from the application configuration. ClientBase
        ''' throws when it cannot pick a single matching endpoint.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Selects a named endpoint element from configuration, which supplies both the binding and
        ''' the address.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Uses the binding of the named configuration endpoint but replaces its address with this
        ''' string. Use it to point the same configuration at another server.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string overload, but the address arrives as an EndpointAddress, which can
        ''' also carry identity and headers.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the client wholly from code with no configuration lookup, so both arguments must
        ''' be supplied by the caller.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Advanced form that sends the full message contract. MyBase.Channel opens the channel on
        ''' first use, so connection and configuration errors first appear here, as communication or
        ''' fault exceptions raised by WCF.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Check(ByVal request As galnetix.RequestPageHttp.CheckRequest) As galnetix.RequestPageHttp.CheckResponse Implements galnetix.RequestPageHttp.RequestPageSoap.Check
            Return MyBase.Channel.Check(request)
        End Function
        
        ''' <summary>
        ''' Plain form: copies the three arguments into a new CheckRequestBody and returns only the
        ''' CheckResult field of the response. Nothing checks the arguments here, so a Nothing value
        ''' goes to the serializer as it is.
        ''' </summary>
        Public Function Check(ByVal webcode As String, ByVal customer As String, ByVal pass As String) As galnetix.RequestPageHttp.returnString
            Dim inValue As galnetix.RequestPageHttp.CheckRequest = New galnetix.RequestPageHttp.CheckRequest()
            inValue.Body = New galnetix.RequestPageHttp.CheckRequestBody()
            inValue.Body.webcode = webcode
            inValue.Body.customer = customer
            inValue.Body.pass = pass
            ' The cast to the interface sends the call through the Implements member above, so the
            ' advanced overload and this one share one path to the channel. If the reply carries
            ' no Body, reading CheckResult on the next line throws a NullReferenceException.
            Dim retVal As galnetix.RequestPageHttp.CheckResponse = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).Check(inValue)
            Return retVal.Body.CheckResult
        End Function
        
        ''' <summary>
        ''' Passes the request straight to the channel. Like every advanced form here, it adds no
        ''' handling of its own.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCustomerbyDomain(ByVal request As galnetix.RequestPageHttp.GetCustomerbyDomainRequest) As galnetix.RequestPageHttp.GetCustomerbyDomainResponse Implements galnetix.RequestPageHttp.RequestPageSoap.GetCustomerbyDomain
            Return MyBase.Channel.GetCustomerbyDomain(request)
        End Function
        
        ''' <summary>
        ''' Looks up by domain and pass only, so unlike most operations here, no webcode or customer
        ''' is set on the body.
        ''' </summary>
        Public Function GetCustomerbyDomain(ByVal domain As String, ByVal pass As String) As galnetix.RequestPageHttp.returnString
            Dim inValue As galnetix.RequestPageHttp.GetCustomerbyDomainRequest = New galnetix.RequestPageHttp.GetCustomerbyDomainRequest()
            inValue.Body = New galnetix.RequestPageHttp.GetCustomerbyDomainRequestBody()
            inValue.Body.domain = domain
            inValue.Body.pass = pass
            ' Goes through the interface member so that this call and the advanced overload send
            ' identical messages.
            Dim retVal As galnetix.RequestPageHttp.GetCustomerbyDomainResponse = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).GetCustomerbyDomain(inValue)
            Return retVal.Body.GetCustomerbyDomainResult
        End Function
        
        ''' <summary>
        ''' Advanced form of the customer lookup. Its response Body carries a returnCustomer rather
        ''' than a returnString.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCustomerByWebCode(ByVal request As galnetix.RequestPageHttp.GetCustomerByWebCodeRequest) As galnetix.RequestPageHttp.GetCustomerByWebCodeResponse Implements galnetix.RequestPageHttp.RequestPageSoap.GetCustomerByWebCode
            Return MyBase.Channel.GetCustomerByWebCode(request)
        End Function
        
        ''' <summary>
        ''' Builds the request from webcode, customer and pass, and returns the returnCustomer
        ''' object from the response Body. A reply without a Body ends in a NullReferenceException
        ''' when the result is read.
        ''' </summary>
        Public Function GetCustomerByWebCode(ByVal webcode As String, ByVal customer As String, ByVal pass As String) As galnetix.RequestPageHttp.returnCustomer
            Dim inValue As galnetix.RequestPageHttp.GetCustomerByWebCodeRequest = New galnetix.RequestPageHttp.GetCustomerByWebCodeRequest()
            inValue.Body = New galnetix.RequestPageHttp.GetCustomerByWebCodeRequestBody()
            inValue.Body.webcode = webcode
            inValue.Body.customer = customer
            inValue.Body.pass = pass
            Dim retVal As galnetix.RequestPageHttp.GetCustomerByWebCodeResponse = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).GetCustomerByWebCode(inValue)
            Return retVal.Body.GetCustomerByWebCodeResult
        End Function
        
        ''' <summary>
        ''' Advanced form of the user listing, forwarded to the channel unchanged.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetAllUsersFromCustomerByWebCode(ByVal request As galnetix.RequestPageHttp.GetAllUsersFromCustomerByWebCodeRequest) As galnetix.RequestPageHttp.GetAllUsersFromCustomerByWebCodeResponse Implements galnetix.RequestPageHttp.RequestPageSoap.GetAllUsersFromCustomerByWebCode
            Return MyBase.Channel.GetAllUsersFromCustomerByWebCode(request)
        End Function
        
        ''' <summary>
        ''' Takes the same three identifying arguments as Check, but the result is a returnUserList
        ''' taken from the response Body.
        ''' </summary>
        Public Function GetAllUsersFromCustomerByWebCode(ByVal webcode As String, ByVal customer As String, ByVal pass As String) As galnetix.RequestPageHttp.returnUserList
            Dim inValue As galnetix.RequestPageHttp.GetAllUsersFromCustomerByWebCodeRequest = New galnetix.RequestPageHttp.GetAllUsersFromCustomerByWebCodeRequest()
            inValue.Body = New galnetix.RequestPageHttp.GetAllUsersFromCustomerByWebCodeRequestBody()
            inValue.Body.webcode = webcode
            inValue.Body.customer = customer
            inValue.Body.pass = pass
            Dim retVal As galnetix.RequestPageHttp.GetAllUsersFromCustomerByWebCodeResponse = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).GetAllUsersFromCustomerByWebCode(inValue)
            Return retVal.Body.GetAllUsersFromCustomerByWebCodeResult
        End Function
        
        ''' <summary>
        ''' Advanced form of the single-user detail lookup.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetUserDetailsFromCustomerByWebCode(ByVal request As galnetix.RequestPageHttp.GetUserDetailsFromCustomerByWebCodeRequest) As galnetix.RequestPageHttp.GetUserDetailsFromCustomerByWebCodeResponse Implements galnetix.RequestPageHttp.RequestPageSoap.GetUserDetailsFromCustomerByWebCode
            Return MyBase.Channel.GetUserDetailsFromCustomerByWebCode(request)
        End Function
        
        ''' <summary>
        ''' Adds userNameOrEmail to the three identifying fields. The one string is sent as given,
        ''' so the caller decides whether it holds a user name or an email address.
        ''' </summary>
        Public Function GetUserDetailsFromCustomerByWebCode(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal userNameOrEmail As String) As galnetix.RequestPageHttp.returnUserDetails
            Dim inValue As galnetix.RequestPageHttp.GetUserDetailsFromCustomerByWebCodeRequest = New galnetix.RequestPageHttp.GetUserDetailsFromCustomerByWebCodeRequest()
            inValue.Body = New galnetix.RequestPageHttp.GetUserDetailsFromCustomerByWebCodeRequestBody()
            inValue.Body.webcode = webcode
            inValue.Body.customer = customer
            inValue.Body.pass = pass
            inValue.Body.userNameOrEmail = userNameOrEmail
            Dim retVal As galnetix.RequestPageHttp.GetUserDetailsFromCustomerByWebCodeResponse = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).GetUserDetailsFromCustomerByWebCode(inValue)
            Return retVal.Body.GetUserDetailsFromCustomerByWebCodeResult
        End Function
        
        ''' <summary>
        ''' Advanced form of the full user lookup.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetUserFullFromCustomerByWebCode(ByVal request As galnetix.RequestPageHttp.GetUserFullFromCustomerByWebCodeRequest) As galnetix.RequestPageHttp.GetUserFullFromCustomerByWebCodeResponse Implements galnetix.RequestPageHttp.RequestPageSoap.GetUserFullFromCustomerByWebCode
            Return MyBase.Channel.GetUserFullFromCustomerByWebCode(request)
        End Function
        
        ''' <summary>
        ''' Sends the same four fields as GetUserDetailsFromCustomerByWebCode, but the result comes
        ''' back as a returnString instead of a returnUserDetails.
        ''' </summary>
        Public Function GetUserFullFromCustomerByWebCode(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal userNameOrEmail As String) As galnetix.RequestPageHttp.returnString
            Dim inValue As galnetix.RequestPageHttp.GetUserFullFromCustomerByWebCodeRequest = New galnetix.RequestPageHttp.GetUserFullFromCustomerByWebCodeRequest()
            inValue.Body = New galnetix.RequestPageHttp.GetUserFullFromCustomerByWebCodeRequestBody()
            inValue.Body.webcode = webcode
            inValue.Body.customer = customer
            inValue.Body.pass = pass
            inValue.Body.userNameOrEmail = userNameOrEmail
            Dim retVal As galnetix.RequestPageHttp.GetUserFullFromCustomerByWebCodeResponse = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).GetUserFullFromCustomerByWebCode(inValue)
            Return retVal.Body.GetUserFullFromCustomerByWebCodeResult
        End Function
        
        ''' <summary>
        ''' Advanced form of the extended user lookup, which has the longest request body in this
        ''' client.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCIUserFullFromCustomerByWebCode(ByVal request As galnetix.RequestPageHttp.GetCIUserFullFromCustomerByWebCodeRequest) As galnetix.RequestPageHttp.GetCIUserFullFromCustomerByWebCodeResponse Implements galnetix.RequestPageHttp.RequestPageSoap.GetCIUserFullFromCustomerByWebCode
            Return MyBase.Channel.GetCIUserFullFromCustomerByWebCode(request)
        End Function
        
        ''' <summary>
        ''' The two Boolean flags and the comma-separated property list go onto the body unchanged.
        ''' The flags are plain Booleans, so leaving them out of a call is impossible, and False is
        ''' a real value that gets sent.
        ''' </summary>
        Public Function GetCIUserFullFromCustomerByWebCode(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal userNameOrEmail As String, ByVal AdditionaPropertiesToLoadCSV As String, ByVal bthumbnailPhoto As Boolean, ByVal bjpegPhoto As Boolean) As galnetix.RequestPageHttp.returnString
            Dim inValue As galnetix.RequestPageHttp.GetCIUserFullFromCustomerByWebCodeRequest = New galnetix.RequestPageHttp.GetCIUserFullFromCustomerByWebCodeRequest()
            inValue.Body = New galnetix.RequestPageHttp.GetCIUserFullFromCustomerByWebCodeRequestBody()
            inValue.Body.webcode = webcode
            inValue.Body.customer = customer
            inValue.Body.pass = pass
            inValue.Body.userNameOrEmail = userNameOrEmail
            ' The parameter and body field both keep the spelling AdditionaPropertiesToLoadCSV,
            ' and the body field name must match the message contract for the value to reach the
            ' service.
            inValue.Body.AdditionaPropertiesToLoadCSV = AdditionaPropertiesToLoadCSV
            inValue.Body.bthumbnailPhoto = bthumbnailPhoto
            inValue.Body.bjpegPhoto = bjpegPhoto
            Dim retVal As galnetix.RequestPageHttp.GetCIUserFullFromCustomerByWebCodeResponse = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).GetCIUserFullFromCustomerByWebCode(inValue)
            Return retVal.Body.GetCIUserFullFromCustomerByWebCodeResult
        End Function
        
        ''' <summary>
        ''' Advanced form of the service state query.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetServiceState(ByVal request As galnetix.RequestPageHttp.GetServiceStateRequest) As galnetix.RequestPageHttp.GetServiceStateResponse Implements galnetix.RequestPageHttp.RequestPageSoap.GetServiceState
            Return MyBase.Channel.GetServiceState(request)
        End Function
        
        ''' <summary>
        ''' ssService picks which service the state is asked about. The value is copied onto the
        ''' body as is, and the reply comes back wrapped in a returnString.
        ''' </summary>
        Public Function GetServiceState(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal ssService As galnetix.RequestPageHttp.ServiceStates) As galnetix.RequestPageHttp.returnString
            Dim inValue As galnetix.RequestPageHttp.GetServiceStateRequest = New galnetix.RequestPageHttp.GetServiceStateRequest()
            inValue.Body = New galnetix.RequestPageHttp.GetServiceStateRequestBody()
            inValue.Body.webcode = webcode
            inValue.Body.customer = customer
            inValue.Body.pass = pass
            inValue.Body.ssService = ssService
            Dim retVal As galnetix.RequestPageHttp.GetServiceStateResponse = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).GetServiceState(inValue)
            Return retVal.Body.GetServiceStateResult
        End Function
        
        ''' <summary>
        ''' Advanced form that asks for service state together with licences.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetServiceStateAndLicences(ByVal request As galnetix.RequestPageHttp.GetServiceStateAndLicencesRequest) As galnetix.RequestPageHttp.GetServiceStateAndLicencesResponse Implements galnetix.RequestPageHttp.RequestPageSoap.GetServiceStateAndLicences
            Return MyBase.Channel.GetServiceStateAndLicences(request)
        End Function
        
        ''' <summary>
        ''' Has the same argument list as GetServiceState. The two differ only in the operation
        ''' named in the message and in the result field read from the Body.
        ''' </summary>
        Public Function GetServiceStateAndLicences(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal ssService As galnetix.RequestPageHttp.ServiceStates) As galnetix.RequestPageHttp.returnString
            Dim inValue As galnetix.RequestPageHttp.GetServiceStateAndLicencesRequest = New galnetix.RequestPageHttp.GetServiceStateAndLicencesRequest()
            inValue.Body = New galnetix.RequestPageHttp.GetServiceStateAndLicencesRequestBody()
            inValue.Body.webcode = webcode
            inValue.Body.customer = customer
            inValue.Body.pass = pass
            inValue.Body.ssService = ssService
            Dim retVal As galnetix.RequestPageHttp.GetServiceStateAndLicencesResponse = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).GetServiceStateAndLicences(inValue)
            Return retVal.Body.GetServiceStateAndLicencesResult
        End Function
        
        ''' <summary>
        ''' Advanced form of the suffixed variant of the licences query.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetServiceStateAndLicences_2019(ByVal request As galnetix.RequestPageHttp.GetServiceStateAndLicences_2019Request) As galnetix.RequestPageHttp.GetServiceStateAndLicences_2019Response Implements galnetix.RequestPageHttp.RequestPageSoap.GetServiceStateAndLicences_2019
            Return MyBase.Channel.GetServiceStateAndLicences_2019(request)
        End Function
        
        ''' <summary>
        ''' Mirrors GetServiceStateAndLicences field for field. Only the request, response and
        ''' result names differ, so the service sees it as a separate operation.
        ''' </summary>
        Public Function GetServiceStateAndLicences_2019(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal ssService As galnetix.RequestPageHttp.ServiceStates) As galnetix.RequestPageHttp.returnString
            Dim inValue As galnetix.RequestPageHttp.GetServiceStateAndLicences_2019Request = New galnetix.RequestPageHttp.GetServiceStateAndLicences_2019Request()
            inValue.Body = New galnetix.RequestPageHttp.GetServiceStateAndLicences_2019RequestBody()
            inValue.Body.webcode = webcode
            inValue.Body.customer = customer
            inValue.Body.pass = pass
            inValue.Body.ssService = ssService
            Dim retVal As galnetix.RequestPageHttp.GetServiceStateAndLicences_2019Response = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).GetServiceStateAndLicences_2019(inValue)
            Return retVal.Body.GetServiceStateAndLicences_2019Result
        End Function
        
        ''' <summary>
        ''' Advanced form of the master-user check.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CheckIfUserIsMaster(ByVal request As galnetix.RequestPageHttp.CheckIfUserIsMasterRequest) As galnetix.RequestPageHttp.CheckIfUserIsMasterResponse Implements galnetix.RequestPageHttp.RequestPageSoap.CheckIfUserIsMaster
            Return MyBase.Channel.CheckIfUserIsMaster(request)
        End Function
        
        ''' <summary>
        ''' Identifies the user by email rather than customer, and returns a returnBoolean object
        ''' rather than a bare Boolean.
        ''' </summary>
        Public Function CheckIfUserIsMaster(ByVal webcode As String, ByVal email As String, ByVal pass As String) As galnetix.RequestPageHttp.returnBoolean
            Dim inValue As galnetix.RequestPageHttp.CheckIfUserIsMasterRequest = New galnetix.RequestPageHttp.CheckIfUserIsMasterRequest()
            inValue.Body = New galnetix.RequestPageHttp.CheckIfUserIsMasterRequestBody()
            inValue.Body.webcode = webcode
            inValue.Body.email = email
            inValue.Body.pass = pass
            Dim retVal As galnetix.RequestPageHttp.CheckIfUserIsMasterResponse = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).CheckIfUserIsMaster(inValue)
            Return retVal.Body.CheckIfUserIsMasterResult
        End Function
        
        ''' <summary>
        ''' Advanced form of the suffixed master-user check.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CheckIfUserIsMaster_2019(ByVal request As galnetix.RequestPageHttp.CheckIfUserIsMaster_2019Request) As galnetix.RequestPageHttp.CheckIfUserIsMaster_2019Response Implements galnetix.RequestPageHttp.RequestPageSoap.CheckIfUserIsMaster_2019
            Return MyBase.Channel.CheckIfUserIsMaster_2019(request)
        End Function
        
        ''' <summary>
        ''' Takes the same three arguments as CheckIfUserIsMaster, but sends them as the suffixed
        ''' operation.
        ''' </summary>
        Public Function CheckIfUserIsMaster_2019(ByVal webcode As String, ByVal email As String, ByVal pass As String) As galnetix.RequestPageHttp.returnBoolean
            Dim inValue As galnetix.RequestPageHttp.CheckIfUserIsMaster_2019Request = New galnetix.RequestPageHttp.CheckIfUserIsMaster_2019Request()
            inValue.Body = New galnetix.RequestPageHttp.CheckIfUserIsMaster_2019RequestBody()
            inValue.Body.webcode = webcode
            inValue.Body.email = email
            inValue.Body.pass = pass
            Dim retVal As galnetix.RequestPageHttp.CheckIfUserIsMaster_2019Response = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).CheckIfUserIsMaster_2019(inValue)
            Return retVal.Body.CheckIfUserIsMaster_2019Result
        End Function
        
        ''' <summary>
        ''' Advanced form of the file listing.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetFilesList(ByVal request As galnetix.RequestPageHttp.GetFilesListRequest) As galnetix.RequestPageHttp.GetFilesListResponse Implements galnetix.RequestPageHttp.RequestPageSoap.GetFilesList
            Return MyBase.Channel.GetFilesList(request)
        End Function
        
        ''' <summary>
        ''' The listing comes back as a returnString, so the caller must parse the list from its
        ''' fields.
        ''' </summary>
        Public Function GetFilesList(ByVal webcode As String, ByVal customer As String, ByVal pass As String) As galnetix.RequestPageHttp.returnString
            Dim inValue As galnetix.RequestPageHttp.GetFilesListRequest = New galnetix.RequestPageHttp.GetFilesListRequest()
            inValue.Body = New galnetix.RequestPageHttp.GetFilesListRequestBody()
            inValue.Body.webcode = webcode
            inValue.Body.customer = customer
            inValue.Body.pass = pass
            Dim retVal As galnetix.RequestPageHttp.GetFilesListResponse = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).GetFilesList(inValue)
            Return retVal.Body.GetFilesListResult
        End Function
        
        ''' <summary>
        ''' Advanced form of the file download.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetFile(ByVal request As galnetix.RequestPageHttp.GetFileRequest) As galnetix.RequestPageHttp.GetFileResponse Implements galnetix.RequestPageHttp.RequestPageSoap.GetFile
            Return MyBase.Channel.GetFile(request)
        End Function
        
        ''' <summary>
        ''' DocumentName picks the file. The method returns the raw byte array from the response
        ''' Body with no wrapper object, so no state or type field comes with it.
        ''' </summary>
        Public Function GetFile(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal DocumentName As String) As Byte()
            Dim inValue As galnetix.RequestPageHttp.GetFileRequest = New galnetix.RequestPageHttp.GetFileRequest()
            inValue.Body = New galnetix.RequestPageHttp.GetFileRequestBody()
            inValue.Body.webcode = webcode
            inValue.Body.customer = customer
            inValue.Body.pass = pass
            inValue.Body.DocumentName = DocumentName
            Dim retVal As galnetix.RequestPageHttp.GetFileResponse = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).GetFile(inValue)
            ' Whatever array the serializer produced is returned as it is, and the method does no
            ' length or Nothing check.
            Return retVal.Body.GetFileResult
        End Function
        
        ''' <summary>
        ''' Advanced form of the file upload.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UploadFile(ByVal request As galnetix.RequestPageHttp.UploadFileRequest) As galnetix.RequestPageHttp.UploadFileResponse Implements galnetix.RequestPageHttp.RequestPageSoap.UploadFile
            Return MyBase.Channel.UploadFile(request)
        End Function
        
        ''' <summary>
        ''' Puts filename and the content bytes on the body and returns the service's Boolean result
        ''' directly. The whole array goes into one message, so the binding's message size limits
        ''' cap the file size.
        ''' </summary>
        Public Function UploadFile(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal filename As String, ByVal content() As Byte) As Boolean
            Dim inValue As galnetix.RequestPageHttp.UploadFileRequest = New galnetix.RequestPageHttp.UploadFileRequest()
            inValue.Body = New galnetix.RequestPageHttp.UploadFileRequestBody()
            inValue.Body.webcode = webcode
            inValue.Body.customer = customer
            inValue.Body.pass = pass
            inValue.Body.filename = filename
            inValue.Body.content = content
            Dim retVal As galnetix.RequestPageHttp.UploadFileResponse = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).UploadFile(inValue)
            Return retVal.Body.UploadFileResult
        End Function
        
        ''' <summary>
        ''' Advanced form of the upload that takes an explicit target path.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UploadAnyFile(ByVal request As galnetix.RequestPageHttp.UploadAnyFileRequest) As galnetix.RequestPageHttp.UploadAnyFileResponse Implements galnetix.RequestPageHttp.RequestPageSoap.UploadAnyFile
            Return MyBase.Channel.UploadAnyFile(request)
        End Function
        
        ''' <summary>
        ''' Extends UploadFile with sPath, sLocation and sPathRelative. The three strings reach the
        ''' service unchanged, so building any path is left to the service.
        ''' </summary>
        Public Function UploadAnyFile(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal sPath As String, ByVal sLocation As String, ByVal sPathRelative As String, ByVal filename As String, ByVal content() As Byte) As Boolean
            Dim inValue As galnetix.RequestPageHttp.UploadAnyFileRequest = New galnetix.RequestPageHttp.UploadAnyFileRequest()
            inValue.Body = New galnetix.RequestPageHttp.UploadAnyFileRequestBody()
            inValue.Body.webcode = webcode
            inValue.Body.customer = customer
            inValue.Body.pass = pass
            inValue.Body.sPath = sPath
            inValue.Body.sLocation = sLocation
            inValue.Body.sPathRelative = sPathRelative
            inValue.Body.filename = filename
            inValue.Body.content = content
            Dim retVal As galnetix.RequestPageHttp.UploadAnyFileResponse = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).UploadAnyFile(inValue)
            Return retVal.Body.UploadAnyFileResult
        End Function
        
        ''' <summary>
        ''' Advanced form, forwarded without change.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSystemsCrypted(ByVal request As galnetix.RequestPageHttp.GetSystemsCryptedRequest) As galnetix.RequestPageHttp.GetSystemsCryptedResponse Implements galnetix.RequestPageHttp.RequestPageSoap.GetSystemsCrypted
            Return MyBase.Channel.GetSystemsCrypted(request)
        End Function
        
        ''' <summary>
        ''' Differs from the other operations by sending only spath and sFile, with no webcode,
        ''' customer or pass.
        ''' </summary>
        Public Function GetSystemsCrypted(ByVal spath As String, ByVal sFile As String) As galnetix.RequestPageHttp.returnString
            Dim inValue As galnetix.RequestPageHttp.GetSystemsCryptedRequest = New galnetix.RequestPageHttp.GetSystemsCryptedRequest()
            inValue.Body = New galnetix.RequestPageHttp.GetSystemsCryptedRequestBody()
            inValue.Body.spath = spath
            inValue.Body.sFile = sFile
            Dim retVal As galnetix.RequestPageHttp.GetSystemsCryptedResponse = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).GetSystemsCrypted(inValue)
            Return retVal.Body.GetSystemsCryptedResult
        End Function
        
        ''' <summary>
        ''' Advanced form, forwarded without change.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSystemStatesCrypted(ByVal request As galnetix.RequestPageHttp.GetSystemStatesCryptedRequest) As galnetix.RequestPageHttp.GetSystemStatesCryptedResponse Implements galnetix.RequestPageHttp.RequestPageSoap.GetSystemStatesCrypted
            Return MyBase.Channel.GetSystemStatesCrypted(request)
        End Function
        
        ''' <summary>
        ''' Takes the same two arguments as GetSystemsCrypted but names a different operation and
        ''' result field.
        ''' </summary>
        Public Function GetSystemStatesCrypted(ByVal spath As String, ByVal sFile As String) As galnetix.RequestPageHttp.returnString
            Dim inValue As galnetix.RequestPageHttp.GetSystemStatesCryptedRequest = New galnetix.RequestPageHttp.GetSystemStatesCryptedRequest()
            inValue.Body = New galnetix.RequestPageHttp.GetSystemStatesCryptedRequestBody()
            inValue.Body.spath = spath
            inValue.Body.sFile = sFile
            Dim retVal As galnetix.RequestPageHttp.GetSystemStatesCryptedResponse = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).GetSystemStatesCrypted(inValue)
            Return retVal.Body.GetSystemStatesCryptedResult
        End Function
        
        ''' <summary>
        ''' Advanced form of the signature XML request.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCISignatureXML(ByVal request As galnetix.RequestPageHttp.GetCISignatureXMLRequest) As galnetix.RequestPageHttp.GetCISignatureXMLResponse Implements galnetix.RequestPageHttp.RequestPageSoap.GetCISignatureXML
            Return MyBase.Channel.GetCISignatureXML(request)
        End Function
        
        ''' <summary>
        ''' Keys the request on webcode and sEmail only.
        ''' </summary>
        Public Function GetCISignatureXML(ByVal webcode As String, ByVal sEmail As String) As galnetix.RequestPageHttp.returnString
            Dim inValue As galnetix.RequestPageHttp.GetCISignatureXMLRequest = New galnetix.RequestPageHttp.GetCISignatureXMLRequest()
            inValue.Body = New galnetix.RequestPageHttp.GetCISignatureXMLRequestBody()
            inValue.Body.webcode = webcode
            inValue.Body.sEmail = sEmail
            Dim retVal As galnetix.RequestPageHttp.GetCISignatureXMLResponse = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).GetCISignatureXML(inValue)
            Return retVal.Body.GetCISignatureXMLResult
        End Function
        
        ''' <summary>
        ''' Advanced form of the signature request.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCISignature(ByVal request As galnetix.RequestPageHttp.GetCISignatureRequest) As galnetix.RequestPageHttp.GetCISignatureResponse Implements galnetix.RequestPageHttp.RequestPageSoap.GetCISignature
            Return MyBase.Channel.GetCISignature(request)
        End Function
        
        ''' <summary>
        ''' Adds sSignature to webcode and sEmail and returns the result as a returnString.
        ''' </summary>
        Public Function GetCISignature(ByVal webcode As String, ByVal sEmail As String, ByVal sSignature As String) As galnetix.RequestPageHttp.returnString
            Dim inValue As galnetix.RequestPageHttp.GetCISignatureRequest = New galnetix.RequestPageHttp.GetCISignatureRequest()
            inValue.Body = New galnetix.RequestPageHttp.GetCISignatureRequestBody()
            inValue.Body.webcode = webcode
            inValue.Body.sEmail = sEmail
            inValue.Body.sSignature = sSignature
            Dim retVal As galnetix.RequestPageHttp.GetCISignatureResponse = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).GetCISignature(inValue)
            Return retVal.Body.GetCISignatureResult
        End Function
        
        ''' <summary>
        ''' This member's name differs from the contract operation it implements. That leaves the
        ''' name TestConnection free for the plain overload below, which has a different signature.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function RequestPageHttp_RequestPageSoap_TestConnection(ByVal request As galnetix.RequestPageHttp.TestConnectionRequest) As galnetix.RequestPageHttp.TestConnectionResponse Implements galnetix.RequestPageHttp.RequestPageSoap.TestConnection
            Return MyBase.Channel.TestConnection(request)
        End Function
        
        ''' <summary>
        ''' Sends just the webcode. It is the lightest call in the client, because it needs no
        ''' customer or pass.
        ''' </summary>
        Public Function TestConnection(ByVal webcode As String) As galnetix.RequestPageHttp.returnString
            Dim inValue As galnetix.RequestPageHttp.TestConnectionRequest = New galnetix.RequestPageHttp.TestConnectionRequest()
            inValue.Body = New galnetix.RequestPageHttp.TestConnectionRequestBody()
            inValue.Body.webcode = webcode
            ' The interface cast is the only way to reach the implementing member, because its
            ' name is not TestConnection.
            Dim retVal As galnetix.RequestPageHttp.TestConnectionResponse = CType(Me,galnetix.RequestPageHttp.RequestPageSoap).TestConnection(inValue)
            Return retVal.Body.TestConnectionResult
        End Function
    End Class
End Namespace

Namespace RequestTokenHttp
    
    ''' <summary>
    ''' Data contract for a token reply. responseType is required, then state, value, access_token
    ''' and expires_on follow in Order 1 to 4. Each setter raises PropertyChanged only when the
    ''' stored value actually changes.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="returnToken", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class returnToken
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds XML elements the contract does not know, so they can be written back out again. It
        ''' is marked NonSerialized, which keeps it out of runtime serialization under the
        ''' SerializableAttribute, while the data contract path still uses ExtensionData.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' This field alone lacks OptionalField, which matches the IsRequired data member it backs.
        ''' </summary>
        Private responseTypeField As galnetix.RequestTokenHttp.rtype
        
        ''' <summary>
        ''' OptionalField lets runtime deserialization accept a stream that lacks this field and
        ''' leave it Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private responseStateField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private responseValueField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private access_tokenField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private expires_onField As String
        
        ''' <summary>
        ''' Hidden from property grids. The data contract serializer reads and writes it through
        ''' IExtensibleDataObject.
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
        ''' With IsRequired, deserialization fails when the responseType element is missing. Having
        ''' no Order, it is written before the members numbered 1 to 4.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property responseType() As galnetix.RequestTokenHttp.rtype
            Get
                Return Me.responseTypeField
            End Get
            Set
                ' Compares the old and new values with Equals, so setting the value it already
                ' holds raises no event.
                If (Me.responseTypeField.Equals(value) <> true) Then
                    Me.responseTypeField = value
                    Me.RaisePropertyChanged("responseType")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' With EmitDefaultValue False, a Nothing state is left out of the XML rather than written
        ''' as nil, and it reads back as Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property responseState() As String
            Get
                Return Me.responseStateField
            End Get
            Set
                ' The comparison is by reference, not by text. Setting "A" over an equal but
                ' separate "A" string still raises PropertyChanged, and only the very same
                ' instance, or Nothing over Nothing, is skipped.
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
        ''' The token text travels as member 3. When it is Nothing, nothing is emitted for it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property access_token() As String
            Get
                Return Me.access_tokenField
            End Get
            Set
                If (Object.ReferenceEquals(Me.access_tokenField, value) <> true) Then
                    Me.access_tokenField = value
                    Me.RaisePropertyChanged("access_token")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' The expiry arrives as a plain string. Nothing here parses it, so callers must convert it
        ''' themselves.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property expires_on() As String
            Get
                Return Me.expires_onField
            End Get
            Set
                ' Uses the same reference test as the other string setters, so an equal string
                ' from a new reply still notifies listeners.
                If (Object.ReferenceEquals(Me.expires_onField, value) <> true) Then
                    Me.expires_onField = value
                    Me.RaisePropertyChanged("expires_on")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Hidden from designers. Each setter raises it with its own property name.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Raises PropertyChanged with the given name. RaiseEvent does nothing when no handler is
        ''' attached, so setters work without listeners.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Data contract for a string reply. It has the same responseType, state and value trio as
    ''' returnToken, but carries returnValue as member 3 instead of token fields. The
    ''' RequestPageHttp client methods return their own returnString type, not this one.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="returnString", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Public Class returnString
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Keeps unknown elements for round-tripping, and stays out of runtime serialization, as in
        ''' returnToken.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Backs the required responseType member, so it has no OptionalField.
        ''' </summary>
        Private responseTypeField As galnetix.RequestTokenHttp.rtype
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private responseStateField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private responseValueField As String
        
        ''' <summary>
        ''' The result string sits here, and Order 3 puts it last on the wire.
        ''' </summary>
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
        ''' Required: a reply without responseType fails to deserialize rather than taking a
        ''' default.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property responseType() As galnetix.RequestTokenHttp.rtype
            Get
                Return Me.responseTypeField
            End Get
            Set
                ' An unchanged value raises no event, because Equals decides the change.
                If (Me.responseTypeField.Equals(value) <> true) Then
                    Me.responseTypeField = value
                    Me.RaisePropertyChanged("responseType")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' A Nothing state is omitted on write and comes back as Nothing on read.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property responseState() As String
            Get
                Return Me.responseStateField
            End Get
            Set
                ' Reference comparison: a new but equal string still counts as a change and raises
                ' the event.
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
        ''' Order 3 places returnValue after responseValue. A Nothing value is omitted under
        ''' EmitDefaultValue False.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property returnValue() As String
            Get
                Return Me.returnValueField
            End Get
            Set
                ' Uses the same reference test as the other string members of this class.
                If (Object.ReferenceEquals(Me.returnValueField, value) <> true) Then
                    Me.returnValueField = value
                    Me.RaisePropertyChanged("returnValue")
                End If
            End Set
        End Property
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Callers outside the class cannot raise the event, since this is Protected. Derived
        ''' classes can.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Request body for a token update. Its members are public fields rather than properties,
    ''' serialized in Order 0 to 3. The strings are omitted when Nothing, but forceUpdate is always
    ''' written, because it does not set EmitDefaultValue False.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UpdaterTokenRequestBody
        
        '''<summary>
        '''The webcode.
        '''</summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public webcode As String
        
        '''<summary>
        '''The customer.
        '''</summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public customer As String
        
        '''<summary>
        '''The pass.
        '''</summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public pass As String
        
        '''<summary>
        '''The forceUpdate.
        '''</summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public forceUpdate As Boolean
        
        '''<summary>
        '''Initializes a new instance of the <see cref="UpdaterTokenRequestBody" /> class.
        '''</summary>
        Public Sub New()
            ' Leaves the three strings as Nothing and forceUpdate as False. With these defaults
            ' only the forceUpdate element would go on the wire.
            MyBase.New
        End Sub
        
        '''<summary>
        '''Initializes a new instance of the <see cref="UpdaterTokenRequestBody" /> class.
        '''</summary>
        '''<param name="webcode">The webcode.</param>
        '''<param name="customer">The customer.</param>
        '''<param name="pass">The pass.</param>
        '''<param name="forceUpdate">The forceUpdate.</param>
        Public Sub New(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal forceUpdate As Boolean)
            ' Fills all four fields in one step, which saves setting each public field by hand
            ' before sending.
            MyBase.New
            Me.webcode = webcode
            Me.customer = customer
            Me.pass = pass
            ' False is still sent, because this member keeps the default EmitDefaultValue.
            Me.forceUpdate = forceUpdate
        End Sub
    End Class
End Namespace
