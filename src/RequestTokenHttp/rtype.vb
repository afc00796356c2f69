' Declares rtype for the RequestTokenHttp namespace as a data contract, so values are serialized
' by member name under the contract name and namespace given below.
Option Strict Off
Option Explicit On

Namespace RequestTokenHttp

    ''' <summary>
    ''' Members default to 0 through 6 in order, and renaming any member breaks data exchange. This
    ''' type is distinct from RequestPageHttp.rtype despite an identical contract.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/", Name:="rtype")>  _
    Public Enum rtype

        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        rtBoolean

        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        rtString

        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        rtToken

        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        rtCustomer

        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        rtUser

        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        rtUserList

        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        rtCIUser
    End Enum

End Namespace
