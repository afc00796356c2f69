' Keeps a customer dictionary shared by all requests and reloads it through
' UserFromAnyWhereBase.LoadCustomersTable once the cached copy is more than five minutes old.
' RefreshCustomerList forces that reload at any time. Application_Start creates the logs folder
' and opens a log file named after the start day. It then reads EWS settings from the XML file
' named in the XmlFilePath app setting and starts the clsWebService timers with credentials built
' from those settings. SetNlogLogLevel changes NLog rules at run time, and the remaining handlers
' do nothing.
Imports System.Configuration
Imports System.Net
Imports System.IO
Imports galnetix.Data.Models
Imports NLog
Imports NLog.Config

Public Class Global_asax
    Inherits System.Web.HttpApplication

    Shared Log As NLog.Logger = NLog.LogManager.GetLogger("Global_asax")
    Dim CurrentLogLevel As LogLevel = LogLevel.Debug

    ''' <summary>
    ''' Because this starts at Date.MinValue, the first read of the getter loads _customersList.
    ''' It is Nothing until a load succeeds.
    ''' </summary>
    Private Shared _customersRefreshDateTime As Date = Date.MinValue
    Private Shared _customersList As Dictionary(Of String, Customer)

    Public Shared ReadOnly Property customersList As Dictionary(Of String, Customer)
        Get
            ' Example: after a load at 10:00, a read at 10:04 compares against 09:59, so the cache
            ' is used. A read at 10:06 compares against 10:01, so the list reloads. If the load
            ' throws, the exception reaches the caller and the timestamp stays old, so the next
            ' read tries again.
            If _customersRefreshDateTime < Now.AddMinutes(-5) Then
                _customersList = UserFromAnyWhereBase.LoadCustomersTable()
                _customersRefreshDateTime = Now
                Log.Info("RefreshCustomerList: Loaded to cache.")
            Else
                Log.Info("RefreshCustomerList: Loaded from cache.")
            End If
            Return _customersList
        End Get
    End Property

    ''' <summary>
    ''' Reloads whatever the cache's age. A failure is swallowed and returns False, which keeps the
    ''' previous list and timestamp.
    ''' </summary>
    Public Shared Function RefreshCustomerList() As Boolean
        Try
            _customersList = UserFromAnyWhereBase.LoadCustomersTable()
            _customersRefreshDateTime = Now
            Return True
        Catch e As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' NLog ordinals run from 0 (Trace) to 5 (Fatal). Each rule is first cleared of every level,
    ''' then given the chosen level and all levels above it. For example, Warn (3) enables Warn,
    ''' Error and Fatal.
    ''' </summary>
    Private Shared Sub SetNlogLogLevel(ByVal level As LogLevel)
        If level = LogLevel.Off Then
            LogManager.DisableLogging()
        Else
            If Not LogManager.IsLoggingEnabled Then LogManager.EnableLogging()
            ' Disable all levels below.
            For Each rule As LoggingRule In LogManager.Configuration.LoggingRules
                For ordinal = 0 To 5
                    rule.DisableLoggingForLevel(LogLevel.FromOrdinal(ordinal))
                Next
                For ordinal = level.Ordinal To 5
                    rule.EnableLoggingForLevel(LogLevel.FromOrdinal(ordinal))
                Next
            Next
        End If
        ' Without this call, loggers that already exist, such as the shared Log field, would keep
        ' their old levels.
        LogManager.ReconfigExistingLoggers()
    End Sub

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        Dim strXmlFileOutlook As String
        ' Logpath für Logdateien
        Dim logpath As String = HttpContext.Current.Server.MapPath("~/logs")
        Try
            If (Not Directory.Exists(logpath)) Then
                Directory.CreateDirectory(logpath)
            End If
            ' Any failure here is written only to the page trace, and only if tracing is on.
            ' Startup still continues.
            CILogger.ConfigureOOFLog(System.Web.HttpContext.Current.Server.MapPath("~/logs/" & Now.ToString("yyyy-MM-dd") & "_ci-oof-web.log"), False)

        Catch ex As Exception
            If (HttpContext.Current.Trace.IsEnabled) Then
                HttpContext.Current.Trace.Write(ex.ToString)
            End If
        End Try

        strXmlFileOutlook = ConfigurationManager.AppSettings("XmlFilePath")
        ' A missing setting or file skips timer setup without logging anything.
        If Not String.IsNullOrEmpty(strXmlFileOutlook) AndAlso File.Exists(strXmlFileOutlook) Then
            Try
                Dim settings As clsEwsSettings = clsEwsSettings.InitFromXml(strXmlFileOutlook)
                Dim mycreds = New NetworkCredential(settings.User, settings.Password, settings.Domain)

                ' Any error while reading settings or starting the timers is logged, and the
                ' application still starts.
                clsWebService.InitTimer(settings.EWSServerUrl, settings.ExchangeServer, mycreds, settings.UseSSL2010)

                Log.Debug("Application_Start: Init EWS timers successful.")
            Catch ex As Exception
                Log.Error(ex, "Application_Start: Error on init timer.")
            End Try
        End If
    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session is started
    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires at the beginning of each request
    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires upon attempting to authenticate the use
    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when an error occurs
    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session ends
    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application ends
    End Sub

End Class
