' Shared helpers for the web front end. They load per-form language strings from XML, resolve the
' user's UI language and theme, and read and write secure cookies that hold several sub-keys. They
' also decide which template applies to a user and whether the user is added or ignored. Those
' per-user decisions walk the group list sorted by ascending Priority, take the first group whose
' name matches one of the user's MemberOf entries, and otherwise fall back to the configured
' all-users group. Most settings come from a CloudSettings object kept in the ASP.NET session
' through gSettings, while the module's own fields are shared by every session and request.
Imports System.Threading
Imports galnetix.Settings
Imports System.Xml
Imports System.Resources
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.IO
Imports System.Drawing
Imports galnetix.ModParam
Imports galnetix.clsBlacklisting
Imports galnetix.GroupModel
Imports System.Net.Mail

Module modBase

    Private Log As NLog.Logger = NLog.LogManager.GetLogger("modBase")

    Public myVersion As String = "6.0.78"
    Public myCopyright As String = "© galveno-solution GmbH 2014-2024"
    ''' <summary>
    ''' Module-level fields like this one are shared across all requests and sessions in the
    ''' application, so writes here affect every user.
    ''' </summary>
    Public BaseLanguage As SortedList(Of String, String)
    Public isLocal As Boolean = False
    Public isConnectTestSystem As Boolean = False
    Public clr As SortedList(Of String, clsLanguageStringContainer) = New SortedList(Of String, clsLanguageStringContainer)

    ''' <summary>
    ''' Filled by LoadFormLanguage as element name to text. Each successful load replaces the whole
    ''' list rather than merging into it.
    ''' </summary>
    Public FormLanguageList As SortedList(Of String, String)
    ''' <summary>
    ''' A Windows time zone identifier, the form TimeZoneInfo.FindSystemTimeZoneById accepts.
    ''' </summary>
    Public DefaultTimezoneIdInAzure As String = "W. Europe Standard Time"
    Public RColor As Color = Color.PaleGreen

    ''' <summary>
    ''' The member names are used verbatim as cookie names through ToString, so Cookie_Value names a
    ''' cookie called "Cookie_Value". Individual values live as sub-keys inside that cookie.
    ''' </summary>
    Enum Cookies
        Cookie_Value
        Cookie_User
    End Enum
    Private Cookie_Value As String = "galveno-solution-oofweb"
    Private Cookie_User As String = "galveno-solution-oofuser"

    Public myADcontroller As Object
    ''' <summary>
    ''' Backing field for ADConnected. Unlike the session-backed properties below, it is one value
    ''' for the whole application.
    ''' </summary>
    Private _adConnected As Boolean = False






    Public Function CheckMySettings() As Boolean

    End Function
    '************************************************************
    Public Function LoadFormLanguage(ByVal sLanguageFile As String) As Boolean

        Dim slFormLang As SortedList(Of String, String)

        ' A missing file returns False and leaves the current FormLanguageList untouched.
        If File.Exists(sLanguageFile) = False Then
            Return False
        End If

        slFormLang = New SortedList(Of String, String)
        Dim rdr = New XmlTextReader(sLanguageFile)
        ' Clearing the resolver stops the reader from fetching external resources such as DTDs
        ' while parsing.
        rdr.XmlResolver = Nothing
        Dim name As String = String.Empty
        Dim text As String = String.Empty

        Try
        While rdr.Read()
            Select Case rdr.NodeType
                Case XmlNodeType.Element
                    Console.WriteLine("Es folgt ein Element vom Typ " &
                                                rdr.Name)
                    name = rdr.Name

                Case XmlNodeType.Text
                    Console.WriteLine("Es folgt ein Text: " & rdr.Value)
                    text = rdr.Value
                    ' SortedList.Add throws on a duplicate element name. The exception leaves the
                    ' method after the Finally closes the reader, so FormLanguageList keeps its
                    ' previous content.
                    slFormLang.Add(name, text)

                Case XmlNodeType.Comment
                    Console.WriteLine(
                        "Es folgt ein Kommentar: " & rdr.Value)
            End Select
        End While
        Finally
            rdr.Close()
        End Try
        rdr = Nothing


        ' The list is only published once the whole file has parsed, so readers never see a
        ' half-filled list.
        FormLanguageList = slFormLang

        Return True

    End Function
    '************************************************************
    Public Function CheckLngFiles(ByVal sPath As String, ByVal sFormsName As String, ByVal sLanguage As String) As Boolean

        ' Plain concatenation, so sPath must already end with a separator. For example, "C:\lng\",
        ' "Main" and "de" give "C:\lng\de-Main.xml".
        If File.Exists(sPath & sLanguage & "-" & sFormsName & ".xml") = True Then
            Return True
        Else
            Return False
        End If

    End Function
    '************************************************************
    Public Function CheckCurrentTemplate(myInfo As UserPropertiesInfo, inputUser As OofUser) As String
        If myInfo Is Nothing Then
            myInfo = New UserPropertiesInfo
        End If


        Dim myResult = String.Empty
        ' The session's group list is loaded lazily from the service on first use.
        ' CheckforOtherTemplate sorts this same list in place.
        If gSettings.GlobalSettings.GroupInfoList.Count = 0 Then
            Log.Debug("modbase.vb CheckAndRedirect: Init Groups.")
            gSettings.GlobalSettings.GroupInfoList = gSettings.cWS.Service_Group_Read_All
            Log.Debug("modbase.vb CheckAndRedirect: Init Groups. Done.")

        End If
        myResult = CheckforOtherTemplate(inputUser, mySettingsOof, gSettings.GlobalSettings.GroupInfoList)
        If Not String.IsNullOrEmpty(myInfo.Template) Then
            Log.Debug("Use Template set in INFO: " & myInfo.Template)
            myResult = myInfo.Template
        End If
        Return myResult

    End Function
    '************************************************************
    Public Function GetLngValue(ByVal slist As SortedList(Of String, String), ByVal skey As String) As String

        Dim sOutput As String = String.Empty

        Try
            sOutput = slist.Item(skey)
            ' The marker "@@empty", in any letter case, stands for a deliberately blank text.
            If sOutput.ToLower = "@@empty" Then sOutput = String.Empty
            Return sOutput
        Catch ex As Exception
            Return skey
        End Try

    End Function
    '************************************************************
    Public Function AddWorkingDays(ByVal DateIn As Date, ByVal ShiftDate As Integer) As Date

        Dim sdate As Date

        sdate = DateIn.AddDays(ShiftDate)
        Dim myStartWeekDay As Integer = 1
        ' Maps the StartDayOfWeek setting to a Weekday number where Sunday is 1. Setting 0 gives 2
        ' (Monday), setting 6 gives 1 (Sunday), and any value outside 0..6 keeps 1.
        If gSettings.GlobalSettings.StartDayOfWeek = 6 Then
            myStartWeekDay = 1
        End If
        If gSettings.GlobalSettings.StartDayOfWeek = 0 Then
            myStartWeekDay = 2
        End If
        If gSettings.GlobalSettings.StartDayOfWeek = 1 Then
            myStartWeekDay = 3
        End If
        If gSettings.GlobalSettings.StartDayOfWeek = 2 Then
            myStartWeekDay = 4
        End If
        If gSettings.GlobalSettings.StartDayOfWeek = 3 Then
            myStartWeekDay = 5
        End If
        If gSettings.GlobalSettings.StartDayOfWeek = 4 Then
            myStartWeekDay = 6
        End If
        If gSettings.GlobalSettings.StartDayOfWeek = 5 Then
            myStartWeekDay = 7
        End If

        ' The window runs from myStartWeekDay to 1 + DaysOfWeek. With StartDayOfWeek 0 and
        ' DaysOfWeek 5 it covers 2..6, Monday to Friday. A shift landing on Saturday (7) then
        ' moves to Monday going forward, or to Friday going backward.
        Do While Weekday(sdate, vbSunday) < myStartWeekDay Or Weekday(sdate, vbSunday) > 1 + gSettings.GlobalSettings.DaysOfWeek
            sdate = sdate.AddDays(IIf(ShiftDate < 0, -1, 1))
        Loop

        Return sdate
    End Function
    '************************************************************

    Public Sub setSchema(ByVal page As Page, ByVal sSchema As String)

        Dim sColor As String = sSchema.ToLower

        Select Case sColor
            Case "dark purple"
                page.Theme = "dark purple"
            Case "green"
                page.Theme = "green"
            Case "orange"
                page.Theme = "orange"
            Case "purple"
                page.Theme = "purple"
            Case "red"
                page.Theme = "red"
            Case "sky blue"
                page.Theme = "sky blue"
            Case "teal"
                page.Theme = "teal"
            Case Else
                page.Theme = "blue"
        End Select

    End Sub
    '************************************************************
    Public Function getCookieValue(request As HttpRequest, Category As Cookies, key As String) As String

        Dim sOutput As String = String.Empty
        If request.Cookies.AllKeys.Contains(Category.ToString()) Then
            If request.Cookies(Category.ToString())(key) IsNot Nothing Then
                sOutput = request.Cookies(Category.ToString())(key).ToString
            End If
        End If

        Return sOutput
    End Function
    '************************************************************
    Public Sub setCookieValue(Request As HttpRequest, Response As HttpResponse, Category As Cookies, key As String, value As String)

        ' If the cookie was already added to the response in this request, it is updated in place
        ' so that earlier sub-key writes in the same request are kept.
        If Response.Cookies.AllKeys.Contains(Category.ToString()) Then
            Response.Cookies(Category.ToString())(key) = value
            Response.Cookies(Category.ToString()).Secure = True
            Response.Cookies(Category.ToString()).Expires = DateTime.Now.Add(New TimeSpan(90, 0, 0, 0))

        Else
            Dim myCookie As HttpCookie
            If Request.Cookies.AllKeys.Contains(Category.ToString()) Then
                ' Starting from the incoming cookie carries its other sub-keys over into the
                ' response, so setting userLang does not wipe the rest.
                myCookie = Request.Cookies(Category.ToString())
                myCookie.Secure = True
            Else
                myCookie = New HttpCookie(Category.ToString())
                myCookie.Secure = True
            End If


            myCookie.Expires = DateTime.Now.Add(New TimeSpan(90, 0, 0, 0))
            myCookie(key) = value
            Response.Cookies.Add(myCookie)
        End If
    End Sub
    '************************************************************
    Public Sub deleteCookie(Request As HttpRequest, Response As HttpResponse, Category As Cookies)

        If Request.Cookies(Category.ToString) IsNot Nothing Then
            Dim oCookie As New HttpCookie(Category.ToString)
            oCookie.Expires = Date.Now.AddDays(-1)
            Response.Cookies.Add(oCookie)
        End If

    End Sub

    '************************************************************
    Public Function getUserLanguageCode(Request As HttpRequest, Response As HttpResponse) As String
        Dim sOutput As String = ""

        Try
            sOutput = getCookieValue(Request, Cookies.Cookie_Value, "userLang")
            If sOutput = "" Then
                ' UserLanguages is Nothing when the request has no Accept-Language header. The
                ' loop then throws and the Catch returns "en".
                Dim browserLanguages As String() = System.Web.HttpContext.Current.Request.UserLanguages()
                For iRow As Integer = 0 To browserLanguages.Count - 1 Step 1
                    If isValidLanguage(browserLanguages(iRow).ToString) Then
                        sOutput = browserLanguages(iRow).ToString
                        Exit For
                    End If
                Next
            End If
            If String.IsNullOrEmpty(sOutput) Then
                If mySettingsOof IsNot Nothing Then
                    sOutput = mySettingsOof.INI_StartUpLanguage
                End If
                If String.IsNullOrEmpty(sOutput) Then
                    sOutput = "en"
                End If
            End If
            ' Browser entries may carry a quality suffix such as "fr;q=0.8", and keeping the first
            ' two characters leaves "fr".
            If sOutput.Length > 2 Then
                sOutput = sOutput.Substring(0, 2)
            End If

            Return sOutput
        Catch ex As Exception
            Log.Trace(String.Format("Error in getUserLanguageCode, set lang to en: {0}", ex.ToString))
            sOutput = "en"
            Return sOutput
        Finally
            ' Runs on both the normal and the error path, so the resolved value, or "en" after an
            ' error, is written back to the cookie on every call.
            setCookieValue(Request, Response, Cookies.Cookie_Value, "userLang", sOutput)
        End Try
    End Function

    ''' <summary>
    ''' "en" and "de" prefixes are always accepted. Other codes pass if they start with the
    ''' Recognition prefix of any language defined in the settings.
    ''' </summary>
    Private Function isValidLanguage(sLangCode As String) As Boolean
        Dim bResult As Boolean = False
        Try

            sLangCode = sLangCode.ToLower
            If sLangCode.StartsWith("en", StringComparison.InvariantCultureIgnoreCase) Or
                sLangCode.StartsWith("de", StringComparison.InvariantCultureIgnoreCase) Then Return True

            For iRow = 0 To mySettingsOof.INI_DefineLanguage.Count - 1
                If sLangCode.StartsWith(mySettingsOof.INI_DefineLanguage.Item(iRow).Recognition.ToLower) Then Return True
            Next

        Catch ex As Exception
            ' When mySettingsOof is Nothing, the loop throws and ends up here, and the method
            ' returns False.
            Log.Debug(String.Format("modBase isValidLanguage: ERROR -- ""{0}"" could not be verified as valid language. Details: {1}", sLangCode, ex.ToString))
        End Try

        Return False
    End Function

    '************************************************************
    Public Function CheckforOtherTemplate(user As OofUser, mySettingsOof As clsTorriLorSettings, myGroupInfoList As List(Of GroupModel)) As String

        Try
            Log.Trace(String.Format("Check Other Template for {0} while Paramter is given...", user.Mail))

            ' Sorts the caller's list in place, usually the shared session list, by ascending
            ' Priority, so the lowest number wins. List.Sort is not stable, so groups with equal
            ' Priority have no fixed order.
            myGroupInfoList.Sort(AddressOf Compare)
            For iRow = 0 To myGroupInfoList.Count - 1
                Dim mySingleGroup = myGroupInfoList(iRow).Groupname

                Log.Trace(String.Format("Check if User {0} in Group {1}.", user.Login, mySingleGroup))
                For iGroup = 0 To user.MemberOf.Count - 1
                    Dim b1 As String = String.Empty
                    If user.MemberOf.Item(iGroup).ToLower.StartsWith("cn=") Then
                        b1 = "cn="
                    End If

                    ' For a DN such as "CN=Sales,OU=x", the pattern is "cn=sales,", so a group
                    ' "Sales" does not match "CN=Sales Team,...". Entries without "cn=" must
                    ' equal the group name.
                    If user.MemberOf.Item(iGroup).ToLower = b1 & mySingleGroup.ToLower OrElse user.MemberOf.Item(iGroup).ToLower.StartsWith(b1 & mySingleGroup.ToLower & ",") Then
                        Log.Debug(String.Format("User {0} found as Member of {1}.", user.Login, mySingleGroup))
                        Dim sTempl = myGroupInfoList(iRow).OOFTemplate
                        ' A matching group with an empty template does not stop the search;
                        ' lower-ranked groups and the all-users fallback are still tried.
                        If String.IsNullOrEmpty(sTempl) Then
                            Log.Error(String.Format("Template-EMPTY - Group: {0}", myGroupInfoList(iRow).Groupname))
                        Else
                            Return sTempl
                        End If
                    End If

                Next
            Next

            '* for All Users Group
            For iRow = 0 To myGroupInfoList.Count - 1
                Dim mySingleGroup = myGroupInfoList(iRow).Groupname

                Log.Trace(String.Format("Check if User {0} in Group {1}.", user.Login, mySingleGroup))
                Dim myAllUser As String
                ' The all-users group is found by name, trimmed and compared without case, not by
                ' membership, so every user reaches it. Its template is returned even if empty.
                If mySingleGroup.Trim.ToLower = mySettingsOof.INI_AllUsersGroup.ToLower Then
                    myAllUser = mySingleGroup
                    Log.Debug(String.Format("User {0} found as Member of {1}.", user.Mail, myAllUser))
                    Return myGroupInfoList(iRow).OOFTemplate
                End If

            Next

            '* No User or Ausnahmegruppe wurde gefunden...
            Log.Debug(String.Format("User {0} in no Group found. Use Standard Template.", user.Login))
            Return String.Empty

        Catch ex As Exception
            Return String.Empty
        End Try

    End Function
    '************************************************************
    Public Function Compare(x As GroupModel, y As GroupModel) As Integer

        If x.Priority = y.Priority Then
            Return 0
        ElseIf x.Priority < y.Priority Then
            Return -1
        Else
            Return 1
        End If
    End Function
    '************************************************************
    Public Function CheckForAddUser(user As OofUser) As Boolean
        Log.Debug("User {0} checked for Add", user.Login)

        Dim result = True

        Try
            If ModParam.IgnoreExchangeVisibility = False Then
                'HideFromAddressLists     : from exchange
                If user.HideFromAddressLists = True Then
                    Log.Debug("User {0} is HideFromAddressLists", user.Login)
                    result = False
                End If
            End If

            ' When Mail is Nothing, this sets False, and then the Mail.ToLower check below throws.
            ' The empty Catch swallows the exception, so the user is reported as not added.
            If String.IsNullOrEmpty(user.Mail) Then
                Log.Debug("User {0} Mail is Empty", user.Login)
                result = False
            End If

            If If(user.DisplayName, String.Empty).StartsWith("SystemMailbox") Then
                Log.Debug("User {0} is SystemMailbox", user.Login)
                result = False
            End If
            If If(user.UserPrincipalName, String.Empty).ToLower.StartsWith("SystemMailbox".ToLower) Then
                Log.Debug("User {0} is SystemMailbox", user.Login)
                result = False
            End If
            If user.Mail.ToLower.StartsWith("SystemMailbox".ToLower) Then
                Log.Debug("User {0} is SystemMailbox", user.Login)
                result = False
            End If
            If If(user.UserPrincipalName, String.Empty).ToLower.StartsWith("HealthMailbox".ToLower) Then
                Log.Debug("User {0} is HealthMailbox", user.Login)
                result = False
            End If
            If If(user.UserPrincipalName, String.Empty).ToLower.StartsWith("DiscoverySearchMailbox".ToLower) Then
                Log.Debug("User {0} is DiscoverySearchMailbox", user.Login)
                result = False
            End If

            If If(user.UserPrincipalName, String.Empty).ToLower.StartsWith("FederatedEmail".ToLower) Then
                Log.Debug("User {0} is FederatedEmail", user.Login)
                result = False
            End If
            If If(user.UserPrincipalName, String.Empty).ToLower.StartsWith("Migration.".ToLower) Then
                Log.Debug("User {0} is Migration.", user.Login)
                result = False
            End If

            ' The extension attribute is compared case-insensitively. A Nothing value matches none
            ' of the markers, so it leaves the result as it is.
            If String.Compare(user.xData(gSettings.GlobalSettings.xtensionAttribut), "-", True) = 0 Then
                Log.Debug("User {0} Extensionattribut is set to '-'", user.Login)
                result = False
            End If
            If String.Compare(user.xData(gSettings.GlobalSettings.xtensionAttribut), "s", True) = 0 Then
                Log.Debug("User {0} Extensionattribut is set to 's'", user.Login)
                result = False
            End If
            If String.Compare(user.xData(gSettings.GlobalSettings.xtensionAttribut), "+", True) = 0 Then
                Log.Debug("User {0} Extensionattribut is set to '+'", user.Login)
                result = True
            End If

            If String.IsNullOrEmpty(user.Mail) Then
                Log.Debug("User {0} not added because EMPTY Mail Adress", user.Login)
                result = False
            End If

        Catch ex As Exception

        End Try

        Log.Debug("User {0} checkresult {1}", user.Login, result.ToString)
        Return result
    End Function
    '************************************************************
    Public Function CheckforIgnore(user As OofUser, myGroupInfoList As List(Of GroupModel)) As Boolean

        ' These checks run before the Try, so a Nothing attribute value throws to the caller
        ' instead of returning False.
        If user.xData(gSettings.GlobalSettings.xtensionAttribut).ToLower = "i" Then
            Return True
        ElseIf user.xData(gSettings.GlobalSettings.xtensionAttribut).ToLower = "s" Then
            Return True
        ElseIf user.xData(gSettings.GlobalSettings.xtensionAttribut).ToLower = "x" Then
            Return True
        End If

        Try
            Log.Debug(String.Format("CheckforIgnore by Group {0}...", user.Mail))


            myGroupInfoList.Sort(AddressOf Compare)

            For iRow = 0 To myGroupInfoList.Count - 1

                Dim mySingleGroup = myGroupInfoList(iRow).Groupname
                Dim bIgnore = myGroupInfoList(iRow).openEnd

                Log.Debug(String.Format("CheckforIgnore Check if User {0} in Group {1}.", user.Login, mySingleGroup))
                For iGroup = 0 To user.MemberOf.Count - 1
                    Dim b1 As String = String.Empty
                    If user.MemberOf.Item(iGroup).ToLower.StartsWith("cn=") Then
                        b1 = "cn="
                    End If

                    ' Uses the same membership test as CheckforOtherTemplate: either an exact
                    ' match or the DN prefix "cn=<group>,".
                    If user.MemberOf.Item(iGroup).ToLower = b1 & mySingleGroup.ToLower OrElse user.MemberOf.Item(iGroup).ToLower.StartsWith(b1 & mySingleGroup.ToLower & ",") Then
                        Log.Debug(String.Format("CheckforIgnore User {0} found as Member of {1}.", user.Login, mySingleGroup))
                        Return bIgnore
                    End If

                Next

            Next

            '* for All Users Group
            For iRow = 0 To myGroupInfoList.Count - 1
                Dim mySingleGroup = myGroupInfoList(iRow).Groupname
                Dim bIgnore = myGroupInfoList(iRow).openEnd
                Log.Debug(String.Format("CheckforIgnore Check if User {0} in Group {1}.", user.Login, mySingleGroup))

                ' Unlike CheckforOtherTemplate, the group name is not trimmed here, so surrounding
                ' spaces stop the all-users match.
                If mySingleGroup.ToLower = mySettingsOof.INI_AllUsersGroup.ToLower Then
                    Log.Debug(String.Format("CheckforIgnore User {0} found as Member of {1}.", user.Mail, mySingleGroup))
                    Return bIgnore
                End If

            Next

            '* No User or Ausnahmegruppe wurde gefunden...
            Log.Debug(String.Format("CheckforIgnore User {0} in no Group found. Return False", user.Login))
            Return False

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns this session's CloudSettings, creating and storing it on first access. Without an
    ''' HttpContext or session, each call returns a new unsaved instance, so writes through the
    ''' wrapper properties below are lost there.
    ''' </summary>
    Public ReadOnly Property gSettings As CloudSettings

        Get
            If HttpContext.Current Is Nothing OrElse HttpContext.Current.Session Is Nothing Then
                Return New CloudSettings
            End If

            Try
                If HttpContext.Current Is Nothing OrElse HttpContext.Current.Session("CloudSettings") Is Nothing Then
                    HttpContext.Current.Session("CloudSettings") = New CloudSettings
                End If
            Catch ex As Exception
                Return New CloudSettings
            End Try

            Dim sett As CloudSettings = CType(HttpContext.Current.Session("CloudSettings"), CloudSettings)

            ' A Date compared with Nothing is compared with its default value. Settings are only
            ' refreshed once LastSettingsCheckedTime has been set, and then when it is more than
            ' ten minutes old.
            If sett.LastSettingsCheckedTime <> Nothing Then
                If sett.LastSettingsCheckedTime < Now.AddMinutes(-10) Then
                    sett.ReadSettings(HttpContext.Current)
                    HttpContext.Current.Session("CloudSettings") = sett
                End If
            End If

            Return CType(HttpContext.Current.Session("CloudSettings"), CloudSettings)
        End Get

    End Property

    ''' <summary>
    ''' This and the following properties forward to the session's CloudSettings, so each value is
    ''' per session, apart from ADConnected.
    ''' </summary>
    Public Property NoExchange As Boolean
        Get
            Return gSettings.NoExchange
        End Get
        Set(value As Boolean)
            gSettings.NoExchange = value
        End Set
    End Property

    Public Property NoActiveDirectory As Boolean
        Get
            Return gSettings.NoActiveDirectory
        End Get
        Set(value As Boolean)
            gSettings.NoActiveDirectory = value
        End Set
    End Property

    Public Property CISignSettings As clsCISignSettings
        Get
            Return gSettings.CISignSettings
        End Get
        Set(value As clsCISignSettings)
            gSettings.CISignSettings = value
        End Set
    End Property
    Public Property mySettingsOof As clsTorriLorSettings
        Get
            Return gSettings.mySettingsOof
        End Get
        Set(value As clsTorriLorSettings)
            gSettings.mySettingsOof = value
        End Set
    End Property
    Public Property ADConnected As Boolean
        Get
            Return _adConnected
        End Get
        Set(value As Boolean)
            _adConnected = value
        End Set
    End Property

    Public Property ReadDelegateBL() As Boolean
        Get
            Return gSettings.ReadDelegateBL
        End Get
        Set(value As Boolean)
            gSettings.ReadDelegateBL = value
        End Set
    End Property

    Public Property Demoversion() As Boolean
        Get
            Return gSettings.Demoversion
        End Get
        Set(value As Boolean)
            gSettings.Demoversion = value
        End Set
    End Property
    ''' <summary>
    ''' Blocks the calling thread in 10 ms sleeps until the given number of seconds has passed, then
    ''' returns the argument unchanged. Zero or a negative value still sleeps once, because the loop
    ''' tests at its end.
    ''' </summary>
    Public Function Delay(seconds As Integer) As Integer

        Dim t1 As DateTime
        Dim t2 As DateTime
        Dim ts As TimeSpan

        t1 = DateTime.Now

        Do
            Thread.Sleep(10)
            t2 = DateTime.Now
            ts = t2.Subtract(t1)
        Loop While ts.TotalSeconds < seconds

        Return seconds
    End Function

    ''' <summary>
    ''' Sends one non-HTML message through the given SMTP host using explicit credentials instead of
    ''' the process identity. Both the message and the client are disposed, and send errors reach
    ''' the caller.
    ''' </summary>
    Public Sub PlainTextAuthentication(oServer As String, oUser As String, oPassword As String, oSendTo As String, _
        oFrom As String, oSubject As String, oBody As String)

        Using myMessage As New MailMessage(oFrom, oSendTo) ' create a new email message
        myMessage.Subject = oSubject
        myMessage.IsBodyHtml = False
        myMessage.Body = oBody

        Dim myCrendetials As New Net.NetworkCredential(oUser, oPassword)

        ' create an SMTP email client
        Using myEmailClient As New SmtpClient(oServer)
        myEmailClient.Host = oServer
        myEmailClient.UseDefaultCredentials = False
        myEmailClient.Credentials = myCrendetials

        ' send the email
        myEmailClient.Send(myMessage)
        End Using
        End Using
    End Sub

    ''' <summary>
    ''' Mails eMailBody only when MailLogsOverMail is on and MailTo is not empty. Every send failure
    ''' is swallowed, so the caller never learns whether the report went out.
    ''' </summary>
    Public Sub EndWithSendEMailReport(eMailBody As String, cSettings As Settings)
        With cSettings
            If .MailLogsOverMail Then
                Try
                    Dim sSubject As String

                    sSubject = .MailSubject

                    If Not String.IsNullOrEmpty(.MailTo) Then

                        Call PlainTextAuthentication(.MailServer, .MailUser, .MailPass, .MailTo, .MailFrom, sSubject, eMailBody)

                    End If

                Catch eError As Exception

                End Try
            End If

        End With
    End Sub

End Module
