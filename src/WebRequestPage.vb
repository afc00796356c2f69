' Wraps the request-page SOAP service in methods that return the shared RequestTypes result
' objects instead of proxy types. Most methods first check the WebCode property, then call
' GetService for a fresh client and send the web code, customer ID and password from the base
' class. They then copy responseState, responseValue and the payload back. An exception is logged
' and turned into a result whose responseState holds error text, so callers read the state rather
' than catch. Some methods skip the WebCode check or take their own webcode argument, and GetFile
' and Uploadfile return raw values.
Imports galnetix.RequestTypes
Imports galnetix.SecurityCI.CryptEncryptCI

''' <summary>
''' Callect Calls for RequestPage
''' </summary>
Public Class WebRequestPage
	Inherits WebRequestBase(Of RequestPageHttp.RequestPageSoap, RequestPageHttp.RequestPageSoapClient)
	Private Shared Log As NLog.Logger = NLog.LogManager.GetLogger("WebRequestPage")

	''' <summary>
	''' Relative path that Endpoint in the base class appends to the base address.
	''' </summary>
	Public Overrides ReadOnly Property ServiceAddress As String
		Get
			Return "WebService/RequestPage.asmx"
		End Get
	End Property

	Public Sub New(webcode As String, customerid As String)
		MyBase.New(webcode, customerid)
	End Sub

	''' <summary>
	''' Succeeds only when the service echoes back the customer ID in the form that EnCryptString
	''' produces; the response state and text are copied either way.
	''' </summary>
	Public Function ConnectPortal() As returnBoolean
		Dim ret As New returnBoolean With {.responseState = sOK, .responseValue = String.Empty, .returnValue = False}
		' The check runs on the WebCode property's output after CryptString, not on the raw stored
		' code; when it is empty the method returns without any network call.
		If String.IsNullOrEmpty(WebCode) Then
			ret.responseState = sError
			ret.responseValue = "Wrong or Empty WebCode."
			ret.returnValue = False
			Return ret
		End If
		Try
			Dim soapret As RequestPageHttp.returnString = GetService.Check(WebCode, CustomerID, Password)
			ret.responseState = soapret.responseState
			ret.responseValue = soapret.responseValue
			' CustomerID already passes through CryptString, so the comparison value is
			' EnCryptString applied to that result; a mismatch leaves returnValue False while the
			' state stays as the service sent it.
			Dim sCryptedCustomerID As String = EnCryptString(CustomerID)
			If soapret.returnValue = sCryptedCustomerID Then
				ret.returnValue = True
			End If
		Catch ex As Exception
			Log.Error("ERROR: " & ex.ToString)
			ret.responseState = sError
			ret.responseValue = ex.Message
			ret.returnValue = False
		End Try

		Return ret
	End Function

	Public Function CheckMasterUser(email As String) As returnBoolean
		Dim ret As New returnBoolean With {.responseState = sOK, .responseValue = String.Empty, .returnValue = False}
		If String.IsNullOrEmpty(WebCode) Then
			ret.responseState = sError
			ret.responseValue = "Wrong or Empty WebCode."
			ret.returnValue = False
			Return ret
		End If
		' The e-mail passes through CryptString before sending, unlike userNameOrEmail in GetUser
		' and GetUserFull, which is sent as given.
		email = CryptString(email)
		Try
			Dim soapret As RequestPageHttp.returnBoolean = GetService.CheckIfUserIsMaster(WebCode, email, Password)
			ret.responseState = soapret.responseState
			ret.responseValue = soapret.responseValue
			ret.returnValue = soapret.returnValue
		Catch ex As Exception
			Log.Error("ERROR: " & ex.ToString)
			ret.responseState = sError
			ret.responseValue = ex.Message
			ret.returnValue = False
		End Try

		Return ret
	End Function

	Public Function GetUsers() As RequestTypes.returnUserList
		' returnValue starts as an empty list, so an early exit or a failure still hands back a
		' list rather than Nothing.
		Dim ret As New returnUserList With {.responseState = sOK, .responseValue = String.Empty, .returnValue = New List(Of returnUser)}
		If String.IsNullOrEmpty(WebCode) Then
			ret.responseState = sError
			ret.responseValue = "Wrong or Empty WebCode."
			Return ret
		End If

		Try
			Dim soapret As RequestPageHttp.returnUserList
			soapret = GetService.GetAllUsersFromCustomerByWebCode(WebCode, CustomerID, Password)

			ret.responseState = soapret.responseState
			ret.responseValue = soapret.responseValue
			' Proxy users are copied field by field into RequestTypes.returnUser because the two
			' are distinct types; a Nothing list from the service throws here and goes to the
			' Catch, after the state was already copied.
			For i As Integer = 0 To soapret.returnValue.Count - 1
				Dim _user As RequestTypes.returnUser = New RequestTypes.returnUser
				_user.objectId = soapret.returnValue(i).objectId
				_user.userprincipalname = soapret.returnValue(i).userprincipalname
				_user.displayName = soapret.returnValue(i).displayName
				_user.mail = soapret.returnValue(i).mail
				_user.givenName = soapret.returnValue(i).givenName
				_user.sn = soapret.returnValue(i).sn
				ret.returnValue.Add(_user)
			Next
		Catch ex As Exception
			Log.Error("ERROR: " & ex.ToString)
			ret.responseState = sError
			' Unlike ConnectPortal, the full exception text, including the stack, is returned in
			' responseValue.
			ret.responseValue = ex.ToString
		End Try

		Return ret
	End Function

	Public Function GetUser(userNameOrEmail As String) As returnUserDetails
		' returnValue is preset so the field copies below have a target; if the service sends no
		' user, the access throws and the result becomes an error.
		Dim ret As New returnUserDetails With {.responseState = sOK, .responseValue = String.Empty, .returnValue = New returnUser}
		If String.IsNullOrEmpty(WebCode) Then
			ret.responseState = sError
			ret.responseValue = "Wrong or Empty WebCode."
			Return ret
		End If

		Try
			Dim soapret As RequestPageHttp.returnUserDetails
			soapret = GetService.GetUserDetailsFromCustomerByWebCode(WebCode, CustomerID, Password, userNameOrEmail)
			ret.responseState = soapret.responseState
			ret.responseValue = soapret.responseValue
			ret.returnValue.objectId = soapret.returnValue.objectId
			ret.returnValue.userprincipalname = soapret.returnValue.userprincipalname
			ret.returnValue.displayName = soapret.returnValue.displayName
			ret.returnValue.mail = soapret.returnValue.mail
			ret.returnValue.givenName = soapret.returnValue.givenName
			ret.returnValue.sn = soapret.returnValue.sn
		Catch ex As Exception
			Log.Error("ERROR: " & ex.ToString)
			ret.responseState = sError
			ret.responseValue = ex.ToString
		End Try

		Return ret
	End Function


	''' <summary>
	''' Care for a ci_User Object in SON Format
	''' </summary>
	Public Function GetUserFull(userNameOrEmail As String) As returnString
		Dim ret As New returnString With {.responseState = sOK, .responseValue = String.Empty}
		If String.IsNullOrEmpty(WebCode) Then
			ret.responseState = sError
			ret.responseValue = "Wrong or Empty WebCode."
			Return ret
		End If

		Try
			' The JSON payload is passed through unchanged in returnValue.
			Dim soapret As RequestPageHttp.returnString = GetService.GetUserFullFromCustomerByWebCode(WebCode, CustomerID, Password, userNameOrEmail)
			ret.responseState = soapret.responseState
			ret.responseValue = soapret.responseValue
			ret.returnValue = soapret.returnValue
		Catch ex As Exception
			Log.Error("ERROR: " & ex.ToString)
			ret.responseState = sError
			ret.responseValue = ex.ToString
		End Try

		Return ret
	End Function

	''' <summary>
	''' Care for a ci_User Object in SON Format
	''' </summary>
	Public Function GetCIUserFull(userNameOrEmail As String, AdditionaPropertiesToLoadCSV As String, bthumbnailPhoto As Boolean, bjpegPhoto As Boolean) As returnString
		Dim ret As New returnString With {.responseState = sOK, .responseValue = String.Empty}
		If String.IsNullOrEmpty(WebCode) Then
			ret.responseState = sError
			ret.responseValue = "Wrong or Empty WebCode."
			Return ret
		End If

		Try
			' The extra property list and the two photo flags are forwarded as given; this method
			' does no parsing of its own.
			Dim soapret As RequestPageHttp.returnString = GetService.GetCIUserFullFromCustomerByWebCode(WebCode, CustomerID, Password, userNameOrEmail, AdditionaPropertiesToLoadCSV, bthumbnailPhoto, bjpegPhoto)
			ret.responseState = soapret.responseState
			ret.responseValue = soapret.responseValue

			ret.returnValue = soapret.returnValue
		Catch ex As Exception
			Log.Error("ERROR: " & ex.ToString)
			ret.responseState = sError
			ret.responseValue = ex.ToString
		End Try

		Return ret
	End Function

	''' <summary>
	''' --> Not in Production. Just a Dev Section!
	''' - copies the infoArr
	''' - set the ci_Field array to string
	''' </summary>
	Private Function ConvertJsonUser(user As CIUser) As CIUser
		' Builds a new CIUser by copying fields one at a time; Nothing in gives Nothing out.
		If user Is Nothing Then
			Return Nothing
		End If

		Dim ret As New CIUser
		ret.givenName = user.givenName
		ret.initials = user.initials
		ret.middleName = user.middleName
		ret.division = user.division
		ret.sn = user.sn

		ret.DisplayName = user.DisplayName
		ret.Description = user.Description
		ret.PhysicalDeliveryOfficeName = user.PhysicalDeliveryOfficeName


		ret.TelephoneNumber = user.TelephoneNumber
		ret.otherTelephone = user.otherTelephone

		ret.Mail = user.Mail
		ret.MailNickName = user.MailNickName


		ret.wWWHomepage = user.wWWHomepage
		ret.url = user.url

		ret.streetAdress = user.streetAdress
		ret.postOfficeBox = user.postOfficeBox
		ret.l = user.l
		ret.st = user.st
		ret.postalCode = user.postalCode
		ret.CO = user.CO
		ret.C = user.C

		ret.UserPrincipalName = user.UserPrincipalName
		ret.sAMAccountName = user.sAMAccountName
		' Login is filled from sAMAccountName, not from the source's own Login.
		ret.Login = user.sAMAccountName
		ret.logonWorkstations = user.logonWorkstations

		ret.profilePath = user.profilePath
		ret.scriptPath = user.scriptPath
		ret.homeDirectory = user.homeDirectory
		ret.homeDrive = user.homeDrive

		ret.homePhone = user.homePhone
		ret.otherHomePhone = user.otherHomePhone
		ret.pager = user.pager
		ret.otherPager = user.otherPager
		ret.mobile = user.mobile
		ret.otherMobile = user.otherMobile
		ret.FacsimileTelephoneNumber = user.FacsimileTelephoneNumber
		ret.otherFacsimileTelephoneNumber = user.otherFacsimileTelephoneNumber
		ret.ipPhone = user.ipPhone
		ret.otherIpPhone = user.otherIpPhone

		ret.info = user.info
		' InfoArr is rebuilt from info split on line breaks and then forced to exactly ten
		' entries: extra lines are dropped and missing slots become String.Empty, so three lines
		' give three texts followed by seven empty strings.
		ret.InfoArr = Split(ret.info, Environment.NewLine)
		ReDim Preserve ret.InfoArr(9)
		For i As Integer = 0 To 9
			If ret.InfoArr(i) Is Nothing Then
				ret.InfoArr(i) = String.Empty
			End If
		Next

		ret.title = user.title
		ret.department = user.department
		ret.departmentNumber = user.departmentNumber
		ret.destinationIndicator = user.destinationIndicator

		ret.thumbnailPhoto = user.thumbnailPhoto
		ret.jpegPhoto = user.jpegPhoto

		ret.msExchHomeServerName = user.msExchHomeServerName
		ret.company = user.company
		ret.manager = user.manager
		ret.cn = user.cn
		ret.DistinguishedName = user.DistinguishedName

		ret.personalTitle = user.personalTitle
		ret.extensionName = user.extensionName
		ret.employeeType = user.employeeType
		ret.msExchAssistantName = user.msExchAssistantName

		' Copies the indexed values 1 to 15 one at a time; any index that throws on read or write
		' is set to String.Empty instead of stopping the copy.
		For i = 1 To 15
			Try
				ret(i) = user(i)
			Catch ex As Exception
				ret(i) = String.Empty
			End Try
		Next

		ret.MemberOf = user.MemberOf

		Return ret
	End Function

	''' <summary>
	''' Get the Customer Number per WebCode
	''' </summary>
	Public Function GetCustomerId() As returnCustomer
		Dim ret As New returnCustomer With {.responseState = sOK, .responseValue = String.Empty}
		If String.IsNullOrEmpty(WebCode) Then
			ret.responseState = sError
			ret.responseValue = "Wrong or Empty WebCode."
			Return ret
		End If
		Try
			Dim wp_ret As RequestPageHttp.returnCustomer = GetService.GetCustomerByWebCode(WebCode, CustomerID, Password)
			ret.responseState = wp_ret.responseState
			ret.responseValue = wp_ret.responseValue
			' The customer number, company name and office endpoint are copied one by one because
			' the proxy and RequestTypes types differ.
			ret.customer_id = wp_ret.customer_id
			ret.customer_companyName = wp_ret.customer_companyName
			ret.customer_OfficeEndPoint = wp_ret.customer_OfficeEndPoint
		Catch ex As Exception
			Log.Error("ERROR: " & ex.ToString)
			' This path uses the literal ERROR rather than sError, so a case-sensitive comparison
			' with sError does not match here.
			ret.responseState = "ERROR"
			ret.responseValue = ex.ToString
		End Try

		Return ret
	End Function

	''' <summary>
	''' Get the Customer Number per Domain of the E-Mail Address
	''' </summary>
	Public Function GetCustomerByDomain(email As String) As returnString
		' Needs no WebCode; only the e-mail's domain and the password go to the service.
		Dim ret As New returnString With {.responseState = sOK, .responseValue = String.Empty}
		Dim domain As String = String.Empty
		Try
			domain = email.Substring(email.IndexOf("@") + 1)
		Catch ex As Exception
			' Only a Nothing email throws here, and then the method returns Nothing instead of a
			' result object, so callers must check for it.
			Return Nothing
		End Try
		domain = CryptString(domain)
		Try
			Dim wp_ret As RequestPageHttp.returnString = GetService.GetCustomerbyDomain(domain, Password)
			ret.responseState = wp_ret.responseState
			ret.responseValue = wp_ret.responseValue
			ret.returnValue = wp_ret.returnValue
		Catch ex As Exception
			Log.Error("ERROR: " & ex.ToString)
			ret.responseState = sError
			ret.responseValue = ex.Message
		End Try
		Return ret
	End Function

	''' <summary>
	''' Get the List of all Files
	''' </summary>
	Public Function GetFilesList() As returnString
		' There is no WebCode check here; the call is made even with an empty code, and the
		' service's answer decides the result.
		Dim ret As New returnString With {.responseState = sOK, .responseValue = String.Empty}
		Try
			Dim soapret As RequestPageHttp.returnString = GetService.GetFilesList(WebCode, CustomerID, Password)
			ret.responseState = soapret.responseState
			ret.responseValue = soapret.responseValue
			ret.returnValue = soapret.returnValue
		Catch ex As Exception
			Log.Error("ERROR: " & ex.ToString)
			ret.responseState = sError
			ret.responseValue = ex.Message
		End Try

		Return ret
	End Function

	''' <summary>
	''' Get File to Handler for prcessing the ReplacementWizzard
	''' GetBLZBics / BICs / Rules / WizzardLogo.png
	''' </summary>
	Public Function GetFile(sDocument As String) As Byte()
		' Returns Nothing both for an empty WebCode and for any failure, so the result alone
		' cannot tell the two apart; failures are logged with the document name.
		If String.IsNullOrEmpty(WebCode) Then
			Return Nothing
		End If
		Try
			Return GetService.GetFile(WebCode, CustomerID, Password, sDocument)
		Catch ex As Exception
			Log.Error("ERROR GetFile [" & sDocument & "]:" & ex.Message)
		End Try
		Return Nothing
	End Function

	''' <summary>
	''' Upload a File for prcessing the ReplacementWizzard
	''' Rules / Replacements
	''' </summary>
	Public Function Uploadfile(sDocument As String) As Boolean
		If String.IsNullOrEmpty(WebCode) Then
			Return False
		End If
		Try
			' The local file is read before the name is changed, so sDocument is still the full
			' local path at this point.
			Dim blobDocument As Byte() = IO.File.ReadAllBytes(sDocument)

			'Alternative Dateien
			If sDocument.ToLower.EndsWith("rules.xml") Then
				sDocument = "rules.xml"
			ElseIf sDocument.ToLower.EndsWith("replacements2018.xml") Then
				sDocument = "replacements2018.xml"
			End If

			' Returns the service's own Boolean result.
			Return GetService.UploadFile(WebCode, CustomerID, Password, sDocument, blobDocument)
		Catch ex As Exception
			Log.Error("ERROR Uploadfile [" & sDocument & "]:" & ex.ToString)
		End Try
		' Any failure, including a missing file, is logged and returns False.
		Return False
	End Function

	Public Function GetServiceState(ServiceState As ServiceStates) As returnString
		Dim ret As New returnString With {.responseState = sOK, .responseValue = String.Empty}

		If String.IsNullOrEmpty(WebCode) Then
			ret.responseState = sError
			ret.responseValue = "Wrong or Empty WebCode."
			Return ret
		End If

		Try
			' CType converts the local ServiceStates to the proxy enum by underlying value, so
			' both enums must keep the same number for each state.
			Dim soapret As RequestPageHttp.returnString = GetService.GetServiceState(WebCode, CustomerID, Password, CType(ServiceState, RequestPageHttp.ServiceStates))
			ret.responseState = soapret.responseState
			ret.responseValue = soapret.responseValue
			ret.returnValue = soapret.returnValue

		Catch ex As Exception
			' Only the message is logged, but the full exception text goes back in responseValue.
			Log.Error("ERROR: " & ex.Message)
			ret.responseState = sError
			ret.responseValue = ex.ToString
		End Try

		Return ret
	End Function

	''' <summary>
	''' Same flow as GetServiceState, but it calls the licence variant of the service.
	''' </summary>
	Public Function GetServiceStateAndLicences(ServiceState As ServiceStates) As returnString
		Dim ret As New returnString With {.responseState = sOK, .responseValue = String.Empty}

		If String.IsNullOrEmpty(WebCode) Then
			ret.responseState = sError
			ret.responseValue = "Wrong or Empty WebCode."
			Return ret
		End If

		Try
			Dim soapret As RequestPageHttp.returnString = GetService.GetServiceStateAndLicences(WebCode, CustomerID, Password, CType(ServiceState, RequestPageHttp.ServiceStates))
			ret.responseState = soapret.responseState
			ret.responseValue = soapret.responseValue
			ret.returnValue = soapret.returnValue

		Catch ex As Exception
			Log.Error("ERROR: " & ex.Message)
			ret.responseState = sError
			ret.responseValue = ex.ToString
		End Try

		Return ret
	End Function

	''' <summary>
	''' Same flow as GetServiceStateAndLicences, but it calls the _2019 operation.
	''' </summary>
	Public Function GetServiceStateAndLicences_2019(ServiceState As ServiceStates) As returnString
		Dim ret As New returnString With {.responseState = sOK, .responseValue = String.Empty}

		If String.IsNullOrEmpty(WebCode) Then
			ret.responseState = sError
			ret.responseValue = "Wrong or Empty WebCode."
			Return ret
		End If

		Try
			Dim soapret As RequestPageHttp.returnString = GetService.GetServiceStateAndLicences_2019(WebCode, CustomerID, Password, CType(ServiceState, RequestPageHttp.ServiceStates))
			ret.responseState = soapret.responseState
			ret.responseValue = soapret.responseValue
			ret.returnValue = soapret.returnValue

		Catch ex As Exception
			Log.Error("ERROR: " & ex.Message)
			ret.responseState = sError
			ret.responseValue = ex.ToString
		End Try

		Return ret
	End Function

	''' <summary>
	''' Get the File for Systems File
	''' </summary>
	Public Function GetSystemsCrypted(spath As String, sFile As String) As returnString
		' Sends only the path and the file name, with no WebCode check and no credentials.
		Dim ret As New returnString With {.responseState = sOK, .responseValue = String.Empty}

		Try
			Dim soapret As RequestPageHttp.returnString = GetService.GetSystemsCrypted(spath, sFile)
			ret.responseState = soapret.responseState
			ret.responseValue = soapret.responseValue
			ret.returnValue = soapret.returnValue
		Catch ex As Exception
			Log.Error("ERROR: " & ex.ToString)
			ret.responseState = sError
			ret.responseValue = ex.Message
		End Try

		Return ret
	End Function

	''' <summary>
	''' Get the File for Active Admin Systems File
	''' </summary>
	Public Function GetSystemsStateCrypted(spath As String, sFile As String) As returnString
		' Same shape as GetSystemsCrypted, but it calls GetSystemStatesCrypted.
		Dim ret As New returnString With {.responseState = sOK, .responseValue = String.Empty}

		Try
			Dim soapret As RequestPageHttp.returnString = GetService.GetSystemStatesCrypted(spath, sFile)
			ret.responseState = soapret.responseState
			ret.responseValue = soapret.responseValue
			ret.returnValue = soapret.returnValue
		Catch ex As Exception
			Log.Error("ERROR: " & ex.ToString)
			ret.responseState = sError
			ret.responseValue = ex.Message
		End Try

		Return ret
	End Function

	''' <summary>
	''' Inside this method the webcode parameter shadows the WebCode property, so the caller's value
	''' is sent as given, without CryptString and without an emptiness check.
	''' </summary>
	Public Function WRP_GetCISignatureXML(webcode As String, sEmail As String) As returnString
		Dim ret As New returnString With {.responseState = sOK, .responseValue = String.Empty}

		Try
			Dim soapret As RequestPageHttp.returnString = GetService.GetCISignatureXML(webcode, sEmail)
			ret.responseState = soapret.responseState
			ret.responseValue = soapret.responseValue
			ret.returnValue = soapret.returnValue
		Catch ex As Exception
			Log.Error("ERROR: " & ex.ToString)
			ret.responseState = sError
			ret.responseValue = ex.Message
		End Try

		Return ret
	End Function

	''' <summary>
	''' Like WRP_GetCISignatureXML, it sends the caller's webcode and e-mail, plus the signature
	''' value, unchanged.
	''' </summary>
	Public Function WRP_GetCISignature(webcode As String, sEmail As String, sSignature As String) As returnString
		Dim ret As New returnString With {.responseState = sOK, .responseValue = String.Empty}

		Try
			Dim soapret As RequestPageHttp.returnString = GetService.GetCISignature(webcode, sEmail, sSignature)
			ret.responseState = soapret.responseState
			ret.responseValue = soapret.responseValue
			ret.returnValue = soapret.returnValue
		Catch ex As Exception
			Log.Error("ERROR: " & ex.ToString)
			ret.responseState = sError
			ret.responseValue = ex.Message
		End Try

		Return ret
	End Function

	''' <summary>
	''' Sends only the given webcode; the service's reply reports a failed test, and the error path
	''' runs only if the call itself throws.
	''' </summary>
	Public Function WRP_TestConnection(webcode As String) As returnString
		Dim ret As New returnString With {.responseState = sOK, .responseValue = String.Empty}

		Try
			Dim soapret As RequestPageHttp.returnString = GetService.TestConnection(webcode)
			ret.responseState = soapret.responseState
			ret.responseValue = soapret.responseValue
			ret.returnValue = soapret.returnValue
		Catch ex As Exception
			Log.Error("ERROR: " & ex.ToString)
			ret.responseState = sError
			ret.responseValue = ex.Message
		End Try

		Return ret
	End Function


End Class
