' Sets up NLog for the whole process and tags log lines with a process id and e-mail address.
' ConfigureOOFLog replaces the NLog configuration with one asynchronous, tab-separated file
' target. It then narrows the enabled levels to the level read from mySettingsOof, or to Debug
' when that cannot be read. SetLogPropertiesOOF stores the two values that the ProcessId and eMail
' columns read back from the mapped diagnostics context.
Imports NLog
Imports System.IO

''' <summary>
''' Nutzen Sie diese Funktion, für die Zuordnung von Variablen Inhalten z.B. eMail und ProcessID (GUID)
''' CILogger.SetLogPropertiesOOF(ProcessID, eMail)
''' 
''' Mit dieser Funktion stellen Sie sicher, dass die NLOG eine gültige Konfiguration vorfindet. 
''' CILogger.ConfigureOOFLog(LogFile)
''' </summary>
''' <remarks></remarks>
Public Class CILogger
    Inherits NLog.Logger

    Public Sub SetLogPropertiesOOF(ProcessId As String, eMail As String)
        'Nutzen sie diese Funktion, für die Zuordnung von Variablen Inhalten z.B. eMail und ProcessID (GUID)
        MappedDiagnosticsContext.Set("ProcessId", ProcessId)
        MappedDiagnosticsContext.Set("eMail", eMail)
    End Sub

    ''' <summary>
    ''' Sets the Nlog Configuration for Logging
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ConfigureOOFLog(sLogFileName As String, Optional ByVal modeExtend As Boolean = False)
        Dim fileTarget = New Targets.FileTarget
        fileTarget.FileName = sLogFileName
        fileTarget.CreateDirs = True
        fileTarget.AutoFlush = False
        fileTarget.ConcurrentWrites = True
        fileTarget.EnableFileDelete = True
        fileTarget.BufferSize = 20480

        Dim config = New Config.LoggingConfiguration()
        config.AddTarget("file", fileTarget)
        Dim layout As New NLog.Layouts.CsvLayout
        layout.Delimiter = Layouts.CsvColumnDelimiterMode.Tab
        layout.Columns.Add(New Layouts.CsvColumn With {.Name = "Time       ", .Layout = "${date:format=HH\:mm\:ss}"})
        layout.Columns.Add(New Layouts.CsvColumn With {.Name = "ProcessId           ", .Layout = "${mdc:item=ProcessId}"})
        layout.Columns.Add(New Layouts.CsvColumn With {.Name = "eMail               ", .Layout = "${mdc:item=eMail}"})
        If modeExtend Then
            layout.Columns.Add(New Layouts.CsvColumn With {.Name = "Source", .Layout = "${logger}"})
        End If

        layout.Columns.Add(New Layouts.CsvColumn With {.Name = "Message", .Layout = "${message} ${exception:format=tostring} ${exception:format=stacktrace}"})

        fileTarget.Layout = layout

        ' Writes go through a background queue of at most 100000 events; once it is full, further
        ' events are dropped rather than blocking the caller.
        Dim wrapper = New Targets.Wrappers.AsyncTargetWrapper(fileTarget, queueLimit:=100000, overflowAction:=Targets.Wrappers.AsyncTargetWrapperOverflowAction.Discard)

        Dim rule = New Config.LoggingRule("*", LogLevel.Debug, wrapper)
        config.LoggingRules.Add(rule)

        ' Assigning the configuration replaces any earlier one, and it must happen before
        ' SetNlogLogLevel, which walks LogManager.Configuration.LoggingRules.
        LogManager.Configuration = config

        Dim MAIN_LoggingLevel As LogLevel = LogLevel.Debug
        Dim INI_Loglevel = LogLevel.Debug
        ' A missing settings object, or a failure while reading or converting INI_Loglevel, leaves
        ' the level at Debug.
        Try
            If mySettingsOof Is Nothing Then
                INI_Loglevel = LogLevel.Debug
            Else
                INI_Loglevel = LogLevel.FromOrdinal(mySettingsOof.INI_Loglevel)
            End If
            MAIN_LoggingLevel = INI_Loglevel
        Catch ex As Exception
            MAIN_LoggingLevel = LogLevel.Debug
        End Try
        SetNlogLogLevel(MAIN_LoggingLevel)
    End Sub

    Private Shared Sub SetNlogLogLevel(level As LogLevel)
        If level = LogLevel.Off Then
            LogManager.DisableLogging()
        Else
            If Not LogManager.IsLoggingEnabled() Then
                LogManager.EnableLogging()
            End If

            ' Each rule is reset to exactly the range from level up to Fatal (ordinals 0 Trace to
            ' 5 Fatal); for Info, ordinal 2, Info, Warn, Error and Fatal stay on. This overrides
            ' the Debug minimum given to the rule, so a Trace setting enables Trace too.
            For Each rule In LogManager.Configuration.LoggingRules
                For i = 0 To 5
                    rule.DisableLoggingForLevel(LogLevel.FromOrdinal(i))
                Next
                For i = level.Ordinal To 5
                    rule.EnableLoggingForLevel(LogLevel.FromOrdinal(i))
                Next
            Next
        End If
        ' Pushes the changed rules to loggers that already exist.
        LogManager.ReconfigExistingLoggers()
    End Sub
End Class
