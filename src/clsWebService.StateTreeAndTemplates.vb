Imports System.Configuration.ConfigurationManager
Imports System.IO
Imports System.Net
Imports System.Net.Mail
Imports System.Text
Imports System.Text.RegularExpressions
Imports Independentsoft.Exchange
Imports Independentsoft.Exchange.Service
Imports NLog
Imports SautinSoft
Imports Telerik.Web.Zip
Imports System.Buffer

Partial Public Class clsWebService

#Region "Service"

    ''' <summary>
    ''' Writes the service state as one contact keyed by a fixed address. Whenever it returns, it
    ''' returns True. EWS request and network failures are logged and rethrown as a plain Exception
    ''' carrying only the message, so callers lose the original exception type; any other exception
    ''' escapes unchanged.
    ''' </summary>
    Public Function Service_State_Create(ByVal sContent As String) As Boolean
        Dim bReturn As Boolean
        Try
            InitServiceMailbox()

            Dim mObjMailbox As New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)

            Dim mObjParentFolder As New Independentsoft.Exchange.StandardFolderId(Independentsoft.Exchange.StandardFolder.Contacts, mObjMailbox)
            Dim sNewSubject As String = "_ci-oof-servicestate@defaultdomain.com"
            ' Service_Settings_Delete is called with the same key before CreateItem adds the new
            ' contact. Because the readers take only the first contact matching this address, what
            ' they return depends on what is left here beforehand.
            Service_Settings_Delete(sNewSubject)

            ' Subject, Surname and Email1Address all carry the key; the readers search on
            ' Email1Address only.
            Dim myContact As New Independentsoft.Exchange.Contact With {
                .Email1Address = sNewSubject,
                .Subject = sNewSubject,
                .Surname = sNewSubject,
                .FileAsMapping = Independentsoft.Exchange.FileAsMapping.LastCommaFirst,
                .Email1Type = "SMTP"
            }
            ' The payload is stored as an HTML body, while the readers return BodyPlainText rather
            ' than the HTML body.
            myContact.Body = New Independentsoft.Exchange.Body(sContent) With {.Type = Independentsoft.Exchange.BodyType.HTML}
            myServiceService.CreateItem(myContact, mObjParentFolder)
            bReturn = True

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & ex.Message)
            Throw New Exception(ex.Message.ToString)

        Catch ex As System.Net.WebException
            Log.Error(ex.Message & "")
            Throw New Exception(ex.Message.ToString)
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Returns the plain-text body of the first contact whose Email1Address equals the state key.
    ''' It returns an empty string when none is found or the request fails with a
    ''' ServiceRequestException or WebException. InitServiceMailbox and the mailbox setup run
    ''' outside the Try, so failures there reach the caller.
    ''' </summary>
    Public Function Service_State_Read() As String
        InitServiceMailbox()
        Dim mObjMailbox As New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)

        Dim mObjParentFolder As New Independentsoft.Exchange.StandardFolderId(Independentsoft.Exchange.StandardFolder.Contacts, mObjMailbox)
        Dim sSubject As String = "_ci-oof-servicestate@defaultdomain.com"

        Try
            Dim mIsEqualTo As Independentsoft.Exchange.IsEqualTo
            mIsEqualTo = New Independentsoft.Exchange.IsEqualTo(Independentsoft.Exchange.ContactPropertyPath.Email1Address, sSubject)

            Dim myResponse As Independentsoft.Exchange.FindItemResponse
            myResponse = myServiceService.FindItem(Independentsoft.Exchange.StandardFolder.Contacts, Independentsoft.Exchange.ContactPropertyPath.AllPropertyPaths, mIsEqualTo)

            Dim myContact As Independentsoft.Exchange.Contact
            ' Only the first result that is a Contact is used, re-fetched with GetContact before
            ' its body is read; later matches are ignored.
            For i As Integer = 0 To myResponse.Items.Count - 1
                If TypeOf myResponse.Items(i) Is Independentsoft.Exchange.Contact Then
                    myContact = myServiceService.GetContact(myResponse.Items(i).ItemId)
                    Log.Debug("Email1Address = " & myContact.Email1Address)
                    Log.Debug("----------------------------------------------------------------")
                    Return myContact.BodyPlainText
                End If
            Next
            Return String.Empty

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Debug(" Service_State_Read Error SRE: " & ex.Message)
            Return String.Empty
        Catch ex As System.Net.WebException
            Log.Debug("Service_State_Read Error: " & ex.Message)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Same write path as Service_State_Create, keyed by the tree address instead; it returns True
    ''' or throws.
    ''' </summary>
    Public Function Service_OOFTree_Create(ByVal sContent As String) As Boolean
        Dim bReturn As Boolean
        Try
            InitServiceMailbox()

            Dim mObjMailbox As New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)

            Dim mObjParentFolder As New Independentsoft.Exchange.StandardFolderId(Independentsoft.Exchange.StandardFolder.Contacts, mObjMailbox)
            Dim sNewSubject As String = "_ci-oof-tree@defaultdomain.com"
            Service_Settings_Delete(sNewSubject)

            Dim myContact As New Independentsoft.Exchange.Contact With {
                .Email1Address = sNewSubject,
                .Subject = sNewSubject,
                .Surname = sNewSubject,
                .FileAsMapping = Independentsoft.Exchange.FileAsMapping.LastCommaFirst,
                .Email1Type = "SMTP"
            }
            myContact.Body = New Independentsoft.Exchange.Body(sContent) With {.Type = Independentsoft.Exchange.BodyType.HTML}
            myServiceService.CreateItem(myContact, mObjParentFolder)
            bReturn = True

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & ex.Message)
            Throw New Exception(ex.Message.ToString)

        Catch ex As System.Net.WebException
            Log.Error(ex.Message & "")
            Throw New Exception(ex.Message.ToString)
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Mirror of Service_State_Read for the tree key. It returns the first matching contact's
    ''' plain-text body, or an empty string when nothing matches or the request fails.
    ''' </summary>
    Public Function Service_OOFTree_Read() As String
        InitServiceMailbox()
        Dim mObjMailbox As New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)

        Dim mObjParentFolder As New Independentsoft.Exchange.StandardFolderId(Independentsoft.Exchange.StandardFolder.Contacts, mObjMailbox)
        Dim sSubject As String = "_ci-oof-tree@defaultdomain.com"

        Try
            Dim mIsEqualTo As Independentsoft.Exchange.IsEqualTo
            mIsEqualTo = New Independentsoft.Exchange.IsEqualTo(Independentsoft.Exchange.ContactPropertyPath.Email1Address, sSubject)

            Dim myResponse As Independentsoft.Exchange.FindItemResponse
            myResponse = myServiceService.FindItem(Independentsoft.Exchange.StandardFolder.Contacts, Independentsoft.Exchange.ContactPropertyPath.AllPropertyPaths, mIsEqualTo)

            Dim myContact As Independentsoft.Exchange.Contact
            For i As Integer = 0 To myResponse.Items.Count - 1
                If TypeOf myResponse.Items(i) Is Independentsoft.Exchange.Contact Then
                    myContact = myServiceService.GetContact(myResponse.Items(i).ItemId)
                    Log.Debug("Email1Address = " & myContact.Email1Address)
                    Log.Debug("----------------------------------------------------------------")
                    Return myContact.BodyPlainText
                End If
            Next
            Return String.Empty

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Debug(" Service_State_Read Error SRE: " & ex.Message)
            Return String.Empty
        Catch ex As System.Net.WebException
            Log.Debug("Service_State_Read Error: " & ex.Message)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Reads a whole text file with Encoding.Default. It returns Nothing, not an empty string, when
    ''' the file does not exist, so callers must check for Nothing before using the result.
    ''' </summary>
    Private Function OpenFile(ByVal FilenameOpen As String) As String
        If File.Exists(FilenameOpen) Then
            Dim sr As StreamReader = New StreamReader(FilenameOpen, System.Text.Encoding.Default)
            Dim Contents As String = sr.ReadToEnd()
            sr.Close()
            Dim encoding As String = String.Empty
            Return Contents
        Else
            Log.Debug("Template File " & FilenameOpen & " not found.")
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Stores one template as a contact whose address embeds the template's file name, after
    ''' inlining local images. Like the state writer, it returns True or throws.
    ''' </summary>
    Public Function Service_Template_Create(ByVal sTemplateName As String, ByVal content As String) As Boolean  ' sName für konkrete Vorlage mit mail
        Dim bReturn As Boolean
        Try
            InitServiceMailbox()

            Dim mObjMailbox As New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)

            Dim mObjParentFolder As New Independentsoft.Exchange.StandardFolderId(Independentsoft.Exchange.StandardFolder.Contacts, mObjMailbox)
            Dim sName As String = sTemplateName
            If sTemplateName.LastIndexOf("\") > -1 Then
                sName = sTemplateName.Substring(sTemplateName.LastIndexOf("\") + 1)
            End If
            Dim sNewSubject As String = "_ci-oof-template_" + sName + "@defaultdomain.com"
            ' No existing contact with this key is removed first. Storing the same name twice
            ' leaves two contacts, and the readers return whichever matching contact comes first.
            Dim myContact As New Independentsoft.Exchange.Contact With {
                .Email1Address = sNewSubject,
                .Subject = sNewSubject,
                .Surname = sNewSubject,
                .FileAsMapping = Independentsoft.Exchange.FileAsMapping.LastCommaFirst,
                .Email1Type = "SMTP"
            }
            Dim sBody As String = content
            sBody = PictureBase64InHTM(sBody)
            Dim myBody = New Independentsoft.Exchange.Body(sBody)
            myBody.Type = Independentsoft.Exchange.BodyType.HTML
            myContact.Body = myBody
            myServiceService.CreateItem(myContact, mObjParentFolder)
            bReturn = True

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & ex.Message)
            Throw New Exception(ex.Message.ToString)

        Catch ex As System.Net.WebException
            Log.Error(ex.Message & "")
            Throw New Exception(ex.Message.ToString)
        End Try
        Return bReturn
    End Function

    Function PictureBase64InHTM(ByVal str_Source As String) As String
        Try

            ' SCHRITT _01:
            ' BINDE DAS BENÖTIGTE PICTURE-SELEKTIONSKRITERIUM EIN:

            Dim strImageSign = "<img"

            ' SCHRITT_02 : 
            ' AUFRUF-PARAMETER DES SOURCE-STRING UMKOPIEREN (CLONEN):
            Dim str_Clone As String

            ' SCHRITT_03: 
            ' KLONEN DES SOURCE-STRING:
            str_Clone = str_Source

            ' Only the all-uppercase "<IMG" is normalised. A mixed-case opener such as "<Img" is
            ' not found, because the InStr search is case-sensitive.
            str_Clone = str_Clone.Replace("<IMG", "<img") ' [!]

            ' SCHRITT _04:
            ' FEHLER-VARIABLEN-INITIALISIERUNGEN:
            Dim intPositionBeginn As Integer
            Dim intPositionEnde As Integer
            ' InStr is 1-based, so starting from 0 makes the first search begin at position 1.
            ' Each later search begins one past the previous tag's ">".
            intPositionBeginn = 0 ' verursachte ansonsten ENDLOS SCHLEIFE

            ' SCHRITT _05[TO_READ] +-------------:
            ' +-- L.P.[!]: WHILE "POSITION BEGINN" * GELESEN
            ' _                                     WERDEN KANN:
            Do While 1 = 1

                ' SCHRITT _06:
                ' BESTIMME DIE POSITION DES PICTURE-TAG
                ' ANFANGS:
                intPositionBeginn = InStr(intPositionBeginn + 1, str_Clone, strImageSign)

                ' SCHRITT _07:
                ' WIRD IRGEND EIN <IMG- VORKOMMNIS 
                ' FÜNDIG? NEIN -> LOOP VERLASSEN:
                If intPositionBeginn <= 0 Then Exit Do

                ' SCHRITT _08:
                ' BESTIMME DIE POSITION DES PICTURE-TAG
                ' ENDES:
                intPositionEnde = InStr(intPositionBeginn + 1, str_Clone, ">")

                ' SCHRITT _09:
                ' CHECK AUF ERROR UND FALLS NOTWENDIG,
                ' PICTURE STRING ABSCHNEIDEN:
                If intPositionEnde = 0 Then
                    ' KEIN TAG-ABSCHLUSSZEICHEN! .
                    Return str_Source
                    ' EXIT FUNCTION]

                End If

                ' SCHRITT _12:
                ' --+ L.P.[!]: PICTURE-ATTRIBUTE SIND
                ' __           ANGEGEBEN:
                ' 
                Dim strPictureTag As String
                ' Mid is also 1-based. For "<img src='a'>" starting at position 5, the ">" is at
                ' 17, so the length is 17-5+1 = 13 characters: the whole tag.
                strPictureTag = Mid(str_Clone, intPositionBeginn,
                intPositionEnde - intPositionBeginn + 1)

                ' _________________________________________________
                ' BULLETAIL PICTURE CAPTURE [BEGINN]..........
                ' _________________________________________________
                ' 
                If strPictureTag.IndexOf("http://") <= -1 AndAlso strPictureTag.IndexOf("https://") <= -1 Then
                    Dim regexImg As New Regex("<img[^>]+src=[""']([^""']+)[""']", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                    Dim matchImg As Match = regexImg.Match(strPictureTag)
                    If matchImg.Success = True Then
                        Dim sImageSrc As String = matchImg.Groups(1).Value.Trim
                        ' Sources that are already data: URIs are inline and are skipped.
                        If Not sImageSrc.StartsWith("data:") Then
                            Dim sImageID As String = sImageSrc
                            Dim nLast As Integer = sImageID.LastIndexOf("/")
                            If nLast > -1 Then
                                sImageID = sImageID.Substring(nLast + 1)
                            End If
                            Dim strPictureTagOrg As String = strPictureTag
                            Dim img As System.Drawing.Image = Nothing

                            Dim sTempFileName = ""
                            If sImageSrc.ToLower.StartsWith("file://") Then
                                sTempFileName = sImageSrc.Replace("/", "\")
                                sTempFileName = sTempFileName.Replace("file:\\", "")
                                While sTempFileName.StartsWith("\")
                                    sTempFileName = sTempFileName.Substring(1)
                                End While
                            End If
                            If System.IO.File.Exists(sTempFileName) Then
                                img = System.Drawing.Image.FromFile(sTempFileName)
                            End If
                            If img IsNot Nothing Then
                                ' Using disposes the image after encoding, which releases the file
                                ' handle that Image.FromFile keeps open.
                                Using img


                                ' The format comes from the text after the last "." in the src.
                                ' ".gif", ".png" and ".emf" keep their format; any other
                                ' extension, such as ".jpg" or ".bmp", is re-encoded as JPEG and
                                ' labelled image/jpeg. A src with no "." makes Substring(-1)
                                ' throw, so the whole function falls back to the original HTML.
                                Dim sImageFormat = sImageSrc.Substring(sImageSrc.LastIndexOf("."))

                                Dim oFormat As System.Drawing.Imaging.ImageFormat = System.Drawing.Imaging.ImageFormat.Jpeg
                                Dim sFormat As String = "jpeg"
                                Select Case sImageFormat.ToLower
                                    Case ".gif"
                                        oFormat = System.Drawing.Imaging.ImageFormat.Gif
                                        sFormat = "gif"
                                    Case ".png"
                                        oFormat = System.Drawing.Imaging.ImageFormat.Png
                                        sFormat = "png"
                                    Case ".emf"
                                        oFormat = System.Drawing.Imaging.ImageFormat.Emf
                                        sFormat = "emf"
                                    Case Else

                                End Select
                                ' 
                                Dim strReplace As String = ImageToBase64(img, oFormat)
                                sImageID = "data:image/" + sFormat + ";base64," + strReplace
                                ' The src text is swapped inside the tag, then every occurrence of
                                ' the original tag in the document is replaced, so identical
                                ' duplicate tags are all converted at once.
                                strPictureTag = strPictureTag.Replace(sImageSrc, sImageID)
                                ' The document is now longer, but the next search starts from the
                                ' old ">" position, which falls inside the new tag. The data:
                                ' prefix and base64 text contain no "<img", so the scan still
                                ' moves on to the next tag.
                                str_Clone = str_Clone.Replace(strPictureTagOrg, strPictureTag)
                                End Using
                            End If
                        End If
                    End If
                End If

                ' _________________________________________________
                ' BULLETAIL PICTURE CAPTURE [ENDE]............
                ' _________________________________________________

                ' 
                ' SETZE DEN NÄCHSTEN
                ' START AB DER POSITION NACH DEM
                ' PICTURE-SECTION-ENDES:

                intPositionBeginn = intPositionEnde
            Loop
            ' 
            ' SCHRITT _13:
            ' PICTURE-ENTSCHÄRFUNG ABGESCHLOSSEN -
            ' UNTERSCHIEBE DAS "ENTWICKLUNGS-
            ' GEBIET-KLONE" ALLERGIN MICH!:
            Return str_Clone

        Catch ex As Exception
            ' Any failure, for example an unreadable image file, returns the original HTML
            ' unchanged.
            Return str_Source
            ' EXIT FUNCTION: ERROR-ABBRUCH.
        End Try
    End Function

    ''' <summary>
    ''' Encodes the image in the given format into memory and returns the bytes as base64. Every 3
    ''' bytes become 4 characters, so a 3,000-byte PNG yields a 4,000-character string.
    ''' </summary>
    Public Function ImageToBase64(ByVal image As System.Drawing.Image, ByVal format As System.Drawing.Imaging.ImageFormat) As String
        Using ms As New MemoryStream
            ' Convert Image to byte[]
            image.Save(ms, format)

            ' Convert byte[] to Base64 String
            Return Convert.ToBase64String(ms.ToArray)
        End Using
    End Function

    ''' <summary>
    ''' Looks up a template by file name and returns its plain-text body. It returns an empty string
    ''' when nothing matches or the request fails with a ServiceRequestException or WebException.
    ''' Other exceptions, and failures in InitServiceMailbox, reach the caller.
    ''' </summary>
    Public Function Service_Template_Read(ByVal sTemplateName As String) As String
        InitServiceMailbox()
        Dim mObjMailbox As New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)

        Dim mObjParentFolder As New Independentsoft.Exchange.StandardFolderId(Independentsoft.Exchange.StandardFolder.Contacts, mObjMailbox)

        Dim sTemplate As String = sTemplateName
        If sTemplate.ToLower.EndsWith(".txt") Then
            If Not String.IsNullOrEmpty(sTemplateName) Then
                sTemplate = sTemplate.Substring(0, sTemplate.Length - 4) + ".htm"
            End If
        End If
        If sTemplate.LastIndexOf("\") > -1 Then
            sTemplate = sTemplate.Substring(sTemplate.LastIndexOf("\") + 1)
        End If

        Dim sSubject As String = "_ci-oof-template_" & sTemplate & "@defaultdomain.com"
        Try
            Dim mIsEqualTo As Independentsoft.Exchange.IsEqualTo
            mIsEqualTo = New Independentsoft.Exchange.IsEqualTo(Independentsoft.Exchange.ContactPropertyPath.Email1Address, sSubject)

            Dim myResponse As Independentsoft.Exchange.FindItemResponse
            myResponse = myServiceService.FindItem(Independentsoft.Exchange.StandardFolder.Contacts, Independentsoft.Exchange.ContactPropertyPath.AllPropertyPaths, mIsEqualTo)

            Dim myContact As Independentsoft.Exchange.Contact
            For i As Integer = 0 To myResponse.Items.Count - 1
                If TypeOf myResponse.Items(i) Is Independentsoft.Exchange.Contact Then
                    myContact = myServiceService.GetContact(myResponse.Items(i).ItemId)
                    Dim s As String = myContact.BodyPlainText
                    ' The newline handling is keyed on the name passed in, not the mapped one. CR
                    ' is dropped and each LF becomes Environment.NewLine, so CRLF and bare LF both
                    ' end up as Environment.NewLine.
                    If sTemplateName.ToLower.EndsWith(".txt") Then
                        s = s.Replace(vbCr, "")
                        s = s.Replace(vbLf, Environment.NewLine)
                    End If
                    Return s
                End If
            Next

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & ex.Message)
        Catch ex As System.Net.WebException
            Log.Error(ex.Message & "")
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Same lookup as Service_Template_Read, except that a ".txt" name is not mapped to ".htm". The
    ''' key uses the file name exactly as given once the path is removed, and the ".txt" newline
    ''' handling still applies.
    ''' </summary>
    Public Function Service_Template_Read_ForConvert(ByVal sTemplateName As String) As String
        InitServiceMailbox()
        Dim mObjMailbox As New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)

        Dim mObjParentFolder As New Independentsoft.Exchange.StandardFolderId(Independentsoft.Exchange.StandardFolder.Contacts, mObjMailbox)
        Dim sName As String = sTemplateName
        If sTemplateName.LastIndexOf("\") > -1 Then
            sName = sTemplateName.Substring(sTemplateName.LastIndexOf("\") + 1)
        End If

        Dim sSubject As String = "_ci-oof-template_" & sName & "@defaultdomain.com"
        Try
            Dim mIsEqualTo As Independentsoft.Exchange.IsEqualTo
            mIsEqualTo = New Independentsoft.Exchange.IsEqualTo(Independentsoft.Exchange.ContactPropertyPath.Email1Address, sSubject)

            Dim myResponse As Independentsoft.Exchange.FindItemResponse
            myResponse = myServiceService.FindItem(Independentsoft.Exchange.StandardFolder.Contacts, Independentsoft.Exchange.ContactPropertyPath.AllPropertyPaths, mIsEqualTo)

            Dim myContact As Independentsoft.Exchange.Contact
            For i As Integer = 0 To myResponse.Items.Count - 1
                If TypeOf myResponse.Items(i) Is Independentsoft.Exchange.Contact Then
                    myContact = myServiceService.GetContact(myResponse.Items(i).ItemId)
                    Dim s As String = myContact.BodyPlainText
                    If sTemplateName.ToLower.EndsWith(".txt") Then
                        s = s.Replace(vbCr, "")
                        s = s.Replace(vbLf, Environment.NewLine)
                    End If
                    Return s
                End If
            Next

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & ex.Message)
        Catch ex As System.Net.WebException
            Log.Error(ex.Message & "")
        End Try
        Return String.Empty
    End Function
    ''' <summary>
    ''' Hard-deletes every contact whose Email1Address contains the template key, ignoring case,
    ''' paging 100 at a time. It returns True if a page came back empty or at least one contact was
    ''' deleted. Every exception is rethrown as a plain Exception carrying only its message.
    ''' </summary>
    Public Function Service_Template_Delete_Single(ByVal tName As String) As Boolean
        ' KONKRETE VORLAGE LÖSCHEN

        Dim bResult As Boolean = False
        Try
            InitServiceMailbox()

            Dim mObjMailbox As New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)

            Dim mObjParentFolder As New Independentsoft.Exchange.StandardFolderId(Independentsoft.Exchange.StandardFolder.Contacts, mObjMailbox)

            Dim mContainsCollection As Independentsoft.Exchange.Contains
            mContainsCollection = New Independentsoft.Exchange.Contains(
                    Independentsoft.Exchange.ContactPropertyPath.Email1Address,
                    "_ci-oof-template_" + tName & "@defaultdomain.com",
                    Independentsoft.Exchange.ContainmentMode.Substring,
                    Independentsoft.Exchange.ContainmentComparison.IgnoreCase
            )

            Log.Debug("ServiceAppointmentTemplatesDeleteSingle")


            Dim intResultsRead As Integer = 0
            Do While True ' forever loop
                ' Set Paging settings
                Dim myPageView As New Independentsoft.Exchange.IndexedPageView(intResultsRead, Independentsoft.Exchange.IndexBasePoint.Beginning, 100)
                Dim myResponse As Independentsoft.Exchange.FindItemResponse
                myResponse = myServiceService.FindItem(mObjParentFolder, Independentsoft.Exchange.AppointmentPropertyPath.AllPropertyPaths, mContainsCollection, myPageView)
                If myResponse.Items.Count = 0 Then
                    bResult = True
                End If
                ' Deleted items drop out of the view, so the next offset is the reported offset
                ' minus what was deleted. For example, with 150 matches, the first page at 0
                ' deletes 100 and reports offset 100, so the next read starts at 0 again; that
                ' page reports 50 of 50 and the loop ends.
                Dim intDeleted As Integer = 0
                For i As Integer = 0 To myResponse.Items.Count - 1
                    If TypeOf myResponse.Items(i) Is Independentsoft.Exchange.Contact Then
                        myServiceService.DeleteItem(myResponse.Items(i).ItemId, Independentsoft.Exchange.DeleteType.HardDelete)
                        intDeleted += 1
                        bResult = True
                    End If
                Next
                ' Next set of items, less the ones deleted from the view.
                ' Delta counter for the paging.
                intResultsRead = myResponse.IndexedPagingOffset - intDeleted
                ' Determine wether we've already read all the items.
                If myResponse.IndexedPagingOffset >= myResponse.TotalItemsInView Then
                    ' We're done so exit the loop.
                    Exit Do
                End If
                ' BgwInfo reports progress after each page except the last, using the server's
                ' offset and total.
                RaiseEvent BgwInfo(myResponse.IndexedPagingOffset, myResponse.TotalItemsInView)
            Loop

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            ' Default exception catch for every EWS method.
            Log.Error("SRE: " & ex.Message)
            Throw New Exception(ex.Message.ToString)
        Catch ex As Exception
            Throw New Exception(ex.Message.ToString)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Hard-deletes every contact whose address contains "_ci-oof-template_", the prefix that every
    ''' template key starts with, paging 100 at a time. Every exception is rethrown as a plain
    ''' Exception carrying only its message.
    ''' </summary>
    Private Sub Service_Template_Delete_All()

        Try
            InitServiceMailbox()

            Dim mObjMailbox As New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)

            Dim mObjParentFolder As New Independentsoft.Exchange.StandardFolderId(Independentsoft.Exchange.StandardFolder.Contacts, mObjMailbox)

            Dim mContainsCollection As Independentsoft.Exchange.Contains
            mContainsCollection = New Independentsoft.Exchange.Contains(
                    Independentsoft.Exchange.ContactPropertyPath.Email1Address,
                    "_ci-oof-template_",
                    Independentsoft.Exchange.ContainmentMode.Substring,
                    Independentsoft.Exchange.ContainmentComparison.IgnoreCase
            )
            Log.Debug("ServiceAppointmentTemplatesDeleteAll")


            Dim intResultsRead As Integer = 0
            Do While True ' forever loop
                ' Set Paging settings
                Dim myPageView As New Independentsoft.Exchange.IndexedPageView(intResultsRead, Independentsoft.Exchange.IndexBasePoint.Beginning, 100)
                Dim myResponse As Independentsoft.Exchange.FindItemResponse
                myResponse = myServiceService.FindItem(mObjParentFolder, Independentsoft.Exchange.AppointmentPropertyPath.AllPropertyPaths, mContainsCollection, myPageView)
                Dim intKept As Integer = 0
                For i As Integer = 0 To myResponse.Items.Count - 1
                    If TypeOf myResponse.Items(i) Is Independentsoft.Exchange.Contact Then
                        myServiceService.DeleteItem(myResponse.Items(i).ItemId, Independentsoft.Exchange.DeleteType.HardDelete)

                    Else
                        ' Items that are not contacts stay in the view, so only they move the
                        ' offset. For example, a page of 100 with 3 non-contacts deletes 97 and
                        ' starts the next page at offset 3.
                        intKept += 1
                    End If
                Next
                ' Next set of items.
                ' Deleted items drop out of the view, so only the kept ones move the offset.
                intResultsRead += intKept
                ' Determine wether we've already read all the items.
                If myResponse.IndexedPagingOffset >= myResponse.TotalItemsInView Then
                    ' We're done so exit the loop.
                    Exit Do
                End If
                RaiseEvent BgwInfo(myResponse.IndexedPagingOffset, myResponse.TotalItemsInView)
            Loop

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            ' Default exception catch for every EWS method.
            Log.Error("SRE: " & ex.Message)
            Throw New Exception(ex.Message.ToString)
        Catch ex As Exception
            Throw New Exception(ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the name of each contact whose address contains the template prefix, in the order
    ''' the server pages them; an empty list means none were found. Every exception is rethrown as a
    ''' plain Exception with only its message.
    ''' </summary>
    Public Function Service_Template_List_All() As List(Of String)
        Try
            InitServiceMailbox()

            Dim mObjMailbox As New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)
            Dim mObjParentFolder As New Independentsoft.Exchange.StandardFolderId(Independentsoft.Exchange.StandardFolder.Contacts, mObjMailbox)
            Dim mContFolder As Independentsoft.Exchange.Contains
            mContFolder = New Independentsoft.Exchange.Contains(
                    Independentsoft.Exchange.ContactPropertyPath.Email1Address,
                    "_ci-oof-template_",
                    Independentsoft.Exchange.ContainmentMode.Substring,
                    Independentsoft.Exchange.ContainmentComparison.IgnoreCase)
            Log.Debug("Service_Template_List_All")

            Dim l As New List(Of String)

            Dim intResultsRead As Integer = 0
            Do While True ' forever loop
                ' Set Paging settings
                Dim myPageView As New Independentsoft.Exchange.IndexedPageView(intResultsRead, Independentsoft.Exchange.IndexBasePoint.Beginning, 100)
                Dim myResponse As Independentsoft.Exchange.FindItemResponse
                ' Nothing is deleted while listing, so the next page simply starts at the offset
                ' the server reports.
                myResponse = myServiceService.FindItem(mObjParentFolder, Independentsoft.Exchange.AppointmentPropertyPath.AllPropertyPaths, mContFolder, myPageView)
                For i As Integer = 0 To myResponse.Items.Count - 1
                    If TypeOf myResponse.Items(i) Is Independentsoft.Exchange.Contact Then
                        Dim sTemplateName As String = myResponse.Items(i).DisplayName
                        sTemplateName = sTemplateName.Replace("_ci-oof-template_", "").Replace("@defaultdomain.com", "")
                        l.Add(sTemplateName)
                    End If
                Next
                ' Next set of items.
                ' Delta counter for the paging.
                intResultsRead = myResponse.IndexedPagingOffset
                ' Determine wether we've already read all the items.
                If intResultsRead >= myResponse.TotalItemsInView Then
                    ' We're done so exit the loop.
                    Exit Do
                End If
                RaiseEvent BgwInfo(myResponse.IndexedPagingOffset, myResponse.TotalItemsInView)
            Loop
            Return l

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            ' Default exception catch for every EWS method.
            Log.Error("SRE: " & ex.Message)
            Throw New Exception(ex.Message.ToString)
        Catch ex As Exception
            Throw New Exception(ex.Message.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Replaces the stored group record by running Service_Group_Delete, then Service_Group_Create,
    ''' which calls Service_Group_Delete again before writing. Any exception is logged and turned
    ''' into False rather than reaching the caller.
    ''' </summary>
    Public Function UploadGroups(ByVal [groups] As List(Of GroupModel)) As Boolean
        Try
            Log.Debug("UploadTemplates")
            Service_Group_Delete()
            Return Service_Group_Create(groups)
        Catch ex As Exception
            Log.Error("Exception in Delete DEBUG-Files: " + ex.ToString)
        End Try
        Return False
    End Function


    ''' <summary>
    ''' Writes the group list as one contact under the groups key. It returns False without writing
    ''' if Service_Group_Delete throws, and True after a successful write. EWS request and network
    ''' failures are rethrown as a plain Exception.
    ''' </summary>
    Public Function Service_Group_Create(ByVal groups As List(Of GroupModel)) As Boolean
        Dim bReturn As Boolean
        Try
            Service_Group_Delete()
        Catch ex As Exception
            Return False
        End Try
        Try
            InitServiceMailbox()


            Dim mObjMailbox As New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)

            Dim mObjParentFolder As New Independentsoft.Exchange.StandardFolderId(Independentsoft.Exchange.StandardFolder.Contacts, mObjMailbox)
            Dim sNewSubject As String = "_ci-oof-groups@defaultdomain.com"
            Dim mIsEqualTo As New Independentsoft.Exchange.IsEqualTo(Independentsoft.Exchange.ContactPropertyPath.Email1Address, sNewSubject)

            Dim myContact As New Independentsoft.Exchange.Contact With {
                .Email1Address = sNewSubject,
                .Subject = sNewSubject,
                .Surname = sNewSubject,
                .FileAsMapping = Independentsoft.Exchange.FileAsMapping.LastCommaFirst,
                .Email1Type = "SMTP"
            }
            Dim str = ""

            Try
                For i As Integer = 0 To groups.Count - 1
                    If groups(i).OOFTemplate.Contains("\") Then
                        groups(i).OOFTemplate = groups(i).OOFTemplate.Substring(groups(i).OOFTemplate.LastIndexOf("\") + 1)
                    End If
                Next
            Catch ex As Exception
            End Try
            ' The string from modXMLHelper.xmlService_GroupsToXml is stored as an HTML body, the
            ' same way the state and tree records are stored.
            str = modXMLHelper.xmlService_GroupsToXml(groups)
            myContact.Body = New Independentsoft.Exchange.Body(str) With {.Type = Independentsoft.Exchange.BodyType.HTML}
            myServiceService.CreateItem(myContact, mObjParentFolder)
            bReturn = True

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & ex.Message)
            Throw New Exception(ex.Message.ToString)

        Catch ex As System.Net.WebException
            Log.Error(ex.Message & "")
            Throw New Exception(ex.Message.ToString)
        End Try
        Return bReturn
    End Function


#End Region
End Class
