Imports System.IO
Imports System.IO.Compression
Imports System.Xml
Imports NLog

''' <summary>
''' The stored form of the XML documents kept in the service mailbox, and the groups, users-table
''' and temp-users lists as XML and back. All log output goes to the logger named "clsWebService".
''' </summary>
Module modXMLHelper
    Private Log As Logger = LogManager.GetLogger("clsWebService")

    Private Const ItemStart As String = "{oofItemStart:"
    Private Const ItemEnd As String = "{oofItemEnd}"
    Private ReadOnly ItemPattern As New Regex("\{oofItemStart:(\d+)\}([^{]*)\{oofItemEnd\}", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

#Region "Stored form"

    ''' <summary>
    ''' The stored form of an XML text: its UTF-8 bytes deflated and written as Base64, framed
    ''' "{oofItemStart:len}payload{oofItemEnd}" with len the payload's length, so that the reader
    ''' finds it inside a longer body. xmlService_GetXmlFromCryptedString gives the text back.
    ''' </summary>
    Public Function xmlService_CreateCryptedString(ByVal xmlString As String) As String
        Dim payload As String
        Using packed As New MemoryStream()
            Using deflate As New DeflateStream(packed, CompressionMode.Compress, True)
                Dim bytes() As Byte = Encoding.UTF8.GetBytes(If(xmlString, String.Empty))
                deflate.Write(bytes, 0, bytes.Length)
            End Using
            payload = Convert.ToBase64String(packed.ToArray())
        End Using
        Return ItemStart & payload.Length.ToString & "}" & payload & ItemEnd
    End Function

    ''' <summary>
    ''' The XML text of the first stored form found in text (see xmlService_CreateCryptedString).
    ''' Line breaks put into the payload are ignored. Without a stored form, or when its length
    ''' does not match, an error is logged and String.Empty returned.
    ''' </summary>
    Public Function xmlService_GetXmlFromCryptedString(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return String.Empty

        Dim tmpMatch As Match = ItemPattern.Match(text)
        If Not tmpMatch.Success Then
            Log.Error("xmlServiceGetXmlFromCryptedString (RegEx) - Search Pattern ""{oofItemStart:123}xxx{oofItemEnd}"" not found.")
            Return String.Empty
        End If

        Dim payload As String = Regex.Replace(tmpMatch.Groups(2).Value, "\s", "")
        If payload.Length <> CInt(tmpMatch.Groups(1).Value) Then
            Log.Error("xmlServiceGetXmlFromCryptedString (RegEx) - Supposed length does not match length of crypted string. Seems like values have been changed.")
            Return String.Empty
        End If

        Using packed As New MemoryStream(Convert.FromBase64String(payload))
            Using deflate As New DeflateStream(packed, CompressionMode.Decompress)
                Using reader As New StreamReader(deflate, Encoding.UTF8)
                    Return reader.ReadToEnd()
                End Using
            End Using
        End Using
    End Function

#End Region

#Region "Groups"

    ''' <summary>
    ''' The groups as XML, HTML-encoded: the caller stores it as an HTML body, and the body read
    ''' back as plain text (BodyPlainText) is the XML again.
    ''' </summary>
    Public Function xmlService_GroupsToXml(ByVal groups As List(Of GroupModel)) As String
        Return HttpUtility.HtmlEncode(WriteList("torrilorGroups", groups,
            Sub(w, g)
                w.WriteStartElement("Group")
                w.WriteElementString("Id", g.Id)
                w.WriteElementString("Groupname", g.Groupname)
                w.WriteElementString("OOFTemplate", g.OOFTemplate)
                w.WriteElementString("Priority", g.Priority.ToString)
                w.WriteElementString("openEnd", g.openEnd.ToString)
                w.WriteEndElement()
            End Sub))
    End Function

    ''' <summary>The groups of an XML text written by xmlService_GroupsToXml.</summary>
    Public Function xmlService_XmlToGroups(ByVal xmlString As String) As List(Of GroupModel)
        Dim groups As New List(Of GroupModel)
        For Each xNode As XmlNode In ReadList(xmlString, "/torrilorGroups/Group")
            groups.Add(New GroupModel With {
                .Id = NodeText(xNode, "Id"),
                .Groupname = NodeText(xNode, "Groupname"),
                .OOFTemplate = NodeText(xNode, "OOFTemplate"),
                .Priority = NodeInt(xNode, "Priority"),
                .openEnd = NodeBool(xNode, "openEnd")
            })
        Next
        Return groups
    End Function

#End Region

#Region "Users table"

    ''' <summary>The users table as XML (stored as a plain-text body).</summary>
    Public Function xmlService_OofUsersToXml(ByVal users As List(Of UsersTableReader)) As String
        Return WriteList("torrilorUsers", users,
            Sub(w, u)
                w.WriteStartElement("User")
                w.WriteElementString("Usr_id", u.Usr_id)
                w.WriteElementString("Username", u.Username)
                w.WriteElementString("UserAlias", u.UserAlias)
                w.WriteElementString("Language", u.Language)
                w.WriteElementString("ShowForwardPanel", u.ShowForwardPanel.ToString)
                w.WriteElementString("ShowDateButton", u.ShowDateButton.ToString)
                w.WriteElementString("bUserIsAdmin", u.bUserIsAdmin.ToString)
                w.WriteElementString("ShowOnlyThisGrp", u.ShowOnlyThisGrp)
                w.WriteEndElement()
            End Sub)
    End Function

    ''' <summary>The users table of an XML text written by xmlService_OofUsersToXml.</summary>
    Public Function xmlService_XmlToOofUsers(ByVal xmlString As String) As List(Of UsersTableReader)
        Dim users As New List(Of UsersTableReader)
        For Each xNode As XmlNode In ReadList(xmlString, "/torrilorUsers/User")
            users.Add(New UsersTableReader With {
                .Usr_id = NodeText(xNode, "Usr_id"),
                .Username = NodeText(xNode, "Username"),
                .UserAlias = NodeText(xNode, "UserAlias"),
                .Language = NodeText(xNode, "Language"),
                .ShowForwardPanel = NodeBool(xNode, "ShowForwardPanel"),
                .ShowDateButton = NodeBool(xNode, "ShowDateButton"),
                .bUserIsAdmin = NodeBool(xNode, "bUserIsAdmin"),
                .ShowOnlyThisGrp = NodeText(xNode, "ShowOnlyThisGrp")
            })
        Next
        Return users
    End Function

#End Region

#Region "Temp users"

    ''' <summary>The temp users (mail addresses) as XML (stored as a plain-text body).</summary>
    Public Function xmlService_TempOofUsersToXml(ByVal users As IEnumerable(Of String)) As String
        Return WriteList("torrilorTempUsers", users.ToList(),
            Sub(w, mail) w.WriteElementString("User", mail))
    End Function

    ''' <summary>The temp users of an XML text written by xmlService_TempOofUsersToXml.</summary>
    Public Function xmlService_XmlToTempOofUsers(ByVal xmlString As String) As SynchronizedCollection(Of String)
        Dim users As New SynchronizedCollection(Of String)
        For Each xNode As XmlNode In ReadList(xmlString, "/torrilorTempUsers/User")
            users.Add(xNode.InnerText)
        Next
        Return users
    End Function

#End Region

#Region "Helpers"

    ''' <summary>One root element with ServiceVersion "1.0" holding one entry per item.</summary>
    Private Function WriteList(Of T)(ByVal rootName As String, ByVal items As List(Of T), ByVal writeItem As Action(Of XmlWriter, T)) As String
        Dim sw As New StringWriter
        Using w As New XmlTextWriter(sw)
            w.Formatting = Formatting.None
            w.WriteStartDocument()
            w.WriteStartElement(rootName)
            w.WriteAttributeString("ServiceVersion", "1.0")
            For Each item As T In items
                writeItem(w, item)
            Next
            w.WriteEndElement()
            w.WriteEndDocument()
        End Using
        Return sw.ToString
    End Function

    ''' <summary>
    ''' The entry nodes of an XML text. Text around the document (e.g. line breaks added by an
    ''' HTML-to-text conversion) is cut off; HTML-encoded XML is decoded first.
    ''' </summary>
    Private Function ReadList(ByVal xmlString As String, ByVal xPath As String) As XmlNodeList
        Dim xDoc As New XmlDocument
        Dim sXml As String = If(xmlString, String.Empty).Trim()
        If Not sXml.StartsWith("<") AndAlso sXml.StartsWith("&lt;") Then sXml = HttpUtility.HtmlDecode(sXml)
        If sXml.Length = 0 Then Return xDoc.SelectNodes("/*")
        xDoc.LoadXml(sXml)
        Return xDoc.SelectNodes(xPath)
    End Function

    Private Function NodeText(ByVal xNode As XmlNode, ByVal name As String) As String
        Dim xChild As XmlNode = xNode.SelectSingleNode(name)
        Return If(xChild Is Nothing, String.Empty, xChild.InnerText)
    End Function

    Private Function NodeBool(ByVal xNode As XmlNode, ByVal name As String) As Boolean
        Dim b As Boolean
        Return Boolean.TryParse(NodeText(xNode, name), b) AndAlso b
    End Function

    Private Function NodeInt(ByVal xNode As XmlNode, ByVal name As String) As Integer
        Dim i As Integer
        Integer.TryParse(NodeText(xNode, name), i)
        Return i
    End Function

#End Region

End Module
