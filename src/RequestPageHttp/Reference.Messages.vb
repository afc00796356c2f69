Imports System.Runtime.Serialization
Imports System.ServiceModel

' Message contracts of the RequestPageSoap operations (svcutil pattern of RequestTokenHttp.vb:
' unwrapped request/response messages whose single body member carries the operation element in
' http://tempuri.org/). Request bodies that Reference.2.vb / Reference.3.vb already hold are not
' repeated here.

Namespace RequestPageHttp

    <CollectionDataContract(Name:="ArrayOfReturnUser", [Namespace]:="http://tempuri.org/", ItemName:="returnUser")>
    Public Class ArrayOfReturnUser
        Inherits List(Of returnUser)
    End Class

    ' Check
    <MessageContract(IsWrapped:=False)>
    Public Class CheckRequest
        <MessageBodyMember(Name:="Check", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As CheckRequestBody
        ''' <summary>
        ''' Leaves Body as Nothing until it is assigned.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Body is a class, so the message keeps a reference to the given CheckRequestBody, and
        ''' later changes to that object show up in this message.
        ''' </summary>
        Public Sub New(ByVal Body As CheckRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The namespace applies to the child elements of Check as well. Their Order values 0, 1 and 2
    ''' fix the element sequence as webcode, customer, pass. DataContractSerializer expects that
    ''' sequence when reading, so an element that arrives out of order is not matched to its field.
    ''' </summary>
    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class CheckRequestBody
        ''' <summary>
        ''' EmitDefaultValue False drops the element when the field is Nothing. For example, webcode
        ''' "W1", customer Nothing and pass "p" yield only webcode and pass inside Check. An empty
        ''' string is not the default value, so customer "" is still written as an empty customer
        ''' element.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public webcode As String
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public customer As String
        ''' <summary>
        ''' pass holds the highest Order, so it is always the last child. A member added later needs
        ''' Order 3 or higher to leave the existing layout unchanged.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=2)>
        Public pass As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The parameters follow the same order as the serialized elements, so New(webcode,
        ''' customer, pass) reads like the wire layout.
        ''' </summary>
        Public Sub New(ByVal webcode As String, ByVal customer As String, ByVal pass As String)
            Me.webcode = webcode
            Me.customer = customer
            Me.pass = pass
        End Sub
    End Class

    ''' <summary>
    ''' Reading a reply works the other way round: the SOAP body element CheckResponse is
    ''' deserialized into the single Body member, with no wrapper element around it.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class CheckResponse
        <MessageBodyMember(Name:="CheckResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As CheckResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As CheckResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class CheckResponseBody
        ''' <summary>
        ''' If the reply has no CheckResult element, the field stays Nothing after deserialization,
        ''' because the member is optional. Callers therefore have to test for Nothing before they
        ''' use the returnString.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public CheckResult As returnString
        Public Sub New()
        End Sub
        Public Sub New(ByVal CheckResult As returnString)
            Me.CheckResult = CheckResult
        End Sub
    End Class

    ' GetCustomerbyDomain
    <MessageContract(IsWrapped:=False)>
    Public Class GetCustomerbyDomainRequest
        ''' <summary>
        ''' The element name spells "by" in lower case, while GetCustomerByWebCode below uses upper
        ''' case. XML names are case-sensitive, so each spelling has to stay exactly as written for
        ''' its element to be recognised.
        ''' </summary>
        <MessageBodyMember(Name:="GetCustomerbyDomain", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetCustomerbyDomainRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetCustomerbyDomainRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' This body has two members instead of three: domain at Order 0 and pass at Order 1. It
    ''' carries no webcode and no customer element.
    ''' </summary>
    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetCustomerbyDomainRequestBody
        ''' <summary>
        ''' With domain Nothing, only pass is written inside GetCustomerbyDomain.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public domain As String
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public pass As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Assigns both fields as given, so Nothing arguments turn into omitted elements.
        ''' </summary>
        Public Sub New(ByVal domain As String, ByVal pass As String)
            Me.domain = domain
            Me.pass = pass
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class GetCustomerbyDomainResponse
        ''' <summary>
        ''' The reply element is GetCustomerbyDomainResponse, which also has the lower-case "by".
        ''' </summary>
        <MessageBodyMember(Name:="GetCustomerbyDomainResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetCustomerbyDomainResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetCustomerbyDomainResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetCustomerbyDomainResponseBody
        ''' <summary>
        ''' The result is a returnString. Like the other results with EmitDefaultValue False, a
        ''' missing element leaves it Nothing.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public GetCustomerbyDomainResult As returnString
        Public Sub New()
        End Sub
        Public Sub New(ByVal GetCustomerbyDomainResult As returnString)
            Me.GetCustomerbyDomainResult = GetCustomerbyDomainResult
        End Sub
    End Class

    ' GetCustomerByWebCode
    <MessageContract(IsWrapped:=False)>
    Public Class GetCustomerByWebCodeRequest
        ''' <summary>
        ''' GetCustomerByWebCode is a separate body element from GetCustomerbyDomain even though the
        ''' names differ only in one letter's case and in the parameters used.
        ''' </summary>
        <MessageBodyMember(Name:="GetCustomerByWebCode", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetCustomerByWebCodeRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetCustomerByWebCodeRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The layout is the same as CheckRequestBody: webcode, customer, pass at Orders 0 to 2.
    ''' Because the enclosing body element differs, the two bodies are not interchangeable on the
    ''' wire.
    ''' </summary>
    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetCustomerByWebCodeRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public webcode As String
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public customer As String
        <DataMember(EmitDefaultValue:=False, Order:=2)>
        Public pass As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Parameter order matches Order 0, 1, 2.
        ''' </summary>
        Public Sub New(ByVal webcode As String, ByVal customer As String, ByVal pass As String)
            Me.webcode = webcode
            Me.customer = customer
            Me.pass = pass
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class GetCustomerByWebCodeResponse
        <MessageBodyMember(Name:="GetCustomerByWebCodeResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetCustomerByWebCodeResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetCustomerByWebCodeResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetCustomerByWebCodeResponseBody
        ''' <summary>
        ''' This result is a returnCustomer rather than the returnString most operations in this
        ''' namespace carry, so code reading it deals with a different shape.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public GetCustomerByWebCodeResult As returnCustomer
        Public Sub New()
        End Sub
        Public Sub New(ByVal GetCustomerByWebCodeResult As returnCustomer)
            Me.GetCustomerByWebCodeResult = GetCustomerByWebCodeResult
        End Sub
    End Class

    ' GetAllUsersFromCustomerByWebCode
    <MessageContract(IsWrapped:=False)>
    Public Class GetAllUsersFromCustomerByWebCodeRequest
        ''' <summary>
        ''' The body element is GetAllUsersFromCustomerByWebCode. Its request body is laid out like
        ''' the other webcode, customer, pass bodies.
        ''' </summary>
        <MessageBodyMember(Name:="GetAllUsersFromCustomerByWebCode", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetAllUsersFromCustomerByWebCodeRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetAllUsersFromCustomerByWebCodeRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Order 0, 1, 2 again gives the sequence webcode, customer, pass. Any field left as Nothing is
    ''' left out of the body.
    ''' </summary>
    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetAllUsersFromCustomerByWebCodeRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public webcode As String
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public customer As String
        <DataMember(EmitDefaultValue:=False, Order:=2)>
        Public pass As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Parameters and elements share the same order.
        ''' </summary>
        Public Sub New(ByVal webcode As String, ByVal customer As String, ByVal pass As String)
            Me.webcode = webcode
            Me.customer = customer
            Me.pass = pass
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class GetAllUsersFromCustomerByWebCodeResponse
        ''' <summary>
        ''' The reply element GetAllUsersFromCustomerByWebCodeResponse is read into the single Body
        ''' member.
        ''' </summary>
        <MessageBodyMember(Name:="GetAllUsersFromCustomerByWebCodeResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetAllUsersFromCustomerByWebCodeResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetAllUsersFromCustomerByWebCodeResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetAllUsersFromCustomerByWebCodeResponseBody
        ''' <summary>
        ''' The result is a returnUserList. A reply without this element leaves the field Nothing
        ''' rather than an empty list.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public GetAllUsersFromCustomerByWebCodeResult As returnUserList
        Public Sub New()
        End Sub
        Public Sub New(ByVal GetAllUsersFromCustomerByWebCodeResult As returnUserList)
            Me.GetAllUsersFromCustomerByWebCodeResult = GetAllUsersFromCustomerByWebCodeResult
        End Sub
    End Class

    ' GetUserDetailsFromCustomerByWebCode
    <MessageContract(IsWrapped:=False)>
    Public Class GetUserDetailsFromCustomerByWebCodeRequest
        ''' <summary>
        ''' The body element name is GetUserDetailsFromCustomerByWebCode. The type of Body sets
        ''' which child elements appear inside it.
        ''' </summary>
        <MessageBodyMember(Name:="GetUserDetailsFromCustomerByWebCode", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetUserDetailsFromCustomerByWebCodeRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetUserDetailsFromCustomerByWebCodeRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class GetUserDetailsFromCustomerByWebCodeResponse
        ''' <summary>
        ''' The reply element is GetUserDetailsFromCustomerByWebCodeResponse.
        ''' </summary>
        <MessageBodyMember(Name:="GetUserDetailsFromCustomerByWebCodeResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetUserDetailsFromCustomerByWebCodeResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetUserDetailsFromCustomerByWebCodeResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetUserDetailsFromCustomerByWebCodeResponseBody
        ''' <summary>
        ''' The result type here is returnUserDetails, distinct from the returnUserList of the
        ''' all-users reply.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public GetUserDetailsFromCustomerByWebCodeResult As returnUserDetails
        Public Sub New()
        End Sub
        Public Sub New(ByVal GetUserDetailsFromCustomerByWebCodeResult As returnUserDetails)
            Me.GetUserDetailsFromCustomerByWebCodeResult = GetUserDetailsFromCustomerByWebCodeResult
        End Sub
    End Class

    ' GetUserFullFromCustomerByWebCode
    <MessageContract(IsWrapped:=False)>
    Public Class GetUserFullFromCustomerByWebCodeRequest
        ''' <summary>
        ''' The body element is named GetUserFullFromCustomerByWebCode.
        ''' </summary>
        <MessageBodyMember(Name:="GetUserFullFromCustomerByWebCode", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetUserFullFromCustomerByWebCodeRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetUserFullFromCustomerByWebCodeRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class GetUserFullFromCustomerByWebCodeResponse
        ''' <summary>
        ''' The reply element GetUserFullFromCustomerByWebCodeResponse is deserialized into Body
        ''' with no extra wrapper.
        ''' </summary>
        <MessageBodyMember(Name:="GetUserFullFromCustomerByWebCodeResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetUserFullFromCustomerByWebCodeResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetUserFullFromCustomerByWebCodeResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetUserFullFromCustomerByWebCodeResponseBody
        ''' <summary>
        ''' The result comes back as a returnString and is Nothing when the element is absent.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public GetUserFullFromCustomerByWebCodeResult As returnString
        Public Sub New()
        End Sub
        Public Sub New(ByVal GetUserFullFromCustomerByWebCodeResult As returnString)
            Me.GetUserFullFromCustomerByWebCodeResult = GetUserFullFromCustomerByWebCodeResult
        End Sub
    End Class

    ' GetCIUserFullFromCustomerByWebCode
    <MessageContract(IsWrapped:=False)>
    Public Class GetCIUserFullFromCustomerByWebCodeRequest
        ''' <summary>
        ''' The name starts with GetCI and is a separate element from
        ''' GetUserFullFromCustomerByWebCode, so the two operations can't share message classes.
        ''' </summary>
        <MessageBodyMember(Name:="GetCIUserFullFromCustomerByWebCode", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetCIUserFullFromCustomerByWebCodeRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetCIUserFullFromCustomerByWebCodeRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class GetCIUserFullFromCustomerByWebCodeResponse
        ''' <summary>
        ''' The reply element is GetCIUserFullFromCustomerByWebCodeResponse.
        ''' </summary>
        <MessageBodyMember(Name:="GetCIUserFullFromCustomerByWebCodeResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetCIUserFullFromCustomerByWebCodeResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetCIUserFullFromCustomerByWebCodeResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetCIUserFullFromCustomerByWebCodeResponseBody
        ''' <summary>
        ''' The result is a returnString, omitted on writing and left Nothing on reading when there
        ''' is no value.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public GetCIUserFullFromCustomerByWebCodeResult As returnString
        Public Sub New()
        End Sub
        Public Sub New(ByVal GetCIUserFullFromCustomerByWebCodeResult As returnString)
            Me.GetCIUserFullFromCustomerByWebCodeResult = GetCIUserFullFromCustomerByWebCodeResult
        End Sub
    End Class

    ' GetServiceState
    <MessageContract(IsWrapped:=False)>
    Public Class GetServiceStateRequest
        ''' <summary>
        ''' The body element is named GetServiceState.
        ''' </summary>
        <MessageBodyMember(Name:="GetServiceState", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetServiceStateRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetServiceStateRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class GetServiceStateResponse
        ''' <summary>
        ''' The reply element GetServiceStateResponse maps onto Body.
        ''' </summary>
        <MessageBodyMember(Name:="GetServiceStateResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetServiceStateResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetServiceStateResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetServiceStateResponseBody
        ''' <summary>
        ''' The result is a returnString. Check it for Nothing before use.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public GetServiceStateResult As returnString
        Public Sub New()
        End Sub
        Public Sub New(ByVal GetServiceStateResult As returnString)
            Me.GetServiceStateResult = GetServiceStateResult
        End Sub
    End Class

    ' GetServiceStateAndLicences
    <MessageContract(IsWrapped:=False)>
    Public Class GetServiceStateAndLicencesRequest
        ''' <summary>
        ''' The body element is GetServiceStateAndLicences. It is separate from GetServiceState and
        ''' from the _2019 element further down.
        ''' </summary>
        <MessageBodyMember(Name:="GetServiceStateAndLicences", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetServiceStateAndLicencesRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetServiceStateAndLicencesRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class GetServiceStateAndLicencesResponse
        ''' <summary>
        ''' The reply element is GetServiceStateAndLicencesResponse.
        ''' </summary>
        <MessageBodyMember(Name:="GetServiceStateAndLicencesResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetServiceStateAndLicencesResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetServiceStateAndLicencesResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetServiceStateAndLicencesResponseBody
        ''' <summary>
        ''' The result is a returnString and stays Nothing if the reply omits it.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public GetServiceStateAndLicencesResult As returnString
        Public Sub New()
        End Sub
        Public Sub New(ByVal GetServiceStateAndLicencesResult As returnString)
            Me.GetServiceStateAndLicencesResult = GetServiceStateAndLicencesResult
        End Sub
    End Class

    ' GetServiceStateAndLicences_2019
    <MessageContract(IsWrapped:=False)>
    Public Class GetServiceStateAndLicences_2019Request
        ''' <summary>
        ''' The _2019 suffix is part of the element name. A reply of GetServiceStateAndLicences
        ''' can't be read through these classes, because its body element name differs.
        ''' </summary>
        <MessageBodyMember(Name:="GetServiceStateAndLicences_2019", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetServiceStateAndLicences_2019RequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetServiceStateAndLicences_2019RequestBody)
            Me.Body = Body
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class GetServiceStateAndLicences_2019Response
        ''' <summary>
        ''' The reply element carries the same _2019 suffix plus Response.
        ''' </summary>
        <MessageBodyMember(Name:="GetServiceStateAndLicences_2019Response", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetServiceStateAndLicences_2019ResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetServiceStateAndLicences_2019ResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetServiceStateAndLicences_2019ResponseBody
        ''' <summary>
        ''' This result is a returnString as well, Nothing when absent.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public GetServiceStateAndLicences_2019Result As returnString
        Public Sub New()
        End Sub
        Public Sub New(ByVal GetServiceStateAndLicences_2019Result As returnString)
            Me.GetServiceStateAndLicences_2019Result = GetServiceStateAndLicences_2019Result
        End Sub
    End Class

    ' CheckIfUserIsMaster
    <MessageContract(IsWrapped:=False)>
    Public Class CheckIfUserIsMasterRequest
        ''' <summary>
        ''' The body element is named CheckIfUserIsMaster.
        ''' </summary>
        <MessageBodyMember(Name:="CheckIfUserIsMaster", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As CheckIfUserIsMasterRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As CheckIfUserIsMasterRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The second member here is email, not customer, so the sequence is webcode, email, pass. The
    ''' layout differs from the customer-based bodies even though it also has three strings.
    ''' </summary>
    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class CheckIfUserIsMasterRequestBody
        ''' <summary>
        ''' With EmitDefaultValue False, webcode Nothing leaves only email and pass inside the body.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public webcode As String
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public email As String
        <DataMember(EmitDefaultValue:=False, Order:=2)>
        Public pass As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Parameters follow Orders 0, 1, 2: webcode, email, pass.
        ''' </summary>
        Public Sub New(ByVal webcode As String, ByVal email As String, ByVal pass As String)
            Me.webcode = webcode
            Me.email = email
            Me.pass = pass
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class CheckIfUserIsMasterResponse
        ''' <summary>
        ''' The reply element CheckIfUserIsMasterResponse is read into Body.
        ''' </summary>
        <MessageBodyMember(Name:="CheckIfUserIsMasterResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As CheckIfUserIsMasterResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As CheckIfUserIsMasterResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class CheckIfUserIsMasterResponseBody
        ''' <summary>
        ''' The result is a returnBoolean, not a plain Boolean. Because it is a reference type, an
        ''' absent element leaves Nothing instead of False.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public CheckIfUserIsMasterResult As returnBoolean
        Public Sub New()
        End Sub
        Public Sub New(ByVal CheckIfUserIsMasterResult As returnBoolean)
            Me.CheckIfUserIsMasterResult = CheckIfUserIsMasterResult
        End Sub
    End Class

    ' CheckIfUserIsMaster_2019
    <MessageContract(IsWrapped:=False)>
    Public Class CheckIfUserIsMaster_2019Request
        ''' <summary>
        ''' The _2019 variant uses its own body element name and so needs its own message classes.
        ''' </summary>
        <MessageBodyMember(Name:="CheckIfUserIsMaster_2019", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As CheckIfUserIsMaster_2019RequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As CheckIfUserIsMaster_2019RequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The members match CheckIfUserIsMasterRequestBody (webcode, email, pass at Orders 0 to 2).
    ''' Only the enclosing element name tells the two requests apart.
    ''' </summary>
    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class CheckIfUserIsMaster_2019RequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public webcode As String
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public email As String
        <DataMember(EmitDefaultValue:=False, Order:=2)>
        Public pass As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Same parameter order as the serialized elements.
        ''' </summary>
        Public Sub New(ByVal webcode As String, ByVal email As String, ByVal pass As String)
            Me.webcode = webcode
            Me.email = email
            Me.pass = pass
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class CheckIfUserIsMaster_2019Response
        ''' <summary>
        ''' The reply element is CheckIfUserIsMaster_2019Response.
        ''' </summary>
        <MessageBodyMember(Name:="CheckIfUserIsMaster_2019Response", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As CheckIfUserIsMaster_2019ResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As CheckIfUserIsMaster_2019ResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class CheckIfUserIsMaster_2019ResponseBody
        ''' <summary>
        ''' The returnBoolean result is Nothing when the reply leaves it out.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public CheckIfUserIsMaster_2019Result As returnBoolean
        Public Sub New()
        End Sub
        Public Sub New(ByVal CheckIfUserIsMaster_2019Result As returnBoolean)
            Me.CheckIfUserIsMaster_2019Result = CheckIfUserIsMaster_2019Result
        End Sub
    End Class

    ' GetFilesList
    <MessageContract(IsWrapped:=False)>
    Public Class GetFilesListRequest
        ''' <summary>
        ''' The body element is named GetFilesList.
        ''' </summary>
        <MessageBodyMember(Name:="GetFilesList", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetFilesListRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetFilesListRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The sequence is webcode, customer, pass, the same as the other customer-based requests.
    ''' </summary>
    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetFilesListRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public webcode As String
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public customer As String
        <DataMember(EmitDefaultValue:=False, Order:=2)>
        Public pass As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Fields are assigned as given, and Nothing values become omitted elements.
        ''' </summary>
        Public Sub New(ByVal webcode As String, ByVal customer As String, ByVal pass As String)
            Me.webcode = webcode
            Me.customer = customer
            Me.pass = pass
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class GetFilesListResponse
        ''' <summary>
        ''' The reply element GetFilesListResponse maps onto Body.
        ''' </summary>
        <MessageBodyMember(Name:="GetFilesListResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetFilesListResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetFilesListResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetFilesListResponseBody
        ''' <summary>
        ''' The result is a returnString rather than an array, so any list has to be taken from
        ''' inside that object.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public GetFilesListResult As returnString
        Public Sub New()
        End Sub
        Public Sub New(ByVal GetFilesListResult As returnString)
            Me.GetFilesListResult = GetFilesListResult
        End Sub
    End Class

    ' GetFile
    <MessageContract(IsWrapped:=False)>
    Public Class GetFileRequest
        ''' <summary>
        ''' The body element is named GetFile.
        ''' </summary>
        <MessageBodyMember(Name:="GetFile", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetFileRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetFileRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class GetFileResponse
        ''' <summary>
        ''' The reply element is GetFileResponse.
        ''' </summary>
        <MessageBodyMember(Name:="GetFileResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetFileResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetFileResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetFileResponseBody
        ''' <summary>
        ''' A Byte array is written by DataContractSerializer as base64 text inside one element.
        ''' When the field is Nothing, EmitDefaultValue False drops that element, and a reply
        ''' without it leaves the field Nothing.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public GetFileResult() As Byte
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The array is stored by reference, so later changes to it show up in this body.
        ''' </summary>
        Public Sub New(ByVal GetFileResult() As Byte)
            Me.GetFileResult = GetFileResult
        End Sub
    End Class

    ' UploadFile
    <MessageContract(IsWrapped:=False)>
    Public Class UploadFileRequest
        ''' <summary>
        ''' The body element is named UploadFile.
        ''' </summary>
        <MessageBodyMember(Name:="UploadFile", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As UploadFileRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UploadFileRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class UploadFileResponse
        ''' <summary>
        ''' The reply element UploadFileResponse is read into Body.
        ''' </summary>
        <MessageBodyMember(Name:="UploadFileResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As UploadFileResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UploadFileResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class UploadFileResponseBody
        ''' <summary>
        ''' EmitDefaultValue is not set to False here, so the Boolean is always written. A False
        ''' result goes out as an UploadFileResult element containing false instead of being
        ''' omitted.
        ''' </summary>
        <DataMember(Order:=0)>
        Public UploadFileResult As Boolean
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Takes a plain Boolean, so there is no Nothing case for this result.
        ''' </summary>
        Public Sub New(ByVal UploadFileResult As Boolean)
            Me.UploadFileResult = UploadFileResult
        End Sub
    End Class

    ' UploadAnyFile
    <MessageContract(IsWrapped:=False)>
    Public Class UploadAnyFileRequest
        ''' <summary>
        ''' The body element is named UploadAnyFile.
        ''' </summary>
        <MessageBodyMember(Name:="UploadAnyFile", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As UploadAnyFileRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UploadAnyFileRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class UploadAnyFileResponse
        ''' <summary>
        ''' The reply element is UploadAnyFileResponse.
        ''' </summary>
        <MessageBodyMember(Name:="UploadAnyFileResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As UploadAnyFileResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UploadAnyFileResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class UploadAnyFileResponseBody
        ''' <summary>
        ''' As with UploadFileResult, both True and False are written, because EmitDefaultValue
        ''' keeps its default of True for this member.
        ''' </summary>
        <DataMember(Order:=0)>
        Public UploadAnyFileResult As Boolean
        Public Sub New()
        End Sub
        Public Sub New(ByVal UploadAnyFileResult As Boolean)
            Me.UploadAnyFileResult = UploadAnyFileResult
        End Sub
    End Class

    ' GetSystemsCrypted
    <MessageContract(IsWrapped:=False)>
    Public Class GetSystemsCryptedRequest
        ''' <summary>
        ''' The body element is named GetSystemsCrypted.
        ''' </summary>
        <MessageBodyMember(Name:="GetSystemsCrypted", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetSystemsCryptedRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetSystemsCryptedRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' This body carries only two strings, spath at Order 0 and sFile at Order 1, and no webcode or
    ''' pass member.
    ''' </summary>
    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetSystemsCryptedRequestBody
        ''' <summary>
        ''' If spath is Nothing, only sFile is written inside GetSystemsCrypted.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public spath As String
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public sFile As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The parameter order matches spath then sFile on the wire.
        ''' </summary>
        Public Sub New(ByVal spath As String, ByVal sFile As String)
            Me.spath = spath
            Me.sFile = sFile
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class GetSystemsCryptedResponse
        ''' <summary>
        ''' The reply element GetSystemsCryptedResponse maps onto Body.
        ''' </summary>
        <MessageBodyMember(Name:="GetSystemsCryptedResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetSystemsCryptedResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetSystemsCryptedResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetSystemsCryptedResponseBody
        ''' <summary>
        ''' The result is a returnString and is Nothing when the element is missing.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public GetSystemsCryptedResult As returnString
        Public Sub New()
        End Sub
        Public Sub New(ByVal GetSystemsCryptedResult As returnString)
            Me.GetSystemsCryptedResult = GetSystemsCryptedResult
        End Sub
    End Class

    ' GetSystemStatesCrypted
    <MessageContract(IsWrapped:=False)>
    Public Class GetSystemStatesCryptedRequest
        ''' <summary>
        ''' GetSystemStatesCrypted differs from GetSystemsCrypted only in its element name, which is
        ''' enough to keep the two operations apart.
        ''' </summary>
        <MessageBodyMember(Name:="GetSystemStatesCrypted", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetSystemStatesCryptedRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetSystemStatesCryptedRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The layout is the same as GetSystemsCryptedRequestBody: spath then sFile.
    ''' </summary>
    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetSystemStatesCryptedRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public spath As String
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public sFile As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Same parameter order as the element order.
        ''' </summary>
        Public Sub New(ByVal spath As String, ByVal sFile As String)
            Me.spath = spath
            Me.sFile = sFile
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class GetSystemStatesCryptedResponse
        ''' <summary>
        ''' The reply element is GetSystemStatesCryptedResponse.
        ''' </summary>
        <MessageBodyMember(Name:="GetSystemStatesCryptedResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetSystemStatesCryptedResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetSystemStatesCryptedResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetSystemStatesCryptedResponseBody
        ''' <summary>
        ''' The result is a returnString, Nothing when absent.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public GetSystemStatesCryptedResult As returnString
        Public Sub New()
        End Sub
        Public Sub New(ByVal GetSystemStatesCryptedResult As returnString)
            Me.GetSystemStatesCryptedResult = GetSystemStatesCryptedResult
        End Sub
    End Class

    ' GetCISignatureXML
    <MessageContract(IsWrapped:=False)>
    Public Class GetCISignatureXMLRequest
        ''' <summary>
        ''' The body element is named GetCISignatureXML.
        ''' </summary>
        <MessageBodyMember(Name:="GetCISignatureXML", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetCISignatureXMLRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetCISignatureXMLRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Two members in the order webcode, sEmail. The email member is named sEmail here, unlike the
    ''' email member of the CheckIfUserIsMaster bodies, and XML names have to match exactly.
    ''' </summary>
    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetCISignatureXMLRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public webcode As String
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public sEmail As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Parameters follow Order 0 then 1.
        ''' </summary>
        Public Sub New(ByVal webcode As String, ByVal sEmail As String)
            Me.webcode = webcode
            Me.sEmail = sEmail
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class GetCISignatureXMLResponse
        ''' <summary>
        ''' The reply element GetCISignatureXMLResponse is read into Body.
        ''' </summary>
        <MessageBodyMember(Name:="GetCISignatureXMLResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetCISignatureXMLResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetCISignatureXMLResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetCISignatureXMLResponseBody
        ''' <summary>
        ''' The result is a returnString and stays Nothing when the reply omits it.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public GetCISignatureXMLResult As returnString
        Public Sub New()
        End Sub
        Public Sub New(ByVal GetCISignatureXMLResult As returnString)
            Me.GetCISignatureXMLResult = GetCISignatureXMLResult
        End Sub
    End Class

    ' GetCISignature
    <MessageContract(IsWrapped:=False)>
    Public Class GetCISignatureRequest
        ''' <summary>
        ''' The body element is GetCISignature, without the XML suffix, so it is a different element
        ''' from GetCISignatureXML.
        ''' </summary>
        <MessageBodyMember(Name:="GetCISignature", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetCISignatureRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetCISignatureRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' This request adds sSignature at Order 2 after webcode and sEmail. It is the only body here
    ''' with three members that has neither customer nor pass.
    ''' </summary>
    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetCISignatureRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public webcode As String
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public sEmail As String
        ''' <summary>
        ''' With sSignature Nothing, the request carries only webcode and sEmail and looks like a
        ''' GetCISignatureXML body apart from its element name.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=2)>
        Public sSignature As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Parameter order is webcode, sEmail, sSignature, matching the Order values.
        ''' </summary>
        Public Sub New(ByVal webcode As String, ByVal sEmail As String, ByVal sSignature As String)
            Me.webcode = webcode
            Me.sEmail = sEmail
            Me.sSignature = sSignature
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class GetCISignatureResponse
        ''' <summary>
        ''' The reply element is GetCISignatureResponse.
        ''' </summary>
        <MessageBodyMember(Name:="GetCISignatureResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As GetCISignatureResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As GetCISignatureResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class GetCISignatureResponseBody
        ''' <summary>
        ''' The result is a returnString, Nothing when absent.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public GetCISignatureResult As returnString
        Public Sub New()
        End Sub
        Public Sub New(ByVal GetCISignatureResult As returnString)
            Me.GetCISignatureResult = GetCISignatureResult
        End Sub
    End Class

    ' TestConnection
    <MessageContract(IsWrapped:=False)>
    Public Class TestConnectionRequest
        ''' <summary>
        ''' The body element is named TestConnection.
        ''' </summary>
        <MessageBodyMember(Name:="TestConnection", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As TestConnectionRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As TestConnectionRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' This body has a single member, webcode. If webcode is Nothing, the TestConnection element is
    ''' written with no children.
    ''' </summary>
    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class TestConnectionRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public webcode As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Sets the one field this body carries.
        ''' </summary>
        Public Sub New(ByVal webcode As String)
            Me.webcode = webcode
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class TestConnectionResponse
        ''' <summary>
        ''' The reply element TestConnectionResponse maps onto Body.
        ''' </summary>
        <MessageBodyMember(Name:="TestConnectionResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As TestConnectionResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As TestConnectionResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class TestConnectionResponseBody
        ''' <summary>
        ''' The result is a returnString. As with the other optional results, check it for Nothing
        ''' before reading its content.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public TestConnectionResult As returnString
        Public Sub New()
        End Sub
        Public Sub New(ByVal TestConnectionResult As returnString)
            Me.TestConnectionResult = TestConnectionResult
        End Sub
    End Class
End Namespace
