' Holds one customer account as a data-annotated entity that is also serialized with Json.NET. Its
' properties cover per-service states, billing, report and address settings. The constructor seeds
' a new customer as a cloud-portal trial whose length comes from the shared TrialPeriodInDays. The
' domain text is kept lowercase and can be read back as a de-duplicated list. DomainIgnore merges
' the certificate domain in whenever it is read. Clone makes a deep copy through binary
' serialization, so every type reachable from an instance must stay serializable.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports Newtonsoft.Json

Namespace Data.Models
	<Serializable()>
	Public Class Customer
		Implements ICloneable

		''' <summary>
		''' Shared by all instances and read only by the constructor, so changing it affects
		''' customers created afterwards, not existing ones.
		''' </summary>
		Private Shared _TrialPeriodInDays As Integer = 14

		<Key()>
		Public Property Id As Integer
		Public Property IsActive As Boolean = True
		Public Property CloudPortalServiceState As ServiceState
		Public Property MainServiceState As ServiceState
		Public Property CampaignServiceState As ServiceState
		Public Property OutOfOfficeServiceState As ServiceState
		Public Property OoFLiteServiceState As ServiceState
		Public Property ExtendRuleServiceState As ServiceState
		Public Property ArchiveServiceState As ServiceState
		Public Property CiSignServiceState As ServiceState
		Public Property GroupMode As GroupModeType = GroupModeType.Unset
		Public Property Discount As Integer
		Public Property FirstDayOfPaymentDate As Date?
		Public Property NextDayOfPaymentDate As Date?
		Public Property MonsumCustomerId As String
		Public Property MonsumSubscriptionId As String
		Public Property MonsumChangeDataUrl As String
		Public Property PayViaCsp As Boolean
		Public Property PayViaCspActivatedOn As Nullable(Of Date)
		Public Property UseOldPricing As Boolean = False

		Public Property ArchiveUrl As String
		Public Property OofUrl As String
		Private _domain As String = String.Empty

		Public Property Domain() As String
			Get
				Return _domain
			End Get
			Set(value As String)
				' Null or empty input is stored unchanged; anything else is lowercased, so
				' GetDomainList and SetDomain see lowercase text.
				_domain = If(String.IsNullOrEmpty(value), value, value.ToLower)
			End Set
		End Property
		Public Property SmtpStaticRelay As String
		''' <summary>
		''' Splits on spaces, semicolons and commas, drops empty pieces, trims and de-duplicates.
		''' For example, "a.com; b.com,a.com" becomes [a.com, b.com]. Because the setter lowercases,
		''' entries that differ only by case collapse as well. Blank or null Domain gives an empty
		''' list.
		''' </summary>
		Function GetDomainList() As List(Of String)
			If String.IsNullOrWhiteSpace(Domain) Then
				Return New List(Of String)
			Else
				Return Domain.Split(New String() {" ", ";", ","}, StringSplitOptions.RemoveEmptyEntries).Select(Function(f) f.Trim).Distinct.ToList
			End If
		End Function
		''' <summary>
		''' Joins with ";" and goes through the Domain setter, so the stored text is lowercased. An
		''' empty list stores an empty string.
		''' </summary>
		Sub SetDomain(ByVal domains As List(Of String))
			Domain = String.Join(";", domains)
		End Sub
		''' <summary>
		''' Excluded from database mapping and JSON, so the trial length is never persisted with a
		''' customer.
		''' </summary>
		<NotMapped>
		<JsonIgnore>
		Public Shared Property TrialPeriodInDays() As Integer
			Get
				Return _TrialPeriodInDays

			End Get
			Set(value As Integer)
				_TrialPeriodInDays = value
			End Set
		End Property
		Public Property Geolocation As String
		Public Property AzureCloud As AzureCloudType?
		Public Property ConnectorsGroupName As String
		Public Property ConnectorsRegisterDate As Date?
		Public Property ConnectorsApplySignaturesToInternal As Boolean?
		Public Property RunCiSign As Boolean = False

		Public Property ReportSendTo As String
		Public Property ReportSenfFrom As String
		Public Property ReportForceSendOnError As Boolean?
		Public Property ReportPerMessage As Integer?
		Public Property ReportAttachOriginalMessage As Boolean?
		Public Property ReportOnlySendersEnabled As Boolean?
		Public Property ReportOnlySenders As String


		Public Property CompanyName As String
		Public Property City As String
		Public Property Address1 As String
		Public Property Address2 As String
		Public Property Address3 As String
		Public Property State As String
		Public Property PostCode As String
		Public Property VatId As String
		Public Property CountryId As Integer?
		Public Property Country As Country
		Public Property WebCode As String
		Public Property affiliateID As Integer?
		Public Property IsAffiliate As Boolean?

		Public Property CSPIban As String
		Public Property CSPBank As String
		Public Property CSPAccountOwner As String
		Public Property CSPPayoutReference As String
		Public Property CSPPayoutMethod As CSPPayoutMethodType = CSPPayoutMethodType.NotSelected

		Public Property LoadThumbnails As Boolean = False

		Public Property MessageUpdaterMode As MessageUpdaterModeType = MessageUpdaterModeType.Standard
		Public Property ForceAllExternalOnRuleProcess As Boolean = False
		Public Property UpdaterRegisteredDate As Date?
		Public Property MicrosoftTenantId As String
		Public Property MSGCloudAppTokenRegisteredDate As Date?

		Public Property MSGUpdaterTokenRegisteredDate As Date?
		Public Property MSGOOFLiteTokenRegisteredDate As Date?
		Public Property MSGOOFManagerTokenRegisteredDate As Date?
		Public Property MSGArchiveTokenRegisteredDate As Date?
		Public Property UpdateRoamingSignatures As Boolean = False

		''' <summary>
		''' This and the following four flags are derived only from whether the matching
		''' registration date is set. Set or clear the date to change them; they are not stored
		''' themselves.
		''' </summary>
		<NotMapped>
		<JsonIgnore>
		Public ReadOnly Property MSGCloudAppTokenRegistered() As Boolean
			Get
				Return MSGCloudAppTokenRegisteredDate.HasValue
			End Get
		End Property
		<NotMapped>
		<JsonIgnore>
		Public ReadOnly Property MSGUpdaterTokenRegistered() As Boolean
			Get
				Return MSGUpdaterTokenRegisteredDate.HasValue
			End Get
		End Property
		<NotMapped>
		<JsonIgnore>
		Public ReadOnly Property MSGOOFLiteTokenRegistered() As Boolean
			Get
				Return MSGOOFLiteTokenRegisteredDate.HasValue
			End Get
		End Property
		<NotMapped>
		<JsonIgnore>
		Public ReadOnly Property MSGOOFManagerTokenRegistered() As Boolean
			Get
				Return MSGOOFManagerTokenRegisteredDate.HasValue
			End Get
		End Property
		<NotMapped>
		<JsonIgnore>
		Public ReadOnly Property MSGArchiveTokenRegistered() As Boolean
			Get
				Return MSGArchiveTokenRegisteredDate.HasValue
			End Get
		End Property

		Public Overridable Property Users() As ICollection(Of UserBasicProfile)
		''' <summary>
		''' Collections and all eight service states are created first, so later code can set their
		''' fields without null checks.
		''' </summary>
		Sub New()
			Users = New List(Of UserBasicProfile)
			CloudPortalServiceState = New ServiceState
			MainServiceState = New ServiceState
			CampaignServiceState = New ServiceState
			CiSignServiceState = New ServiceState
			OutOfOfficeServiceState = New ServiceState
			OoFLiteServiceState = New ServiceState
			ExtendRuleServiceState = New ServiceState
			ArchiveServiceState = New ServiceState

			' The portal starts as a trial whose end and stop dates both fall TrialPeriodInDays
			' after now. With the default of 14, both are 14 days ahead.
			CloudPortalServiceState.RegistrationDate = Date.UtcNow
			CloudPortalServiceState.State = ServiceStateType.Trial
			CloudPortalServiceState.EndOfTrialDate = Date.UtcNow.AddDays(TrialPeriodInDays)
			CloudPortalServiceState.ServiceStopAtDate = Date.UtcNow.AddDays(TrialPeriodInDays)

			' The main service copies the portal's registration and trial-end dates but is active
			' with no stop date.
			MainServiceState.RegistrationDate = CloudPortalServiceState.RegistrationDate
			MainServiceState.State = ServiceStateType.Active
			MainServiceState.EndOfTrialDate = CloudPortalServiceState.EndOfTrialDate
			MainServiceState.ServiceStopAtDate = Nothing

			CampaignServiceState.State = ServiceStateType.Unregistered
			CiSignServiceState.State = ServiceStateType.Unregistered
			OoFLiteServiceState.State = ServiceStateType.Unregistered
			ExtendRuleServiceState.State = ServiceStateType.Unregistered
			OutOfOfficeServiceState.State = ServiceStateType.Unregistered
			ArchiveServiceState.State = ServiceStateType.Unregistered

			ReportForceSendOnError = True
			ReportPerMessage = 0
			ReportOnlySendersEnabled = False
			AzureCloud = AzureCloudType.AzureCloud
			Geolocation = "geo.hosting.example"
			' Field initializers run before this body, so UniqueCertificateDomainName is already
			' empty here and the DomainIgnore getter will not merge anything.
			DomainIgnore = String.Empty
			Discount = 0
			LastConnectorsGroupName = String.Empty
			PaymentIntervall = PaymentIntervallType.Monthly
		End Sub


		Public Overrides Function ToString() As String
			' Interpolation turns a null CompanyName into an empty string rather than Nothing.
			Return $"{CompanyName}"
		End Function
		<NotMapped>
		<JsonIgnore>
		Public ReadOnly Property LogDetails As String
			Get

				Return $"CustomerID: {Id}; Company: {CompanyName};"
			End Get
		End Property
		Private _domainIgnore As String = String.Empty
		Public Property DomainIgnore As String
			Get
				' Reading this property can change the stored value: a non-empty certificate
				' domain is written in if the list lacks it. The check is a case-insensitive
				' substring test. For example, "x.com;" with "cert.net" becomes "x.com;cert.net",
				' with the trailing semicolon trimmed before joining.
				If Not String.IsNullOrEmpty(UniqueCertificateDomainName) Then
					If String.IsNullOrEmpty(_domainIgnore) Then
						_domainIgnore = UniqueCertificateDomainName
					ElseIf Not _domainIgnore.ToLower.Contains(UniqueCertificateDomainName.ToLower) Then
						_domainIgnore = $"{_domainIgnore.TrimEnd(";"c)};{UniqueCertificateDomainName}"
					End If
				End If
				Return _domainIgnore
			End Get
			Set(value As String)
				' The setter stores the value unchanged; the certificate domain is re-added on the
				' next read.
				_domainIgnore = value
			End Set
		End Property
		Public Property LastConnectorsGroupName As String
		Public Property InternalDomainList As String
		Public Property PaymentIntervall As PaymentIntervallType = PaymentIntervallType.Monthly
		Public Property UniqueCertificateDomainName As String = String.Empty
		Public Property UniqueCertificateValidUntil As Date?
		Public Function Clone() As Object Implements ICloneable.Clone

			' Serializes the whole object graph, including Users, Country and service states, so
			' each must be marked serializable or Serialize throws.
			Dim binFormatter As New BinaryFormatter
			Dim mStream As MemoryStream = MemoryUtils.GetMemoryStream()
			Using mStream
				binFormatter.Serialize(mStream, Me)
				' Rewinds the stream so Deserialize reads from the start of what was just written.
				mStream.Position = 0
				Clone = binFormatter.Deserialize(mStream)
			End Using

		End Function
	End Class
End Namespace
