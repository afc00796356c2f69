Namespace ActiveDirectory

''' <summary>
''' Names of directory attributes as string constants, so lookups and writes share one spelling.
''' Adding a Const here also adds it to AllProperties.
''' </summary>
Public Class ADAttributes

    ''' <summary>
    ''' named prefferedLanguage for german string in Ad
    ''' </summary>
    Public Const PREFERRED_LANGUAGE As String = "preferredLanguage"

    ''' <summary>
    ''' multivalued attribute
    ''' </summary>
    Public Const OTHER_MAILS As String = "otherMails"

    ''' <summary>
    ''' multivalued attribute
    ''' </summary>
    Public Const PROXY_ADDRESSES As String = "proxyAddresses"

    Public Const DEPARTMENT_NUMBER As String = "departmentNumber"

    ''' <summary>
    ''' multivalued attribute
    ''' </summary>
    Public Const LOGON_WORKSTATION As String = "logonWorkstation"


    Public Const MAIL_NICKNAME As String = "mailNickname"


    ''' TYPO3 login. This is the same as mail in most cases
    ''' Must not be modified! The other attribute Mail is modified by Web UI
    Public Const USER_PRINCIPAL_NAME As String = "userPrincipalName"


    ''' drivebuchstabe fuer logon script
    Public Const HOME_DRIVE As String = "homeDrive"


    ''' unc pfad z
    Public Const HOME_DIRECTORY As String = "homeDirectory"

    ''' unc pfad fuer profil
    Public Const PROFILE_PATH As String = "profilePath"

    ''' logon script 
    Public Const SCRIPT_PATH As String = "scriptPath"

    Public Const CN As String = "cn"

    Public Const MANAGER As String = "manager"

    Public Const NOTE As String = "info"

    ''' state
    Public Const STATE As String = "st"

    Public Const COMPANY As String = "company"
    ''' <summary>
    ''' "CO" and "c" are two separate attributes: Country reads CO, CountryName reads c. Keep the
    ''' pairing when mapping.
    ''' </summary>
    Public Const COUNTRY As String = "CO"

    Public Const COUNTRY_NAME As String = "c"

    Public Const LOCATION As String = "l"

    ''' PLZ
    Public Const POSTAL_CODE As String = "postalCode"


        Public Const POST_OFFICE_BOX As String = "postOfficeBox"


    Public Const DESCRIPTION As String = "Description"


    Public Const INITIALS As String = "initials"
    Public Const STREET_ADDRESS As String = "streetAddress"



    ''' <summary>
    ''' forward settings personal
    ''' </summary>
    Public Const DELIVER_AND_REDIRECT As String = "deliverAndRedirect"


    ''' <summary>
    ''' forward settings from exchange, for admin
    ''' </summary>
    Public Const ALT_RECIPIENT As String = "altRecipient"


    ''' We will record this attribute to find out if a mailbox was created!!
    Public Const LEGASY_EXCHANGE_DN As String = "legacyExchangeDN"


    ''' <summary>
    ''' localized name
    ''' </summary>
    Public Const DISPLAY_NAME As String = "displayName"




    Public Const MAIL As String = "mail"

    ''' <summary>
    ''' NT4 login, only 20 chars
    ''' </summary>
    Public Const SAM_ACCOUNT_NAME As String = "sAMAccountName"

        Public Const PHYSICAL_DELIVERY_OFFICE_NAME As String = "physicalDeliveryOfficeName"


    Public Const TELEPHONE_NUMBER As String = "telephoneNumber"
    ''' <summary>
    ''' multivalued attribute
    ''' </summary>
    Public Const OTHER_TELEPHONE_NUMBER As String = "otherTelephone"

    Public Const WWW_HOME_PAGE As String = "wWWHomePage"
    ''' <summary>
    ''' multivalued attribute
    ''' </summary>
    Public Const OTHER_WWW_HOME_PAGE As String = "url"


    Public Const HOME_PHONE As String = "homePhone"
    Public Const HOME_MDB As String = "homeMDB"


    ''' <summary>
    ''' multivalued attribute
    ''' </summary>
    Public Const OTHER_HOME_PHONE As String = "otherHomePhone"

    Public Const PAGER As String = "pager"
    ''' <summary>
    ''' multivalued attribute
    ''' </summary>
    Public Const OTHER_PAGER As String = "otherPager"

    Public Const MOBILE As String = "mobile"


    ''' <summary>
    ''' multivalued attribute
    ''' </summary>
    Public Const OTHER_MOBILE As String = "otherMobile"

    Public Const FACSIMILE_TELEPHONE_NUMBER As String = "facsimileTelephoneNumber"
    ''' <summary>
    ''' multivalued attribute
    ''' </summary>
    Public Const OTHER_FACSIMILE_TELEPHONE_NUMBER As String = "otherFacsimileTelephoneNumber"


    Public Const IP_PHONE As String = "ipPhone"
    ''' <summary>
    ''' multivalued attribute
    ''' </summary>
    Public Const OTHER_IP_PHONE As String = "otherIpPhone"

    Public Const DEPARTMENT As String = "department"

    Public Const GIVEN_NAME As String = "givenname"
        Public Const MIDDLE_NAME As String = "middlename"
        Public Const DIVISION As String = "division"
    Public Const SUR_NAME As String = "sn"

    Public Const JOB_TITLE As String = "title"

    Public Const NAME As String = "name"

    Public Const PATH As String = "path"

    Public Const WHEN_CHANGED As String = "whenChanged"

    Public Const OBJECT_GUID As String = "objectGUID"

    Public Const SERIALNUMBER As String = "serialNumber"

    Public Const MSExchTransportPickupDirectoryPath As String = "msExchTransportPickupDirectoryPath"
    Public Const MSExchSmtpPickupDirectory As String = "msExchSmtpPickupDirectory"
    Public Const MSExchSmtpFullyQualifiedDomainName As String = "msExchSmtpFullyQualifiedDomainName"
    Public Const MSExchHomeServerName As String = "msExchHomeServerName"
    Public Const MSExchAssistantName As String = "msExchAssistantName"

    Public Const EMPLOYEE_TYPE As String = "employeeType"


    Public Const PERSONAL_TITLE As String = "personalTitle"

        Public Const MemberOf As String = "memberOf"

    ''' <summary>
    ''' Spelled in capitals. A directory lookup matches attribute names without regard to case. The
    ''' cache's property dictionaries compare keys case-sensitively, so a key used there must match
    ''' this spelling exactly.
    ''' </summary>
    Public Const MEMBER As String = "MEMBER"

    Public Const OBJECTCLASS As String = "objectClass"

        Public Const DISTINGUISHED_NAME As String = "distinguishedName"


    Public Const EXTENSION_ATTRIBUTE As String = "extensionAttribute"
    Public Const EXTENSION_NAME As String = "extensionName"

    ''' <summary>
    ''' Built by reflection from the Const fields only (literal and not init-only), keyed by
    ''' constant name. For example "SUR_NAME" maps to "sn". AllProperties is itself ReadOnly, not
    ''' Const, so it never lists itself. Field names are unique, so the dictionary cannot fail on a
    ''' duplicate key.
    ''' </summary>
    Public Shared ReadOnly AllProperties As Dictionary(Of String, String) = GetType(ADAttributes).GetFields(System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.FlattenHierarchy).Where(Function(fi) fi.IsLiteral AndAlso Not fi.IsInitOnly).ToDictionary(Function(f) f.Name, Function(f) f.GetValue(Nothing).ToString())

    ''' <summary>
    ''' Only shared members, so no instances are ever made.
    ''' </summary>
    Private Sub New()
    End Sub
End Class
End Namespace
