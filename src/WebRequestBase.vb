' Provides the shared plumbing for typed SOAP clients: it stores the web code, customer ID and
' password, and builds a configured client for a derived class's service path. Derived classes
' supply ServiceAddress, and GetService joins it to the base address that Endpoint picks. The
' credential properties hand out their stored values after passing them through CryptString. Each
' call to GetService creates a new client.
Imports galnetix.SecurityCI

''' <summary>
''' Base class for Web Requests
''' </summary>
Public MustInherit Class WebRequestBase(Of SoapClass As Class, SoapClientClass As {ServiceModel.ClientBase(Of SoapClass), New})

	''' <summary>
	''' Password for Crediantials
	''' </summary>
	Public Property Password As String
		Get
			Return CryptEncryptCI.CryptString(sPassword)
		End Get
		Set(value As String)
			sPassword = value
		End Set
	End Property
	Protected sPassword As String = "<service password>"

	'/********************************************************************************************************************************
	'*
	'* WebCode Property
	'*
	'*********************************************************************************************************************************/
	''' <summary>
	''' Webcode for Crediantials
	''' </summary>
	Public Property WebCode() As String
		Get
			Return CryptEncryptCI.CryptString(_webcode)
		End Get
		Set(value As String)
			_webcode = value
		End Set
	End Property
	Private _webcode As String

	Protected sOK As String = "ok"
	Protected sError As String = "error"

	Private ReadOnly _localEdpoint As String = "https://localhost:44381/"
	''' <summary>
	''' The base address comes from an environment variable, then the CloudPortalUrl app setting,
	''' then a fixed default; If(a, b) falls through only on Nothing, so an empty variable is still
	''' used.
	''' </summary>
	Private _mainEndpont As String = If(Environment.GetEnvironmentVariable("GALNETIX_PORTAL_URL"), If(ConfigurationManager.AppSettings("CloudPortalUrl"), "https://portal.example/"))

	''' <summary>
	''' Get the Link to the WebService per Web Request
	''' </summary>
	Public MustOverride ReadOnly Property ServiceAddress As String


	Public Property CustomerID As String
		Get
			Return CryptEncryptCI.CryptString(_customerid)
		End Get
		Set(value As String)
			_customerid = value
		End Set
	End Property
	Private _customerid As String
	''' <summary>
	''' Returns the stored customer ID without CryptString, unlike CustomerID.
	''' </summary>
	Public ReadOnly Property CustomerIDEncrypted As String
		Get
			Return _customerid
		End Get
	End Property

	Public Sub New(webcode As String, customerid As String)
		MyBase.New()
		_webcode = webcode
		_customerid = customerid
	End Sub


	Protected ReadOnly Property Endpoint As String
		Get
			' Once the test flag is seen, the field keeps the test address for all later reads on
			' this instance.
			If isConnectTestSystem Then
				_mainEndpont = "https://portal-test.example/"
			End If
			' The result is the base address followed directly by ServiceAddress, so the base must
			' end in a slash; for example, a base ending in a slash plus
			' WebService/RequestPage.asmx gives the full service path.
			Return IIf(isLocal, _localEdpoint, _mainEndpont).ToString & ServiceAddress
		End Get
	End Property


	Public Function GetService() As SoapClientClass
		Dim _Service As New SoapClientClass
		_Service.Endpoint.Address = New ServiceModel.EndpointAddress(Endpoint)
		' Transport security is chosen when the address starts with https in any letter case, and
		' None otherwise; Endpoint is read again here and recomputed.
		Dim binding As New ServiceModel.BasicHttpBinding(If(Endpoint.ToLower.StartsWith("https"), ServiceModel.BasicHttpSecurityMode.Transport, ServiceModel.BasicHttpSecurityMode.None)) With {
			.MaxReceivedMessageSize = Int32.MaxValue,
			.MaxBufferSize = Int32.MaxValue,
			.MaxBufferPoolSize = Int32.MaxValue,
			.UseDefaultWebProxy = True
		}
		' The quotas are raised to the maximum so that large replies, such as file byte arrays,
		' are not rejected by the reader limits.
		binding.ReaderQuotas.MaxStringContentLength = Int32.MaxValue
		binding.ReaderQuotas.MaxDepth = Int32.MaxValue
		binding.ReaderQuotas.MaxArrayLength = Int32.MaxValue
		binding.ReaderQuotas.MaxBytesPerRead = Int32.MaxValue
		binding.ReaderQuotas.MaxNameTableCharCount = Int32.MaxValue
		_Service.Endpoint.Binding = binding
		Return _Service
	End Function

End Class
