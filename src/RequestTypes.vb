''' <summary>
''' Groups the response wrappers and enums used for service replies. Each wrapper except returnUser
''' pre-sets responseType to its matching rtype value and carries responseState and responseValue
''' strings beside its payload.
''' </summary>
Public Class RequestTypes
    Enum rtype
        rtBoolean
        rtString
        rtToken
        rtCustomer
        rtUser
        rtUserList
        rtCIUser
    End Enum
    ''' <summary>
    ''' Members take the default values 0 through 6 in declaration order, so reordering changes any
    ''' stored number.
    ''' </summary>
    Enum ServiceStates
        stCloudPortalServiceState
        stMainServiceState
        stCampaignServiceState
        stOofLiteServiceState
        stOutOfOfficeServiceState
        stArchiveServiceState
        stCiSignServiceState
    End Enum
    Public Class returnBoolean
        Public responseType As RequestTypes.rtype = RequestTypes.rtype.rtBoolean
        Public responseState As String
        Public responseValue As String
        Public returnValue As Boolean
    End Class
    Public Class returnString
        Public responseType As RequestTypes.rtype = RequestTypes.rtype.rtString
        Public responseState As String
        Public responseValue As String
        Public returnValue As String
    End Class
    ''' <summary>
    ''' Token and expiry are kept as strings, so any parsing of expires_on is left to the consumer.
    ''' </summary>
    Public Class returnToken
        Public responseType As RequestTypes.rtype = RequestTypes.rtype.rtToken
        Public responseState As String
        Public responseValue As String
        Public access_token As String
        Public expires_on As String
    End Class
    Public Class returnCustomer
        Public responseType As RequestTypes.rtype = RequestTypes.rtype.rtCustomer
        Public responseState As String
        Public responseValue As String

        Public customer_id As String
        Public customer_companyName As String
        Public customer_OfficeEndPoint As String
    End Class
    ''' <summary>
    ''' Plain user record without response fields; it travels inside returnUserList or
    ''' returnUserDetails.
    ''' </summary>
    Public Class returnUser
        Public objectId As String
        Public userprincipalname As String
        Public displayName As String
        Public mail As String
        Public givenName As String
        Public sn As String
    End Class
    Public Class returnUserList
        Public responseType As RequestTypes.rtype = RequestTypes.rtype.rtUserList
        Public responseState As String
        Public responseValue As String
        Public returnValue As List(Of returnUser)
    End Class
    ''' <summary>
    ''' Details reuse the rtUser tag and carry a single returnUser rather than a list.
    ''' </summary>
    Public Class returnUserDetails
        Public responseType As RequestTypes.rtype = RequestTypes.rtype.rtUser
        Public responseState As String
        Public responseValue As String
        Public returnValue As returnUser
    End Class
End Class
