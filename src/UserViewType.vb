''' <summary>
''' Names three user view kinds, implicitly numbered 0, 1 and 2 in declaration order.
''' </summary>
Public Enum UserViewType
    Customer
    Partner
    PartnerCustomer
End Enum
