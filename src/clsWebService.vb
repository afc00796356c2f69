' Manages Exchange Web Services connections. A process-wide keep-alive timer and two shared
' services sit alongside per-instance state for reading appointments. InitTimer builds up to two
' shared Service objects from bare host names or full URLs, then starts one 60-second timer whose
' handler reads each service's Inbox folder and logs, but swallows, any failure. Each instance
' copies credentials in its constructor and then calls InitProperties. InitProperties builds the
' property list that Service_Get_Item_Appointment hands to GetItem, so that list exists before any
' item is read.
Imports System.ComponentModel
Imports System.Threading
Imports System.Timers
Imports System.Web.Services.Protocols
Imports Independentsoft.Exchange
Imports System.Security.Cryptography.X509Certificates
Imports System.Net
Imports System.Security.Authentication

Imports System.Net.Security

Imports System.Dynamic
Imports NLog
Imports OofTenantAssignment
Imports System.Xml
Imports System.Net.Http

Imports System.Web.Services
Imports System.Web
Imports System.ServiceModel
Imports Independentsoft.Exchange.Extensions
Imports System.Xml.XPath

Imports Independentsoft.Exchange.WellknownEmailAddresses


Partial Public Class clsWebService
    Private Log As Logger = LogManager.GetLogger("clsWebService")

    Const _Tls12 As SslProtocols = SslProtocols.Tls12
    Const Tls12 As SecurityProtocolType = SecurityProtocolType.Tls12
    Const xmlFormattingExchange As Formatting = Formatting.None


    Public Event BgwInfo As BgwInfoEventHandler
    Public Event ReadDone As ReadDoneEventHandler




    ''' <summary>
    ''' These timer fields are shared by the whole process, not held per instance. InitTimer creates
    ''' each only while it is Nothing, so a later call with other URLs keeps the services built
    ''' first.
    ''' </summary>
    Private Shared serviceTimer As Timers.Timer = Nothing
    Private Shared serviceTimerEwsService As Service = Nothing
    Private Shared serviceTimerExchangeService As Service = Nothing
    ''' <summary>
    ''' Shared timer code writes to its own named logger, separate from the per-instance one.
    ''' </summary>
    Private Shared TimerLog As Logger = LogManager.GetLogger("clsWebServiceTimer")


    ''' <summary>
    ''' The three Try blocks are independent, so a failure building one service still lets the other
    ''' service and the timer be set up. Repeated calls are harmless because each piece is created
    ''' only once.
    ''' </summary>
    Public Shared Sub InitTimer(ewsUrl As String, exchangeUrl As String, credentials As ICredentials, useSsl As Boolean)
        Try
            If ((Not String.IsNullOrEmpty(ewsUrl)) AndAlso (serviceTimerEwsService Is Nothing)) Then
                If Not ewsUrl.Contains("http") Then
                    ewsUrl = String.Format("{0}://{1}/ews/Exchange.asmx", IIf(useSsl, "https", "http"), ewsUrl)
                End If
                serviceTimerEwsService = New Service(ewsUrl, credentials)
                TimerLog.Debug(String.Format("InitTimer for ewsUrl {0} successful.", ewsUrl))
            End If
        Catch ex As Exception
            TimerLog.[Error](ex, "InitTimer: Error on EWSServerUrl.")
        End Try
        Try
            ' The second service is skipped when exchangeUrl is empty or equals ewsUrl ignoring
            ' case. Here ewsUrl is the value left after any rewriting in the block above.
            If ((Not String.IsNullOrEmpty(exchangeUrl)) AndAlso (Not String.Equals(ewsUrl, exchangeUrl, StringComparison.InvariantCultureIgnoreCase))) Then
                If ((serviceTimerExchangeService Is Nothing)) Then
                    If Not exchangeUrl.Contains("http") Then
                        exchangeUrl = String.Format("{0}://{1}/ews/Exchange.asmx", IIf(useSsl, "https", "http"), exchangeUrl)
                    End If
                    serviceTimerExchangeService = New Service(exchangeUrl, credentials)
                    TimerLog.Debug(String.Format("InitTimer for exchangeUrl {0} successful.", exchangeUrl))
                End If
            End If
        Catch ex As Exception
            TimerLog.[Error](ex, "InitTimer: Error on ExchangeServer.")
        End Try
        Try
            If serviceTimer Is Nothing Then
                ' The interval is in milliseconds, so the handler fires every 60 seconds. It
                ' repeats because AutoReset defaults to True.
                serviceTimer = New Timers.Timer(60000)
                AddHandler serviceTimer.Elapsed, AddressOf ServiceTimerEvent
                serviceTimer.Start()
            End If
        Catch ex As Exception
            TimerLog.[Error](ex, "InitTimer: Error on starting timer.")
        End Try
    End Sub
    ''' <summary>
    ''' This runs on a thread-pool thread per tick, so a slow GetFolder can overlap the next tick.
    ''' Each service has its own Try, so one failing server does not stop the other from being
    ''' polled. Errors are logged and never rethrown.
    ''' </summary>
    Private Shared Sub ServiceTimerEvent(sender As Object, e As ElapsedEventArgs)
        Try
            If serviceTimerEwsService IsNot Nothing Then
                serviceTimerEwsService.GetFolder(StandardFolder.Inbox)
                TimerLog.Debug(String.Format("ServiceTimerEvent: GetFolder event for serviceTimerEwsService successful.", New Object() {}))
            End If
        Catch ex As Exception
            TimerLog.Error("ServiceTimerEvent->serviceTimerEwsService: " + ex.ToString())
        End Try
        Try
            If serviceTimerExchangeService IsNot Nothing Then
                serviceTimerExchangeService.GetFolder(StandardFolder.Inbox)
                TimerLog.Debug(String.Format("ServiceTimerEvent: GetFolder event for serviceTimerExchangeService successful.", New Object() {}))
            End If
        Catch ex As Exception
            TimerLog.Error("ServiceTimerEvent->serviceTimerExchangeService: " + ex.ToString())
        End Try
    End Sub

#Region "New / Init"
    ''' <summary>
    ''' Both constructors copy the credentials and finish with InitProperties, so every instance has
    ''' propertyPaths ready before Service_Get_Item_Appointment can run.
    ''' </summary>
    Public Sub New(cSettings As Settings, bUseWIA As Boolean)
        User = cSettings.User
        Password = cSettings.Password
        Domain = cSettings.Domain
        UseWIAWebService = bUseWIA

        Log.Debug("gsettings: 1")

        InitProperties()
    End Sub

    Public Sub New(sUser As String, sPassword As String, sDomain As String, bUseWia As Boolean, debugMode As Boolean, bAuthUser As Boolean)

        User = sUser
        Password = sPassword
        Domain = sDomain
        UseWIAWebService = bUseWia

        InitProperties()
    End Sub

    ''' <summary>
    ''' Starts with 15 built-in item and appointment properties, then the loop below adds 10 custom
    ''' ones, giving 25 entries in propertyPaths.
    ''' </summary>
    Private Sub InitProperties()
        propertyPaths = New List(Of PropertyPath)() From {
            ItemPropertyPath.Subject,
            ItemPropertyPath.Comment,
            AppointmentPropertyPath.Location,
            AppointmentPropertyPath.StartTime,
            AppointmentPropertyPath.EndTime,
            AppointmentPropertyPath.InstanceType,
            AppointmentPropertyPath.StartTimeZone,
            ItemPropertyPath.BodyPlainText,
            AppointmentPropertyPath.IsAllDayEvent,
            AppointmentPropertyPath.IsRecurring,
            AppointmentPropertyPath.Recurrence,
            AppointmentPropertyPath.RecurrenceEnd,
            AppointmentPropertyPath.RecurrenceId,
            AppointmentPropertyPath.RecurrencePattern,
            AppointmentPropertyPath.RecurrenceStart
        }
        ' Replacing the list here keeps myPropertyNames(i) pointing at the name just added in the
        ' loop. If earlier entries survived, index i would refer to an older name.
        myPropertyNames = New List(Of PropertyName)()
        Dim i As Integer = 0

        ' Adds ten custom string properties, galveno-oof-0 to galveno-oof-9, in PublicStrings.
        ' They are also appended to propertyPaths so GetItem returns them with the appointment.
        While (i <= 9)
            myPropertyNames.Add(New PropertyName("galveno-oof-" + i.ToString(), StandardPropertySet.PublicStrings, MapiPropertyType.String))
            propertyPaths.Add(myPropertyNames(i))
            i += 1
        End While
    End Sub

    ''' <summary>
    ''' Reads one item by id using propertyPaths, so returned appointments carry the ten custom
    ''' string properties. It returns Nothing when GetItem yields Nothing or a non-appointment item.
    ''' InitServiceMailbox runs outside the Try, so its exceptions reach the caller unwrapped.
    ''' </summary>
    Private Function Service_Get_Item_Appointment(itemID As ItemId) As Appointment
        InitServiceMailbox()
        Try
            Dim retval As Appointment = Nothing

            Dim result = myServiceService.GetItem(itemID, propertyPaths)

            If result IsNot Nothing Then
                If TypeOf (result) Is Appointment Then
                    retval = CType(result, Appointment)
                End If
            End If

            Return retval
        Catch ex As Exception
            ' Callers receive a plain Exception with the original message text; the original
            ' exception type is not kept.
            Throw New Exception(ex.Message)
        End Try
    End Function
#End Region


#Region "Properties"
    Public Property User() As String
        Get
            Return _user
        End Get
        Set(value As String)
            _user = value
        End Set
    End Property
    Dim _user As String

    Public Property Password() As String
        Get
            Return _password
        End Get
        Set(value As String)
            _password = value
        End Set
    End Property
    Dim _password As String

    Public Property Domain() As String
        Get
            Return _domain
        End Get
        Set(value As String)
            _domain = value
        End Set
    End Property
    Dim _domain As String

    Public Property UseWIAWebService() As Boolean
        Get
            Return _UseWIAWebService
        End Get
        Set(value As Boolean)
            _UseWIAWebService = value
        End Set
    End Property
    Dim _UseWIAWebService As Boolean

    Public Property CurrentServer() As String
        Get
            Return _CurrentServer
        End Get
        Set(ByVal value As String)
            _CurrentServer = value
        End Set
    End Property
    Dim _CurrentServer As String

    Public Property CurrentSettings() As Settings
        Get
            Return _CurrentSettings
        End Get
        Set(ByVal value As Settings)
            _CurrentSettings = value
        End Set
    End Property
    Dim _CurrentSettings As Settings

    ''' <summary>
    ''' Private, so only code inside this class reads or changes the last mailbox value.
    ''' </summary>
    Private Property LastMailBox() As String
        Get
            Return _lastMailBox
        End Get
        Set(ByVal value As String)
            _lastMailBox = value
        End Set
    End Property
    Dim _lastMailBox As String

#End Region
    ''' <summary>
    ''' Stays Nothing until InitProperties fills it; GetItem is given this list as its property set.
    ''' </summary>
    Dim propertyPaths As IList(Of PropertyPath)

    ''' <summary>
    ''' This initial empty list is replaced by InitProperties.
    ''' </summary>
    Dim myPropertyNames As New List(Of PropertyName)

    Public ewsService As Service

    Public ewsMailbox As Mailbox

    ''' <summary>
    ''' This is the Service that Service_Get_Item_Appointment reads from, after calling
    ''' InitServiceMailbox.
    ''' </summary>
    Public myServiceService As Service

    Dim myServiceMailbox As Mailbox

    Dim ewsDelegateService As Service

    Dim ewsDelegateMailbox As Mailbox

    ''' <summary>
    ''' These user lists start empty for each instance, so callers can add to them without a Nothing
    ''' check.
    ''' </summary>
    Public NotCompletedUsersDelete As New List(Of String)

    Public NotCompletedUsers As New List(Of String)

    ''' <summary>
    ''' The default work-life-balance folder name is held per instance and is private to this class.
    ''' </summary>
    Private WlbFolderName As String = "CI-Work-Life-Balance"

    Public NotCompletedUsersWLBDelete As New List(Of String)

    Public NotCompletedUsersWLB As New List(Of String)

    Private ReadOnly bKeepAlive As Boolean = False
End Class
