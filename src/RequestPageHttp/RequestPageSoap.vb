' Declares the client-side WCF contract for a SOAP page-request service, plus two data-contract
' enums. Each operation takes a single request wrapper and returns a single response wrapper, so
' all inputs and outputs travel as members of those objects. The Action on each operation is the
' SOAP action the service dispatches on. It must match the server exactly and is independent of
' the .NET method name. Option Strict Off allows implicit narrowing conversions and late binding
' throughout this file.
Option Strict Off
Option Explicit On

Imports System
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace RequestPageHttp

    ''' <summary>
    ''' ConfigurationName is the contract name that a client endpoint entry in configuration must
    ''' reference. Renaming the interface keeps working only while this string and the configuration
    ''' stay in step.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>
    <System.ServiceModel.ServiceContract(ConfigurationName:="RequestPageHttp.RequestPageSoap")>
    Public Interface RequestPageSoap

        ''' <summary>
        ''' ReplyAction set to an asterisk means the action header on the reply is not checked
        ''' against a fixed value, so any reply to this request is accepted.
        ''' </summary>
        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/Check", ReplyAction:="*")>
        Function Check(request As CheckRequest) As CheckResponse

        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/GetCustomerbyDomain", ReplyAction:="*")>
        Function GetCustomerbyDomain(request As GetCustomerbyDomainRequest) As GetCustomerbyDomainResponse

        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/GetCustomerByWebCode", ReplyAction:="*")>
        Function GetCustomerByWebCode(request As GetCustomerByWebCodeRequest) As GetCustomerByWebCodeResponse

        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/GetAllUsersFromCustomerByWebCode", ReplyAction:="*")>
        Function GetAllUsersFromCustomerByWebCode(request As GetAllUsersFromCustomerByWebCodeRequest) As GetAllUsersFromCustomerByWebCodeResponse

        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/GetUserDetailsFromCustomerByWebCode", ReplyAction:="*")>
        Function GetUserDetailsFromCustomerByWebCode(request As GetUserDetailsFromCustomerByWebCodeRequest) As GetUserDetailsFromCustomerByWebCodeResponse

        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/GetUserFullFromCustomerByWebCode", ReplyAction:="*")>
        Function GetUserFullFromCustomerByWebCode(request As GetUserFullFromCustomerByWebCodeRequest) As GetUserFullFromCustomerByWebCodeResponse

        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/GetCIUserFullFromCustomerByWebCode", ReplyAction:="*")>
        Function GetCIUserFullFromCustomerByWebCode(request As GetCIUserFullFromCustomerByWebCodeRequest) As GetCIUserFullFromCustomerByWebCodeResponse

        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/GetServiceState", ReplyAction:="*")>
        Function GetServiceState(request As GetServiceStateRequest) As GetServiceStateResponse

        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/GetServiceStateAndLicences", ReplyAction:="*")>
        Function GetServiceStateAndLicences(request As GetServiceStateAndLicencesRequest) As GetServiceStateAndLicencesResponse

        ''' <summary>
        ''' The suffixed operation is a distinct operation with its own action string, not an
        ''' overload of GetServiceStateAndLicences. Callers pick one explicitly, and each maps to
        ''' its own request and response types.
        ''' </summary>
        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/GetServiceStateAndLicences_2019", ReplyAction:="*")>
        Function GetServiceStateAndLicences_2019(request As GetServiceStateAndLicences_2019Request) As GetServiceStateAndLicences_2019Response

        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/CheckIfUserIsMaster", ReplyAction:="*")>
        Function CheckIfUserIsMaster(request As CheckIfUserIsMasterRequest) As CheckIfUserIsMasterResponse

        ''' <summary>
        ''' CheckIfUserIsMaster_2019 and CheckIfUserIsMaster are likewise dispatched separately by
        ''' their action strings.
        ''' </summary>
        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/CheckIfUserIsMaster_2019", ReplyAction:="*")>
        Function CheckIfUserIsMaster_2019(request As CheckIfUserIsMaster_2019Request) As CheckIfUserIsMaster_2019Response

        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/GetFilesList", ReplyAction:="*")>
        Function GetFilesList(request As GetFilesListRequest) As GetFilesListResponse

        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/GetFile", ReplyAction:="*")>
        Function GetFile(request As GetFileRequest) As GetFileResponse

        ''' <summary>
        ''' UploadFile and UploadAnyFile are dispatched by different actions. A caller choosing
        ''' between them reaches different server operations even though both signatures have the
        ''' same shape.
        ''' </summary>
        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/UploadFile", ReplyAction:="*")>
        Function UploadFile(request As UploadFileRequest) As UploadFileResponse

        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/UploadAnyFile", ReplyAction:="*")>
        Function UploadAnyFile(request As UploadAnyFileRequest) As UploadAnyFileResponse

        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/GetSystemsCrypted", ReplyAction:="*")>
        Function GetSystemsCrypted(request As GetSystemsCryptedRequest) As GetSystemsCryptedResponse

        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/GetSystemStatesCrypted", ReplyAction:="*")>
        Function GetSystemStatesCrypted(request As GetSystemStatesCryptedRequest) As GetSystemStatesCryptedResponse

        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/GetCISignatureXML", ReplyAction:="*")>
        Function GetCISignatureXML(request As GetCISignatureXMLRequest) As GetCISignatureXMLResponse

        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/GetCISignature", ReplyAction:="*")>
        Function GetCISignature(request As GetCISignatureRequest) As GetCISignatureResponse

        <System.ServiceModel.OperationContract(Action:="http://tempuri.org/TestConnection", ReplyAction:="*")>
        Function TestConnection(request As TestConnectionRequest) As TestConnectionResponse
    End Interface

    ''' <summary>
    ''' The Name and Namespace in the data contract must equal the server's schema names. The .NET
    ''' enum name could change without affecting the wire as long as these stay.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/", Name:="ServiceStates")>
    Public Enum ServiceStates

        ''' <summary>
        ''' Members have no explicit values, so they take 0 to 6 in declaration order. EnumMember
        ''' without a Value serializes the member name, so renaming a member breaks exchange with
        ''' the server, while reordering changes only the integer seen in code.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>
        stCloudPortalServiceState

        <System.Runtime.Serialization.EnumMemberAttribute()>
        stMainServiceState

        <System.Runtime.Serialization.EnumMemberAttribute()>
        stCampaignServiceState

        <System.Runtime.Serialization.EnumMemberAttribute()>
        stOofLiteServiceState

        <System.Runtime.Serialization.EnumMemberAttribute()>
        stOutOfOfficeServiceState

        <System.Runtime.Serialization.EnumMemberAttribute()>
        stArchiveServiceState

        <System.Runtime.Serialization.EnumMemberAttribute()>
        stCiSignServiceState
    End Enum

    ''' <summary>
    ''' This rtype has the same contract name and namespace as RequestTokenHttp.rtype but is a
    ''' separate .NET type. A value from one must be converted, for example by name, before it can
    ''' be used with the other.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/", Name:="rtype")>
    Public Enum rtype

        <System.Runtime.Serialization.EnumMemberAttribute()>
        rtBoolean

        <System.Runtime.Serialization.EnumMemberAttribute()>
        rtString

        <System.Runtime.Serialization.EnumMemberAttribute()>
        rtToken

        <System.Runtime.Serialization.EnumMemberAttribute()>
        rtCustomer

        <System.Runtime.Serialization.EnumMemberAttribute()>
        rtUser

        <System.Runtime.Serialization.EnumMemberAttribute()>
        rtUserList

        <System.Runtime.Serialization.EnumMemberAttribute()>
        rtCIUser
    End Enum

End Namespace
