' Saves application options to an XML file and loads them back. XMLWriterOof takes a
' clsTorriLorSettings instance and several values held in gSettings.GlobalSettings, and writes
' them as a flat list of Option elements under one Optionen root, each element carrying a single
' name/value attribute; six Exchange and EWS values pass through CryptEncrypt.PassWord_Crypt
' first. XMLReaderOof reads the same file node by node and sends each attribute, by name, either
' into a fresh settings object or straight into gSettings.GlobalSettings; the same six names pass
' through PassWord_EnCrypt. When a conversion throws, the reader substitutes a fixed default.
' Because the reader matches attributes by name, the order the writer emits options in does not
' affect loading, but both methods must agree on every attribute name.
Imports System.Xml
Imports System.IO
Imports System.Text

''' <summary>
''' Has no instance state: both public functions and the logger are Shared, so callers use
''' clsOoFXML.XMLWriterOof and clsOoFXML.XMLReaderOof without creating an object.
''' </summary>
Public Class clsOoFXML

    ''' <summary>
    ''' Shared NLog logger. Only XMLReaderOof writes to it, for DefineLanguage values it cannot
    ''' split and for attributes found on elements other than Option.
    ''' </summary>
    Shared Log As NLog.Logger = NLog.LogManager.GetLogger("clsOoFXML")


    ''' <summary>
    ''' Empty constructor, kept because nothing here needs per-instance setup.
    ''' </summary>
    Public Sub New()

    End Sub

    'Writing (save changes)
    Public Shared Function XMLWriterOof(ByVal IniFile As String, ByVal settings As clsTorriLorSettings) As Boolean

        ' The method returns True once the whole file is written and closed. Any failure is
        ' rethrown instead, so callers never receive False from this method.
        Dim RetValue As Boolean

        ' Declared outside the Try so the Finally block can still close a writer that was opened
        ' before an exception occurred.
        Dim writer As XmlTextWriter = Nothing

        ' One Try covers everything from opening the file to the final Close. Any failure,
        ' including a Nothing settings argument, reaches the single Catch below.
        Try
            ' UnicodeEncoding built with its default constructor writes UTF-16 little-endian with
            ' a byte order mark. The XML declaration records that encoding, so XmlTextReader
            ' detects it when the file is loaded.
            Dim unicode As New UnicodeEncoding()

            ' Creates IniFile or truncates an existing one as soon as this succeeds. If a later
            ' step fails, the file holds only the part written so far, not the previous contents.
            writer = New XmlTextWriter(IniFile, unicode)

            ' Indentation puts each Option on its own line. XMLReaderOof has no case for the
            ' whitespace nodes this adds, so they do not affect loading.
            writer.Formatting = Formatting.Indented
            writer.Indentation = 4

            ' Emits the XML declaration, which must come before the single root element opened
            ' next.
            writer.WriteStartDocument()
            'Root Notiz!! Nur einmal anwenden!!
            writer.WriteStartElement("Optionen")

            ' Each setting becomes its own empty Option element whose one attribute is named after
            ' the setting, here DatabasePath with settings.INI_DatabasePath as its value.
            writer.WriteStartElement("Option")
            writer.WriteAttributeString("DatabasePath", settings.INI_DatabasePath)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("PathToServerExecutable", settings.INI_PathToServerExecutable)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("OtherLoginDomain", settings.INI_otherLoginDomain)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("LanguageSelection", settings.INI_Languageselection)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("AllUsersGroup", settings.INI_AllUsersGroup)
            writer.WriteEndElement()

            ' Declared here but created only just before the Exchange block, which is the first
            ' place any value passes through it.
            Dim Encrypter As CryptEncrypt

            ' Writes one numbered attribute per language: index 0 becomes DefineLanguage1, index 1
            ' becomes DefineLanguage2, and so on. An empty list writes no language attributes.
            For i As Integer = 0 To settings.INI_DefineLanguage.Count - 1
                writer.WriteStartElement("Option")
                ' The value joins Recognition and Description with a semicolon, e.g. Recognition
                ' de and Description Deutsch give de;Deutsch. The reader splits on semicolons and
                ' keeps only parts 0 and 1, so text after a second semicolon is not restored.
                writer.WriteAttributeString("DefineLanguage" & CStr(i + 1), settings.INI_DefineLanguage(i).Recognition & ";" & settings.INI_DefineLanguage(i).Description)
                writer.WriteEndElement()
            Next

            writer.WriteStartElement("Option")
            ' Written exactly as stored. Mapping empty, deutsch or english values to de or en
            ' happens only when reading.
            writer.WriteAttributeString("StartupLanguage", settings.INI_StartUpLanguage)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            ' Stored as plain attribute text. Only the Exchange block further down passes values
            ' through PassWord_Crypt.
            writer.WriteAttributeString("SQLConnection", settings.INI_SQLConnection)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("FormatStringCulture", settings.INI_FormatStringCulture)
            writer.WriteEndElement()


            writer.WriteStartElement("Option")
            ' This _DE group and the _EN group below carry the same four fields, ForwardTo,
            ' cbDeliverAndRedirect, cbfwdInfoOnly and Note, one set per suffix. The reader keeps
            ' all eight as strings.
            writer.WriteAttributeString("ForwardTo_DE", settings.INI_ForwardTo_DE)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("cbDeliverAndRedirect_DE", settings.INI_cbDeliverAndRedirect_DE)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("cbfwdInfoOnly_DE", settings.INI_cbfwdInfoOnly_DE)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("Note_DE", settings.INI_Note_DE)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ForwardTo_EN", settings.INI_ForwardTo_EN)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("cbDeliverAndRedirect_EN", settings.INI_cbDeliverAndRedirect_EN)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("cbfwdInfoOnly_EN", settings.INI_cbfwdInfoOnly_EN)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("Note_EN", settings.INI_Note_EN)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ADController", settings.INI_ADController)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            ' Boolean options are written with ToString, which gives True or False. That is the
            ' text Convert.ToBoolean accepts when the reader parses them back.
            writer.WriteAttributeString("NoExchange", settings.INI_NoExchange.ToString())
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("NoActiveDirectory", settings.INI_NoActiveDirectory.ToString())
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("DebugMode", settings.INI_DebugMode.ToString())
            writer.WriteEndElement()

            writer.WriteStartElement("Option")

            ' Written as decimal text. The reader parses it with Convert.ToInt32 and falls back to
            ' 2 when the text is not a valid Int32.
            writer.WriteAttributeString("Loglevel", settings.INI_Loglevel.ToString())
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("HideUserDialogLogin", settings.INI_HideUserDialogLogin.ToString())
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("UpdateCheckAuto", settings.INI_UpdateCheckAuto.ToString())
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            ' Written as decimal text. On load, a value that fails Convert.ToInt32 becomes -1.
            writer.WriteAttributeString("FixExchangeVersion", settings.INI_FixExchangeVersion.ToString())
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            ' Always the literal 5, independent of settings.INI_INIVersion. Whatever number a
            ' loaded file had is replaced by 5 on the next save.
            writer.WriteAttributeString("INIVersion", "5")
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            ' This option and the Exchange and EWS values further down come from
            ' gSettings.GlobalSettings, not from the settings argument. The globals must therefore
            ' hold the current values before this method is called.
            writer.WriteAttributeString("ExchangeSrvVersion", gSettings.GlobalSettings.ExchangeSrvVersion)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            ' Also taken from the globals. The reader sets this global to True when the text is
            ' not a valid Boolean.
            writer.WriteAttributeString("UseSSL2010", gSettings.GlobalSettings.UseSSL2010.ToString())
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ProxyServerUser", settings.INI_ProxyServerUser)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            ' Proxy values are written and read back as plain strings. Only the Exchange block
            ' below passes values through CryptEncrypt.
            writer.WriteAttributeString("ProxyServerPass", settings.INI_ProxyServerPass)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ProxyProtocol", settings.INI_ProxyProtocol)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("ProxyServer", settings.INI_ProxyServer)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            ' ProxyPort is stored as text and the reader keeps it as a string, so no numeric range
            ' is checked on either side.
            writer.WriteAttributeString("ProxyPort", settings.INI_ProxyPort)
            writer.WriteEndElement()

            ' One CryptEncrypt instance serves all six transformed values below.
            Encrypter = New CryptEncrypt

            'neu exchange

            writer.WriteStartElement("Option")
            ' Each of the six attributes ExchangeServer, User, Password, Domain, EWSMail and
            ' EWSServerUrl holds PassWord_Crypt output rather than the raw global. XMLReaderOof
            ' passes the same six names through PassWord_EnCrypt before assigning them back into
            ' gSettings.GlobalSettings.
            writer.WriteAttributeString("ExchangeServer", Encrypter.PassWord_Crypt(gSettings.GlobalSettings.ExchangeServer))
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("User", Encrypter.PassWord_Crypt(gSettings.GlobalSettings.User))
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("Password", Encrypter.PassWord_Crypt(gSettings.GlobalSettings.Password))
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("Domain", Encrypter.PassWord_Crypt(gSettings.GlobalSettings.Domain))
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("EWSMail", Encrypter.PassWord_Crypt(gSettings.GlobalSettings.EWSMail))
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("EWSServerUrl", Encrypter.PassWord_Crypt(gSettings.GlobalSettings.EWSServerUrl))
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            ' EWSSettingsUrl is the one value in this group written without PassWord_Crypt. This
            ' matches the reader, which assigns it with Convert.ToString.
            writer.WriteAttributeString("EWSSettingsUrl", gSettings.GlobalSettings.EWSSettingsUrl)
            writer.WriteEndElement()

            'total Cloud

            writer.WriteStartElement("Option")
            ' Cloud block, taken from settings. On load, AutoDiscover, CloudISV and CloudUAO are
            ' also copied into gSettings.GlobalSettings members.
            writer.WriteAttributeString("CloudMode", settings.INI_CloudMode.ToString())
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CloudServerUser", settings.INI_CloudServerUser)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CloudServerPass", settings.INI_CloudServerPass)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CloudServerDomain", settings.INI_CloudServerDomain)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CloudServerServer", settings.INI_CloudServerServer)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CloudGroup", settings.INI_CloudGroup)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            ' On load this value also sets gSettings.GlobalSettings.MultiServer, and unparsable
            ' text makes both True.
            writer.WriteAttributeString("AutoDiscover", settings.INI_AutoDiscover.ToString())
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CloudWCC", settings.INI_CloudWCC)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CloudWCI", settings.INI_CloudWCI)
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            ' On load this is mirrored into GlobalSettings.IsCIPVerified, and CloudUAO below into
            ' GlobalSettings.UseOauth.
            writer.WriteAttributeString("CloudISV", settings.INI_CloudISV.ToString())
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CloudUAO", settings.INI_CloudUAO.ToString())
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            writer.WriteAttributeString("CloudAIC", settings.INI_CloudAIC.ToString())
            writer.WriteEndElement()

            writer.WriteStartElement("Option")
            ' Last option written. On load it also assigns the UseTLS12 member when the text
            ' parses.
            writer.WriteAttributeString("UseTLS12", settings.INI_UseTLS12.ToString())
            writer.WriteEndElement()

            ' Closes the Optionen root. Every Option above was already closed by its own
            ' WriteEndElement, so the root is the only element still open.
            writer.WriteEndElement()

            ' Close flushes the buffered XML to the file and releases the handle. Without it, the
            ' end of the document may never reach disk.
            writer.Close()

            ' Clearing the reference stops the Finally block from closing the same writer a second
            ' time.
            writer = Nothing

            ' Reached only when every write and the close have succeeded.
            RetValue = True
        Catch e As Exception
            ' Wraps the failure in a plain Exception that carries only the message text. Callers
            ' must therefore catch Exception rather than IO- or XML-specific types.
            Throw New Exception(e.Message)
        Finally
            ' Runs only when an exception left the writer open. It closes whatever was written so
            ' far and releases the file handle.
            If writer IsNot Nothing Then writer.Close()
        End Try

        Return RetValue

    End Function

    ''' <summary>
    ''' Builds a new clsTorriLorSettings from IniFile. As a side effect it also sets several
    ''' gSettings.GlobalSettings members directly, and those are not in the returned object. A
    ''' missing or malformed file raises an exception out of this method. Globals already assigned
    ''' before the failing point keep their new values.
    ''' </summary>
    Public Shared Function XMLReaderOof(ByVal IniFile As String) As clsTorriLorSettings

        ' Holds the name of the element whose attributes are being walked. MoveToNextAttribute
        ' changes reader.Name, so the element name must be captured before the attribute loop
        ' starts.
        Dim Elementname As String
        Dim AttribName As String
        Dim Attribvalue As String

        ' A fresh object is built on every call. Any option absent from the file keeps whatever
        ' value clsTorriLorSettings assigns on construction.
        Dim settings As New clsTorriLorSettings


        ' Empties the language list first, so it ends up holding only the DefineLanguage entries
        ' found in this file, in file order.
        settings.INI_DefineLanguage.Clear()

        ' One CryptEncrypt instance is used for the six Exchange and EWS attributes.
        Dim Decrypter As New CryptEncrypt
        'Create an XML reader for this file.
        Dim reader As XmlReader = New XmlTextReader(IniFile) With {.DtdProcessing = DtdProcessing.Ignore, .XmlResolver = Nothing}
        ' This Try has only a Finally. Per-attribute conversion failures are handled by the inner
        ' Try blocks, while reader-level errors pass through to the caller after the reader is
        ' closed.
        Try

        ' Read advances one node at a time through the whole document. It returns False at end of
        ' file and throws on malformed XML, which stops parsing partway.
        Do While (reader.Read())

            ' Only Element nodes carry data. Text and Comment nodes are only echoed to the
            ' console, and every other node type, including whitespace from indentation, falls
            ' through with no action.
            Select Case reader.NodeType

                ' Attributes are read while the reader sits on the element's start tag, before
                ' Read moves past it.
                Case XmlNodeType.Element
                    Console.WriteLine("Es folgt ein Element vom Typ " & reader.Name)
                    Elementname = reader.Name
                    ' Elements without attributes are skipped entirely, such as the Optionen root
                    ' in files written by XMLWriterOof.
                    If (reader.AttributeCount > 0) Then

                        ' Moves the reader onto each attribute in turn. The next Read call
                        ' continues with the node after this element.
                        While (reader.MoveToNextAttribute())
                            ' Echoes each attribute to the console, replacing the value with ***
                            ' whenever the lower-cased attribute name contains pass. This covers
                            ' Password, ProxyServerPass and CloudServerPass; other values,
                            ' including User, print as they appear in the file.
                            Console.WriteLine("Feldname: " & reader.Name & " -> Feldwert: " & If(reader.Name.ToLower().Contains("pass"), "***", reader.Value))
                            AttribName = reader.Name
                            Attribvalue = reader.Value

                            ' The element name is compared in lower case, so Option, OPTION and
                            ' option are all accepted.
                            Select Case Elementname.ToLower
                                Case "option"

                                    ' Dispatches on the attribute name. Each branch converts the
                                    ' text, and its Catch supplies the fallback used when the
                                    ' conversion throws.
                                    Select Case AttribName

                                        Case "DatabasePath"


                                            Try
                                                ' Convert.ToString applied to a String returns that
                                                ' same text, so string options take the attribute
                                                ' value unchanged.
                                                settings.INI_DatabasePath = Convert.ToString(Attribvalue)

                                            Catch E As Exception
                                                settings.INI_DatabasePath = ""
                                            End Try


                                        Case "PathToServerExecutable"


                                            Try
                                                settings.INI_PathToServerExecutable = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_PathToServerExecutable = ""
                                            End Try


                                        Case "OtherLoginDomain"


                                            Try
                                                settings.INI_otherLoginDomain = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_otherLoginDomain = ""
                                            End Try


                                        Case "LanguageSelection"


                                            Try
                                                settings.INI_Languageselection = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_Languageselection = ""
                                            End Try



                                        Case "AllUsersGroup"

                                            Try
                                                settings.INI_AllUsersGroup = Convert.ToString(Attribvalue)
                                                ' Surrounding whitespace is removed, e.g. a value of
                                                ' space Staff space is stored as Staff.
                                                settings.INI_AllUsersGroup = settings.INI_AllUsersGroup.Trim()
                                            Catch E As Exception
                                                settings.INI_AllUsersGroup = "Alle Benutzer"
                                            End Try

                                            ' A value that is empty after trimming, such as three
                                            ' spaces, falls back to Alle Benutzer, the same result
                                            ' as a failed conversion.
                                            If settings.INI_AllUsersGroup.Trim() = String.Empty Then settings.INI_AllUsersGroup = "Alle Benutzer"


                                        Case "StartupLanguage"

                                            Try
                                                settings.INI_StartUpLanguage = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_StartUpLanguage = "de"
                                            End Try

                                            ' Maps an empty value to de, deutsch to de and english
                                            ' to en. Any other value, such as fr, is kept
                                            ' unchanged.
                                            If settings.INI_StartUpLanguage = "" Then
                                                settings.INI_StartUpLanguage = "de"
                                            Else
                                                If settings.INI_StartUpLanguage = "deutsch" Then
                                                    settings.INI_StartUpLanguage = "de"
                                                ElseIf settings.INI_StartUpLanguage = "english" Then
                                                    settings.INI_StartUpLanguage = "en"
                                                End If
                                            End If


                                        Case "SQLConnection"


                                            Try
                                                settings.INI_SQLConnection = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_SQLConnection = ""
                                            End Try


                                        Case "FormatStringCulture"


                                            Try
                                                settings.INI_FormatStringCulture = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_FormatStringCulture = ""
                                            End Try


                                        Case "ForwardTo_DE"


                                            Try
                                                settings.INI_ForwardTo_DE = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_ForwardTo_DE = ""
                                            End Try


                                        Case "cbDeliverAndRedirect_DE"


                                            Try
                                                settings.INI_cbDeliverAndRedirect_DE = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_cbDeliverAndRedirect_DE = ""
                                            End Try


                                        Case "cbfwdInfoOnly_DE"


                                            Try
                                                settings.INI_cbfwdInfoOnly_DE = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_cbfwdInfoOnly_DE = ""
                                            End Try


                                        Case "Note_DE"


                                            Try
                                                settings.INI_Note_DE = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_Note_DE = ""
                                            End Try


                                        Case "ForwardTo_EN"


                                            Try
                                                settings.INI_ForwardTo_EN = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_ForwardTo_EN = ""
                                            End Try


                                        Case "cbDeliverAndRedirect_EN"


                                            Try
                                                settings.INI_cbDeliverAndRedirect_EN = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_cbDeliverAndRedirect_EN = ""
                                            End Try


                                        Case "cbfwdInfoOnly_EN"


                                            Try
                                                settings.INI_cbfwdInfoOnly_EN = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_cbfwdInfoOnly_EN = ""
                                            End Try


                                        Case "Note_EN"


                                            Try
                                                settings.INI_Note_EN = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_Note_EN = ""
                                            End Try

                                        Case "ADController"

                                            Try
                                                settings.INI_ADController = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_ADController = ""
                                            End Try

                                        Case "DebugMode"


                                            Try
                                                ' Convert.ToBoolean accepts True or False text in
                                                ' any letter case. Text such as yes or 1 throws, and
                                                ' DebugMode then becomes True; UseSSL2010 and
                                                ' AutoDiscover are the other Boolean options whose
                                                ' fallback is True.
                                                settings.INI_DebugMode = Convert.ToBoolean(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_DebugMode = True
                                            End Try


                                        Case "Loglevel"


                                            ' Non-numeric or out-of-range text, e.g. abc or a
                                            ' number beyond Int32, throws FormatException or
                                            ' OverflowException, and Loglevel becomes 2.
                                            Try
                                                settings.INI_Loglevel = Convert.ToInt32(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_Loglevel = 2
                                            End Try

                                        Case "NoExchange"


                                            Try
                                                ' NoExchange, and NoActiveDirectory below, fall back
                                                ' to False when the text is not a valid Boolean.
                                                settings.INI_NoExchange = Convert.ToBoolean(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_NoExchange = False
                                            End Try

                                        Case "NoActiveDirectory"


                                            Try
                                                settings.INI_NoActiveDirectory = Convert.ToBoolean(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_NoActiveDirectory = False
                                            End Try


                                        Case "HideUserDialogLogin"


                                            Try
                                                settings.INI_HideUserDialogLogin = Convert.ToBoolean(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_HideUserDialogLogin = False
                                            End Try


                                        Case "UpdateCheckAuto"


                                            Try
                                                settings.INI_UpdateCheckAuto = Convert.ToBoolean(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_UpdateCheckAuto = False
                                            End Try


                                        Case "FixExchangeVersion"


                                            ' Set to -1 when the text is not a valid Int32.
                                            Try
                                                settings.INI_FixExchangeVersion = Convert.ToInt32(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_FixExchangeVersion = -1
                                            End Try


                                        Case "INIVersion"


                                            Try
                                                ' Holds the number found in the file. XMLWriterOof
                                                ' writes 5 here regardless of this value.
                                                settings.INI_INIVersion = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_INIVersion = ""
                                            End Try


                                        Case "ExchangeSrvVersion"


                                            Try
                                                ' This branch and UseSSL2010 below write straight
                                                ' into gSettings.GlobalSettings, so the returned
                                                ' settings object never holds these two values.
                                                gSettings.GlobalSettings.ExchangeSrvVersion = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                gSettings.GlobalSettings.ExchangeSrvVersion = ""
                                            End Try


                                        Case "UseSSL2010"


                                            Try
                                                ' Unparsable text sets the global to True. If the
                                                ' attribute is absent, the branch never runs and the
                                                ' global keeps its earlier value.
                                                gSettings.GlobalSettings.UseSSL2010 = Convert.ToBoolean(Attribvalue)
                                            Catch E As Exception
                                                gSettings.GlobalSettings.UseSSL2010 = True
                                            End Try


                                        Case "ProxyServerUser"


                                            Try
                                                settings.INI_ProxyServerUser = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_ProxyServerUser = String.Empty
                                            End Try


                                        Case "ProxyServerPass"


                                            Try
                                                settings.INI_ProxyServerPass = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_ProxyServerPass = String.Empty
                                            End Try


                                        Case "ProxyProtocol"


                                            Try
                                                settings.INI_ProxyProtocol = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                ' ProxyProtocol is the only proxy field with a
                                                ' non-empty fallback.
                                                settings.INI_ProxyProtocol = "http://"
                                            End Try


                                        Case "ProxyServer"


                                            Try
                                                settings.INI_ProxyServer = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_ProxyServer = ""
                                            End Try


                                        Case "ProxyPort"


                                            Try
                                                settings.INI_ProxyPort = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_ProxyPort = ""
                                            End Try

                                            'Neu Exchange

                                        Case "ExchangeServer"

                                            Try
                                                ' Each of the six names written through
                                                ' PassWord_Crypt is passed through PassWord_EnCrypt
                                                ' here before being assigned into the globals. If
                                                ' that call throws, the global is set to an empty
                                                ' string.
                                                gSettings.GlobalSettings.ExchangeServer = Decrypter.PassWord_EnCrypt(Attribvalue)
                                            Catch E As Exception
                                                gSettings.GlobalSettings.ExchangeServer = ""
                                            End Try

                                        Case "User"


                                            Try
                                                gSettings.GlobalSettings.User = Decrypter.PassWord_EnCrypt(Attribvalue)
                                            Catch E As Exception
                                                gSettings.GlobalSettings.User = ""
                                            End Try

                                        Case "Password"


                                            Try
                                                ' Password is the only one of the six whose fallback
                                                ' is a fixed non-empty literal rather than an empty
                                                ' string.
                                                gSettings.GlobalSettings.Password = Decrypter.PassWord_EnCrypt(Attribvalue)
                                            Catch E As Exception
                                                gSettings.GlobalSettings.Password = "admin"
                                            End Try


                                        Case "Domain"

                                            Try
                                                gSettings.GlobalSettings.Domain = Decrypter.PassWord_EnCrypt(Attribvalue)
                                            Catch E As Exception
                                                gSettings.GlobalSettings.Domain = ""
                                            End Try


                                        Case "EWSMail"

                                            Try
                                                gSettings.GlobalSettings.EWSMail = Decrypter.PassWord_EnCrypt(Attribvalue)
                                            Catch E As Exception
                                                gSettings.GlobalSettings.EWSMail = ""
                                            End Try

                                        Case "EWSServerUrl"

                                            Try
                                                gSettings.GlobalSettings.EWSServerUrl = Decrypter.PassWord_EnCrypt(Attribvalue)
                                            Catch E As Exception
                                                gSettings.GlobalSettings.EWSServerUrl = ""
                                            End Try


                                        Case "EWSSettingsUrl"

                                            Try
                                                ' No PassWord_EnCrypt step here, matching how the
                                                ' writer stores this value.
                                                gSettings.GlobalSettings.EWSSettingsUrl = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                gSettings.GlobalSettings.EWSSettingsUrl = ""
                                            End Try

                                            'total Cloud

                                        Case "CloudMode"

                                            Try
                                                settings.INI_CloudMode = Convert.ToBoolean(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_CloudMode = False
                                            End Try

                                        Case "CloudServerUser"


                                            Try
                                                settings.INI_CloudServerUser = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_CloudServerUser = ""
                                            End Try

                                        Case "CloudServerPass"


                                            Try
                                                settings.INI_CloudServerPass = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_CloudServerPass = ""
                                            End Try

                                        Case "CloudServerDomain"


                                            Try
                                                settings.INI_CloudServerDomain = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_CloudServerDomain = ""
                                            End Try

                                        Case "CloudServerServer"


                                            Try
                                                settings.INI_CloudServerServer = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_CloudServerServer = ""
                                            End Try

                                        Case "CloudGroup"


                                            Try
                                                settings.INI_CloudGroup = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_CloudGroup = ""
                                            End Try

                                        Case "AutoDiscover"


                                            Try
                                                ' AutoDiscover is copied into
                                                ' GlobalSettings.MultiServer on both the success and
                                                ' the fallback path, so the two always agree after
                                                ' this branch. Unreadable text makes both True.
                                                settings.INI_AutoDiscover = Convert.ToBoolean(Attribvalue)
                                                gSettings.GlobalSettings.MultiServer = settings.INI_AutoDiscover
                                            Catch E As Exception
                                                settings.INI_AutoDiscover = True
                                                gSettings.GlobalSettings.MultiServer = settings.INI_AutoDiscover
                                            End Try

                                        Case "CloudWCC"


                                            Try
                                                settings.INI_CloudWCC = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_CloudWCC = ""
                                            End Try

                                        Case "CloudWCI"

                                            Try
                                                settings.INI_CloudWCI = Convert.ToString(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_CloudWCI = ""
                                            End Try

                                        Case "CloudISV"

                                            Try
                                                settings.INI_CloudISV = Convert.ToBoolean(Attribvalue)
                                                ' The same text is parsed twice, once for the
                                                ' settings flag and once for IsCIPVerified. Both
                                                ' succeed together or both fall back to False
                                                ' together.
                                                gSettings.GlobalSettings.IsCIPVerified = Convert.ToBoolean(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_CloudISV = False
                                                gSettings.GlobalSettings.IsCIPVerified = False
                                            End Try

                                        Case "CloudUAO"

                                            Try
                                                ' Same pattern as CloudISV: CloudUAO is mirrored
                                                ' into GlobalSettings.UseOauth, and both become
                                                ' False when the text is not a Boolean.
                                                settings.INI_CloudUAO = Convert.ToBoolean(Attribvalue)
                                                gSettings.GlobalSettings.UseOauth = Convert.ToBoolean(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_CloudUAO = False
                                                gSettings.GlobalSettings.UseOauth = False
                                            End Try
                                        Case "CloudAIC"

                                            Try
                                                ' CloudAIC stays in settings only; no global is
                                                ' touched.
                                                settings.INI_CloudAIC = Convert.ToBoolean(Attribvalue)
                                            Catch E As Exception
                                                settings.INI_CloudAIC = False
                                            End Try
                                        Case "UseTLS12"

                                            Try
                                                settings.INI_UseTLS12 = Convert.ToBoolean(Attribvalue)
                                                ' Also assigns the UseTLS12 member. On a parse
                                                ' failure only the settings flag is reset to False,
                                                ' and UseTLS12 keeps its previous value.
                                                UseTLS12 = settings.INI_UseTLS12
                                            Catch E As Exception
                                                settings.INI_UseTLS12 = False
                                            End Try
                                        Case Else

                                            ' Any attribute not matched above is tested for the
                                            ' DefineLanguage prefix, compared in lower case. Other
                                            ' unknown names are ignored without logging.
                                            If AttribName.ToLower.StartsWith("DefineLanguage".ToLower()) Then

                                                ' The prefix length, 14, is the index where the
                                                ' numeric suffix starts, e.g. DefineLanguage3 gives
                                                ' Substring(14) = 3.
                                                Dim number As Integer = Len("DefineLanguage")

                                                ' CInt runs outside the inner Try, so a suffix that
                                                ' is not a number, such as DefineLanguageX, throws
                                                ' out of the whole read.
                                                number = CInt(AttribName.Substring(number))

                                                Try
                                                    ' Splitting de;Deutsch gives two parts. Text without
                                                    ' a semicolon gives only one part, so reading part 1
                                                    ' below throws, and that language is logged and
                                                    ' skipped.
                                                    Dim languageSEC() As String = Split(Convert.ToString(Attribvalue), ";")
                                                    Dim lng As New clsLanguage

                                                    lng.Recognition = languageSEC(0)
                                                    lng.Description = languageSEC(1)

                                                    ' Languages are appended in the order their
                                                    ' attributes appear in the file; the numeric suffix
                                                    ' does not decide the position.
                                                    settings.INI_DefineLanguage.Add(lng)

                                                Catch E As Exception

                                                    ' Logs the full exception text, then continues with
                                                    ' the next attribute.
                                                    Log.Error("ERROR XML DefineLanguage: " & E.ToString)
                                                End Try
                                            End If
                                    End Select


                                ' Attributes on any element other than Option are logged and not
                                ' applied.
                                Case Else
                                    ' reader.Name here is the current attribute's name, because
                                    ' the reader sits on that attribute rather than on the
                                    ' element.
                                    Log.Error("XML Undefined: " & reader.Name)
                            End Select
                        End While
                    End If
                ' Text and comment content is only printed and never changes a setting.
                Case XmlNodeType.Text
                    Console.WriteLine("Es folgt ein Text: " & reader.Value)
                Case XmlNodeType.Comment
                    Console.WriteLine("Es folgt ein Kommentar: " & reader.Value)
            End Select
        Loop

        ' Releases the file handle once reading ends, whether or not it succeeded.
        Finally
            reader.Close()
            reader = Nothing
        End Try

        ' Returned only after the loop reaches end of file. Any globals assigned above were
        ' updated along the way.
        Return settings
    End Function
End Class
