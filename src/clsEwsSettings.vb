' Loads server, account and URL settings from an XML file into a new clsEwsSettings instance.
' InitFromXml reads the file node by node and echoes every element, attribute, text and comment
' node to the console. It copies only the attributes of elements named option into the matching
' properties. Each string value is passed through CryptEncrypt.PassWord_EnCrypt before it is
' stored, while UseSSL2010 is parsed as a Boolean. Settings the file does not contain keep the
' defaults set by the constructor.
Imports System.IO
Imports System.Xml

Public Class clsEwsSettings
    Private _ExchangeServer As String
    Private _User As String
    Private _Password As String
    Private _Domain As String
    Private _EWSMail As String

    Private _EWSServerUrl As String
    Private _UseSSL2010 As Boolean

    ''' <summary>
    ''' Every string property starts as String.Empty rather than Nothing, so a setting absent from
    ''' the XML reads as empty text. UseSSL2010 is left at the Boolean default False.
    ''' </summary>
    Public Sub New()
        ExchangeServer = String.Empty
        User = String.Empty
        Password = String.Empty
        Domain = String.Empty
        EWSMail = String.Empty
        EWSServerUrl = String.Empty
    End Sub

    Public Property ExchangeServer() As String
        Get
            Return _ExchangeServer
        End Get
        Set(ByVal value As String)
            _ExchangeServer = value
        End Set
    End Property
    Public Property User() As String
        Get
            Return _User
        End Get
        Set(ByVal value As String)
            _User = value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property
    Public Property Domain() As String
        Get
            Return _Domain
        End Get
        Set(ByVal value As String)
            _Domain = value
        End Set
    End Property
    Public Property EWSMail() As String
        Get
            Return _EWSMail
        End Get
        Set(ByVal value As String)
            _EWSMail = value
        End Set
    End Property
    Public Property EWSServerUrl() As String
        Get
            Return _EWSServerUrl
        End Get
        Set(ByVal value As String)
            _EWSServerUrl = value
        End Set
    End Property
    Public Property UseSSL2010() As Boolean
        Get
            Return _UseSSL2010
        End Get
        Set(ByVal value As Boolean)
            _UseSSL2010 = value
        End Set
    End Property

    ''' <summary>
    ''' A file with no option element yields the constructor defaults. There is no Catch here, so an
    ''' error opening or parsing the file goes to the caller after the Finally block has closed the
    ''' reader.
    ''' </summary>
    Public Shared Function InitFromXml(ByVal iniFile As String) As clsEwsSettings
        Dim xmlSection As String
        Dim xmlKey As String, xmlValue As String

        Dim config As New clsEwsSettings

        Dim codex As New CryptEncrypt

        ' With DtdProcessing.Prohibit, the reader throws an XmlException on any DOCTYPE in the
        ' file instead of processing it.
        Dim reader As XmlReader = New XmlTextReader(iniFile) With {.DtdProcessing = DtdProcessing.Prohibit}
        Try
        ' Parse the file and display each of the nodes.
        Do While (reader.Read())
            Select Case reader.NodeType
                Case XmlNodeType.Element
                    Console.WriteLine("Es folgt ein Element vom Typ " + reader.Name)
                    ' xmlSection keeps the current element name while its attributes are walked,
                    ' so the option test below applies only to this element's attributes. Element
                    ' text content is never stored, so each value must be given as an attribute of
                    ' an option element.
                    xmlSection = reader.Name
                    If reader.AttributeCount > 0 Then
                        While reader.MoveToNextAttribute
                            Console.WriteLine("Feldname: " + reader.Name + " -> Feldwert: " + reader.Value)
                            xmlKey = reader.Name
                            xmlValue = reader.Value

                            ' The element name is matched in any letter case, so Option or OPTION
                            ' also match. Attribute names below are matched exactly, so an
                            ' attribute spelled user is ignored. When several option elements set
                            ' the same key, the last one read wins.
                            Select Case xmlSection.ToLower
                                Case "option"
                                    Select Case xmlKey
                                        Case "ExchangeServer"
                                            Try
                                                ' If PassWord_EnCrypt throws, the property becomes
                                                ' an empty string and any earlier value is dropped.
                                                ' Every string key follows this same pattern.
                                                config.ExchangeServer = codex.PassWord_EnCrypt(xmlValue)
                                            Catch ex As Exception
                                                config.ExchangeServer = ""
                                            End Try
                                        Case "User"
                                            Try
                                                config.User = codex.PassWord_EnCrypt(xmlValue)
                                            Catch ex As Exception
                                                config.User = ""
                                            End Try

                                        Case "Password"
                                            Try
                                                config.Password = codex.PassWord_EnCrypt(xmlValue)
                                            Catch ex As Exception
                                                config.Password = ""
                                            End Try
                                        Case "Domain"
                                            Try
                                                config.Domain = codex.PassWord_EnCrypt(xmlValue)
                                            Catch ex As Exception
                                                config.Domain = ""
                                            End Try

                                        Case "EWSMail"
                                            Try
                                                config.EWSMail = codex.PassWord_EnCrypt(xmlValue)
                                            Catch ex As Exception
                                                config.EWSMail = ""
                                            End Try

                                        Case "EWSServerUrl"
                                            Try
                                                config.EWSServerUrl = codex.PassWord_EnCrypt(xmlValue)
                                            Catch ex As Exception
                                                config.EWSServerUrl = ""
                                            End Try

                                        Case "UseSSL2010"
                                            Try
                                                ' Convert.ToBoolean accepts True or False in any
                                                ' letter case, with surrounding whitespace allowed.
                                                ' Any other text throws, and the fallback sets the
                                                ' property to True. An absent attribute leaves it
                                                ' False.
                                                config.UseSSL2010 = Convert.ToBoolean(xmlValue)
                                            Catch ex As Exception
                                                config.UseSSL2010 = True
                                            End Try


                                    End Select
                            End Select

                        End While
                    End If


                ' Text and comment nodes are only written to the console and never change the
                ' settings.
                Case XmlNodeType.Text
                    Console.WriteLine("Es folgt ein Text: " + reader.Value)
                Case XmlNodeType.Comment
                    Console.WriteLine("Es folgt ein Kommentar: " + reader.Value)
            End Select
        Loop

        Finally
        ' Lesezugriff auf die XML-Datei beenden
        reader.Close()
        reader = Nothing
        End Try

        Return config
    End Function

End Class
