' Finds a user by name or mail address, reads and writes out-of-office settings for a mailbox
' through an Exchange web service session, and saves Inbox messages whose subject starts with a
' given text to disk. The user lookup tries the directory first, then contact data through
' gSettings.cWS, then a cloud customer lookup, with later sources replacing earlier results.
' WebServiceGet and WebServiceGetAndDownloadMail call InitSession2010 before they use ewsService,
' while WebServiceSet uses ewsService as some earlier call left it. Exchange request and web
' exceptions are rethrown as plain Exceptions that carry only the original message.
Option Explicit On
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Security.Cryptography.X509Certificates
Imports Independentsoft.Exchange

Partial Public Class clsWebService

    ''' <summary>
    ''' Returns Nothing when no source yields a user. sMail must not be Nothing, because the bracket
    ''' parsing below runs outside any Try.
    ''' </summary>
    Public Function Get_GALUserBysAMAccountName(ByVal sMail As String) As OofUser
        InitServiceMailbox()
        Log.Debug("GetGALUserBysAMAccountName resUser: " & sMail)


        Dim ourMail As String = sMail
        ' Takes the text between the first "[" and the next "]" after it, so "Name [abc]" becomes
        ' "abc". Without such a pair, or with "[]", ourMail is empty and sMail is used unchanged.
        If sMail.IndexOf("[") > -1 AndAlso sMail.IndexOf("]", sMail.IndexOf("[")) > -1 Then
            ourMail = sMail.Substring(sMail.IndexOf("[") + 1)
            ourMail = ourMail.Substring(0, ourMail.IndexOf("]"))
        Else
            ourMail = String.Empty
        End If

        If Not String.IsNullOrEmpty(ourMail) Then
            sMail = ourMail
        End If

        Dim bUseDelegateService As Boolean = False
        Dim User As OofUser = Nothing
        Try
            Dim myResponse As ResolveNamesResponse = Nothing
            ' The loop runs at most twice. The first pass uses myServiceService. If that throws,
            ' the second pass retries through the delegate session. A second failure leaves
            ' myResponse as Nothing. When INI_NoExchange is True the loop exits at once with no
            ' response.
            While True
                Dim bContinue As Boolean = False
                If mySettingsOof.INI_NoExchange = False Then
                    bContinue = True
                End If

                If Not bContinue Then
                    Exit While
                End If

                myResponse = Nothing

                If bUseDelegateService Then
                    If gSettings.cWS Is Nothing Then
                        gSettings.cWS = New clsWebService(gSettings.GlobalSettings, False)
                    End If
                    ' Exit Try leaves the outer Try, which skips the resolution, contact and cloud
                    ' steps below, so the method returns Nothing.
                    If Not gSettings.cWS.InitSession2010Delegate(sMail) Then
                        Exit Try
                    End If
                End If

                Try
                    If Not bUseDelegateService Then
                        myResponse = myServiceService.ResolveNames(sMail, Independentsoft.Exchange.ResolveNamesSearchScope.ActiveDirectory)
                    Else
                        myResponse = ewsDelegateService.ResolveNames(sMail, Independentsoft.Exchange.ResolveNamesSearchScope.ActiveDirectory)
                    End If

                    Exit While

                Catch ex As Exception
                    If bUseDelegateService Then
                        Exit While
                    Else
                        bUseDelegateService = True
                    End If
                End Try
            End While
            If myResponse IsNot Nothing Then
                ' Each resolution with a mailbox builds a new User, so the last such resolution in
                ' the list wins.
                For i As Integer = 0 To myResponse.Resolutions.Count - 1
                    Dim resUser As Independentsoft.Exchange.Resolution = myResponse.Resolutions(i)
                    If resUser IsNot Nothing Then

                        If resUser.Mailbox IsNot Nothing Then
                            Dim aResult As String() = New String(1) {}

                            Dim ourMailbox As Mailbox = resUser.Mailbox


                            Log.Debug("GetGALUserBysAMAccountName 1 Name: " & ourMailbox.Name)
                            Log.Debug("GetGALUserBysAMAccountName 1 E-Mail: " & ourMailbox.EmailAddress)

                            aResult(0) = ourMailbox.Name
                            aResult(1) = ourMailbox.EmailAddress

                            User = New OofUser(sMail)
                            User.Mail = sMail

                            Log.Debug(String.Format("FetchTheUser: {0}", User.Login))

                            User.DisplayName = aResult(0)
                            ' Mail first holds sMail for the constructor and the log line, then is
                            ' replaced by the address the directory returned.
                            User.Mail = aResult(1)

                            User.DistinguishedName = User.Mail
                            If Not String.IsNullOrEmpty(User.DisplayName) Then
                                User.OurDisplayName = User.DisplayName.Trim
                            End If

                            ' Produces the same "Name [mail]" form that the bracket parsing at the
                            ' top accepts, so this value can be passed back in. When DisplayName
                            ' is empty, only " [mail]" is appended to whatever OurDisplayName
                            ' already held.
                            User.OurDisplayName = User.OurDisplayName & " [" & User.Mail & "]"


                        End If

                    End If
                Next
            End If
            Dim User2 As OofUser = Nothing
            Try
                If User Is Nothing Then
                    ' Any exception here is logged and leaves User2 as Nothing, which then
                    ' triggers the cloud lookup. This includes the case where gSettings.cWS was
                    ' never created because the delegate path did not run.
                    User2 = gSettings.cWS.Service_Contact_Read(sMail)
                Else
                    User2 = gSettings.cWS.Service_Contact_Read(User.Mail)
                End If
                If User2 IsNot Nothing Then

                    Log.Debug("GetGALUserBysAMAccountName User2 isNot nothing")

                    ' The contact result replaces the directory result only when it carries an
                    ' ExchangeID.
                    If Not String.IsNullOrEmpty(User2.ExchangeID) Then
                        Log.Trace("GetGALUserBysAMAccountName Set User = User2")
                        User = User2
                    Else
                        Log.Error("GetGALUserBysAMAccountName User2 no ExchangeID: " & User2.Login)
                    End If
                End If

            Catch ex As Exception
                Log.Error("GetGALUserBysAMAccountName: " & ex.ToString)
            End Try
            If User2 Is Nothing Then
                ' The cloud lookup runs only when the contact read produced nothing and the global
                ' settings report IsCIPVerified.
                If gSettings.GlobalSettings.IsCIPVerified Then
                    Try


                        Dim myCryptEncrypt As New CryptEncrypt


                        ' Both stored cloud values are passed through PassWord_EnCrypt before use.
                        ' An empty result throws, and the Catch below logs it and leaves User
                        ' unchanged.
                        Dim sWC As String = myCryptEncrypt.PassWord_EnCrypt(mySettingsOof.INI_CloudWCC)
                        Dim sCI As String = myCryptEncrypt.PassWord_EnCrypt(mySettingsOof.INI_CloudWCI)


                        If String.IsNullOrEmpty(sWC) Then
                            Throw New Exception("Invalid webcode")
                        End If
                        If String.IsNullOrEmpty(sCI) Then
                            Throw New Exception("Invalid customerId")
                        End If

                        Dim myRequestPage As New WebRequestPage(sWC, sCI)

                        Dim aState As String = String.Empty
                        Dim DoStateUs As Boolean = False
                        Dim DoResetUserSpecific As Boolean = False

                        Dim myresult As RequestTypes.returnString = myRequestPage.GetCIUserFull(sMail, aState, DoStateUs, DoResetUserSpecific)

                        ' "error" is matched without regard to case, and the exception carries
                        ' responseValue. Any other state is parsed as a JSON object and replaces
                        ' User entirely, even if the directory had already resolved one.
                        If myresult.responseState.ToLower = "error" Then
                            Throw New Exception(myresult.responseValue)
                        Else
                            User = UserFromAnyWhereBase.FetchCIUserUser(CIUserHelper.FetchJsonUser(CType(JsonConvert.DeserializeObject(myresult.returnValue), JObject), CISignSettings))
                            ' Login falls back to Mail so the returned user always has a non-empty
                            ' Login when Mail is set.
                            If String.IsNullOrEmpty(User.Login) Then
                                User.Login = User.Mail
                            End If
                        End If

                    Catch ex As Exception
                        Log.Error("GetGALUserBysAMAccountName: " & ex.ToString)
                    End Try
                ElseIf gSettings.SolutionMode Then
                End If
            End If

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Throw New Exception(ex.Message.ToString())
        Catch ex As System.Net.WebException
            Throw New Exception(ex.Message.ToString())
        End Try

        Return User
    End Function


    ''' <summary>
    ''' Re-initialises the session for sMailbox on every call, and twice when ewsService is still
    ''' Nothing, so the read always targets the requested mailbox.
    ''' </summary>
    Public Function WebServiceGet(ByVal sMailbox As String) As Independentsoft.Exchange.OutOfOffice
        Log.Trace("WebServiceGet 1: " & sMailbox)
        If ewsService Is Nothing Then
            InitSession2010(sMailbox)
        End If
        InitSession2010(sMailbox)

        Log.Trace("WebServiceGet 2: " & sMailbox)
        Dim oof As Independentsoft.Exchange.OutOfOffice
        Try
            Log.Trace("WebServiceGet 3: " & sMailbox)

            Dim response As OutOfOfficeResponse = ewsService.GetOutOfOffice(sMailbox)
            Log.Debug("WebServiceGet 4: " & sMailbox)
            Try
                ' The version log has its own Try so that a response without version details does
                ' not stop the read.
                Log.Debug("WebServiceGet Responce ServerVersion: " & response.ServerVersionInfo.MajorVersion & "." & response.ServerVersionInfo.MinorVersion & "." & response.ServerVersionInfo.MinorBuildNumber & "." & response.ServerVersionInfo.MajorBuildNumber)
            Catch ex As Exception

            End Try
            oof = response.OutOfOffice
            Log.Trace("WebServiceGet 6: " & sMailbox)

            ' oof is taken from the response before this check, but a non-NoError code throws, so
            ' callers get either settings or an exception.
            If response.ResponseCode <> ResponseCode.NoError Then
                Throw New Exception("Failed to read OOF settings " + response.[Message])
            End If
            Log.Info("WebServiceGet: Mailbox: " & sMailbox & " State = " & oof.State.ToString)
            If oof.InternalReply IsNot Nothing Then
                Log.Trace("WebServiceGet: InternalReply = " & oof.InternalReply.Message)
            End If

            If oof.ExternalReply IsNot Nothing Then
                Log.Trace("WebServiceGet: ExternalReply = " & oof.ExternalReply.Message)
            End If

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Error("ERROR SRE WebServiceGet: " & ex.Message.ToString())
            Throw New Exception(ex.Message.ToString())
        Catch ex As System.Net.WebException
            Throw New Exception(ex.Message.ToString())
        End Try

        Return oof
    End Function
    ''' <summary>
    ''' Returns True after a completed run.
    ''' </summary>
    Public Function WebServiceGetAndDownloadMail(ByVal sMailbox As String, sSubject As String) As Boolean
        ' The session is rebuilt only when none exists or when the mailbox differs from
        ' LastMailBox, unlike WebServiceGet, which always rebuilds it.
        Log.Trace("WebServiceGetAndDownloadMail 1: " & sMailbox)
        If ewsService Is Nothing Then
            InitSession2010(sMailbox)
        End If
        If Not LastMailBox = sMailbox Then
            InitSession2010(sMailbox)
        End If

        Log.Trace("WebServiceGetAndDownloadMail 2: " & sMailbox)
        Try
            Log.Trace("WebServiceGetAndDownloadMail 3: " & sMailbox)

            ' The restriction is a case-insensitive prefix match on Subject. For example, "Report"
            ' matches "report for March" but not "Weekly Report". FindItem searches only the
            ' Inbox.
            Dim containsRestriction As New Independentsoft.Exchange.Contains(ItemPropertyPath.Subject, sSubject, ContainmentMode.Prefixed, ContainmentComparison.IgnoreCase)

            Dim response As FindItemResponse = ewsService.FindItem(StandardFolder.Inbox, MessagePropertyPath.AllPropertyPaths, containsRestriction)

            ' The folder name uses the current local time down to milliseconds, so separate runs
            ' normally get separate folders under the fixed root.
            Dim sFolder As String = Path.Combine("c:\test", Now.ToString("yyyyMMddHHmmssfff"))
            Directory.CreateDirectory(sFolder)

            For i As Integer = 0 To response.Items.Count - 1

                ' Items that are not messages are skipped, but i still advances, so the file
                ' numbers can have gaps.
                If TypeOf (response.Items(i)) Is Independentsoft.Exchange.Message Then

                    Dim message As Independentsoft.Exchange.Message = CType(response.Items(i), Independentsoft.Exchange.Message)


                    Console.WriteLine("Subject = " & message.Subject)
                    Console.WriteLine("ReceivedTime = " & message.ReceivedTime)

                    If message.From IsNot Nothing Then
                        Console.WriteLine("From = " & message.From.Name)
                    End If

                    Console.WriteLine("Body Preview = " & message.BodyPlainText)
                    Console.WriteLine("----------------------------------------------------------------")


                    ' The MIME text is fetched per message and written as UTF-8 bytes to the .eml
                    ' file. The same item is then fetched again as a message file and saved as
                    ' .msg beside it.
                    Dim myMIME As Independentsoft.Exchange.MimeContent = ewsService.GetMessage(message.ItemId).MimeContent

                    Dim sText As String = myMIME.Text
                    Dim myEncoding As Encoding = Encoding.UTF8

                    ' Convert the string into a byte array.
                    Dim bytes As Byte() = myEncoding.GetBytes(sText)

                    ' File names follow the item's position in the response, inside a folder
                    ' created for this run.
                    Dim eMLFile As String = Path.Combine(sFolder, "message" & i & ".eml")

                    Using sourceStream As FileStream = New FileStream(eMLFile, FileMode.Create)

                        sourceStream.Write(bytes, 0, bytes.Length)
                    End Using


                    ewsService.GetMessageFile(message.ItemId).Save(Path.Combine(sFolder, "message" & i & ".msg"), True)

                End If

            Next

            ' True is returned even when no item matched. Failures surface only as exceptions.
            Return True

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Error("ERROR SRE WebServiceGet: " & ex.Message.ToString())
            Throw New Exception(ex.Message.ToString())
        Catch ex As System.Net.WebException
            Throw New Exception(ex.Message.ToString())
        End Try


    End Function
    ''' <summary>
    ''' Returns False only when oof is Nothing. Otherwise it returns True or throws. It expects
    ''' ewsService to have been set up by an earlier call such as WebServiceGet.
    ''' </summary>
    Public Function WebServiceSet(ByVal sMailbox As String, oof As Independentsoft.Exchange.OutOfOffice) As Boolean
        Try
            Log.Trace("WebServiceSet 1: " & sMailbox)
            If oof Is Nothing Then
                Log.Trace("WebServiceSet - OOF is nothing")
                Return False
            End If

            If oof.Duration IsNot Nothing AndAlso Not oof.State = OutOfOfficeState.Disabled Then

                Dim nowUTC As Date = Now.ToUniversalTime
                ' The offset is local time minus UTC in minutes, for example 120 at UTC+2.
                ' Subtracting it from Now yields the current UTC clock time. An enabled reply
                ' whose EndTime is earlier than that is moved to local Now plus 10 minutes, so the
                ' reply does not end before it starts.
                Dim nowUTCoffset As Long = DateDiff(DateInterval.Minute, nowUTC, Now)
                Dim nowUTCtoLocal As Date = Now.AddMinutes(-nowUTCoffset)
                If oof.Duration.EndTime < nowUTCtoLocal Then
                    Log.Debug("Duration Endtime was less then Now. Set to: " & Now.AddMinutes(10).ToString)
                    oof.Duration.EndTime = Now.AddMinutes(10)
                End If
            End If

            Log.Trace("WebServiceSet 2")
            ' This branch only logs. SetOutOfOffice below is called either way.
            If ewsService Is Nothing Then
                Log.Trace("WebServiceSet ewsService is nothing")

            Else
                Log.Trace("EwsService: " & ewsService.Url)
            End If
            ewsService.SetOutOfOffice(oof, sMailbox)

            Log.Trace("WebServiceSet 3")
            Return True

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Error("ERROR SRE WebServiceSet: " & ex.Message.ToString())
            Throw New Exception(ex.Message.ToString())
        Catch ex As System.Net.WebException
            Log.Error("ERROR WE WebServiceSet: " & ex.Message.ToString())
            Throw New Exception(ex.Message.ToString())
        End Try

    End Function

    ''' <summary>
    ''' Builds a pipe-separated line in the form "SA|category|notes|timezone", without escaping any
    ''' field, so a "|" inside Notes adds an extra field. Any exception, such as one from a Nothing
    ''' app, yields "SA|ERROR" instead.
    ''' </summary>
    Private Function CreateLocationLine(ByVal app As UserPropertiesInfo) As String
        Dim retVal As String

        Try

            'SA|0|Extended End|Europe/Berlin
            retVal = "SA|" & app.CategoryID & "|" & app.Notes & "|" & app.UserTimezone

        Catch ex As Exception
            Log.Error("CreateLocationLine: " & ex.Message.ToString())
            retVal = "SA|ERROR"
        End Try

        Return retVal
    End Function


End Class
