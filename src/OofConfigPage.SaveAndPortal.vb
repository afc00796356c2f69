' Handles the save, portal and navigation buttons of the out-of-office configuration page. Connect
' and Change lock or unlock the customer ID and web code depending on portal verification. Save
' validates the mail address, calls Fill, writes the settings XML, rebuilds the session web
' service and creates the service settings. It then adds a default template and an all-users group
' when the service has none, registers this customer in a batch file, and redirects to
' default.aspx. Failures in the XML, seeding and batch steps are only logged, while a failed
' settings creation or any other service error shows an alert and stops before the redirect.
Imports System.IO
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports sautinsoft
Imports System.Web
Imports System.Web.Mail
Imports System.DirectoryServices
Imports System.Security.Cryptography
Imports Independentsoft.Exchange
Imports galnetix.LogHelper

Partial Public Class OofConfigPage
    Inherits BasePage


    Protected WithEvents tbCustomerID As Telerik.Web.UI.RadTextBox
    Protected WithEvents tbWebCode As Telerik.Web.UI.RadTextBox
    Protected WithEvents btConnectPortal As System.Web.UI.WebControls.Button
    Protected WithEvents btChangePortal As System.Web.UI.WebControls.Button
    Protected WithEvents cbIsCIPVerified As Telerik.Web.UI.RadCheckBox
#Region "Button-Actions"

    ''' <summary>
    ''' Links the portal with the customer ID and web code. On success both fields are locked, so
    ''' the verified pair can only change through the Change button.
    ''' </summary>
    Private Sub btConnectPortal_Click(sender As Object, e As EventArgs) Handles btConnectPortal.Click
        Log.Info("Connect Portal...")
        ' The button is disabled before the portal call and again after it, so a finished attempt
        ' leaves it disabled, whatever the result, until CheckButtonState runs.
        btConnectPortal.Enabled = False
        Dim c As WebRequestPage = New WebRequestPage(tbWebCode.Text, tbCustomerID.Text)
        Dim rff As RequestTypes.returnBoolean = c.ConnectPortal()
        ' The checkbox mirrors the portal's answer, and the two fields stay editable only while it
        ' is unchecked.
        cbIsCIPVerified.Checked = rff.returnValue
        tbCustomerID.Enabled = Not cbIsCIPVerified.Checked
        tbWebCode.Enabled = Not cbIsCIPVerified.Checked
        Log.Info("Connect Done...")
        btConnectPortal.Enabled = False
        CheckButtonState()
    End Sub

    Private Sub btChangePortal_Click(sender As Object, e As EventArgs) Handles btChangePortal.Click
        ' Only the web code is blanked; the customer ID keeps its text and becomes editable again.
        cbIsCIPVerified.Checked = False
        tbWebCode.Text = ""
        tbCustomerID.Enabled = True
        tbWebCode.Enabled = True
        CheckButtonState()
        ' This is set after CheckButtonState, so the Change button ends up disabled whatever that
        ' call decides.
        btChangePortal.Enabled = False
    End Sub

    Private Sub rbExchange2010_TextChanged(sender As Object, e As EventArgs) Handles rbExchange2010.TextChanged
        ' Events raised while the page is still being filled are ignored, so only later edits mark
        ' the form as changed.
        If StartupComplete Then
            SomeChanged = True
            CheckButtonState()
        End If
    End Sub


    Private Sub bnSave_Click(sender As Object, e As EventArgs) Handles bnSave.Click
        Dim MyMsg = ""
        ' An empty address or one without "@" gets the same localized alert and leaves before
        ' anything is written.
        If String.IsNullOrEmpty(tbEWSMail.Text) Then
            MyMsg = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.EmailEmptyOrInvalid)
            RadWindowManager1.RadAlert(MyMsg, 500, 300, clr(gSettings.UserLanguage).
                                       ReturnLngString(clsLanguageStringContainer.LngString.ErrorInfo), "callBackFn", "~/images/error.png")
            Exit Sub
        ElseIf tbEWSMail.Text.IndexOf("@") = -1 Then
            MyMsg = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.EmailEmptyOrInvalid)
            RadWindowManager1.RadAlert(MyMsg, 500, 300, clr(gSettings.UserLanguage).
                                       ReturnLngString(clsLanguageStringContainer.LngString.ErrorInfo), "callBackFn", "~/images/error.png")
            Exit Sub
        End If
        ' Fill runs before any writing; the XML writer and the group step below both read
        ' mySettingsOof.
        Fill()
        Try
            Try
                ' A failed XML write is only logged, and the service steps still run.
                clsOoFXML.XMLWriterOof(gSettings.XmlFilePath, mySettingsOof)
            Catch ex As Exception
                Log.Error("Exception XML: " & ex.ToString)
            End Try

            ' Clearing and then recreating forces a new web service object built from the current
            ' GlobalSettings, so the Is Nothing test on the next line is always true.
            gSettings.cWS = Nothing
            If gSettings.cWS Is Nothing Then gSettings.cWS = New clsWebService(gSettings.GlobalSettings, False)
            ' Create a template for user with no Exchange OutOfOffice
            gSettings.cWS.Service_Settings_Create("_ci-oof-service_backup@defaultdomain.com")
            ' Create Service-account for OofSettings
            If Not gSettings.cWS.Service_Settings_Create("_ci-oof-service@defaultdomain.com") Then
                ' Only this second creation decides whether saving goes on; the result of the
                ' backup creation above is ignored.
                Log.Error("Error in save settings. Check credentials")
                RadWindowManager1.RadAlert("Error in save settings. Check credentials", 500, 300, clr(gSettings.UserLanguage).
                                           ReturnLngString(clsLanguageStringContainer.LngString.ErrorInfo), "callBackFn", "~/images/error.png")
                Exit Sub
            Else
                gSettings.GlobalSettings.Templates = gSettings.cWS.Service_Template_List_All()
                Try
                    ' When the service has no templates, one HTML template named Standard.htm is
                    ' created, containing ## and @@ placeholder tokens. The list is then read
                    ' again so GlobalSettings matches the service.
                    If gSettings.GlobalSettings.Templates.Count = 0 Then
                        Dim templ = "<font face=" & Chr(34) & "Arial" & Chr(34) & " size=" & Chr(34) & "2" & Chr(34) & ">"
                        templ &= "Ich werde vom ##ooffrom @@oofTimeFrom bis ##oofto @@oofTimeTo nicht im Büro sein.<br />" & Environment.NewLine
                        templ &= "Ich bin am ##oofat von @@oofTimeFrom bis ##oofTimeTo nicht im Büro.<br />" & Environment.NewLine
                        templ &= "Ich bin am ##oofat nicht im Büro. ##oofNotTimeFrom.<br />" & Environment.NewLine
                        templ &= "Ich bin zurück am ##oofback.<br />" & Environment.NewLine
                        templ &= "<br />" & Environment.NewLine
                        templ &= "Text nur Extern##oofexternal<br />" & Environment.NewLine
                        templ &= "Zeile 2 extern##oofexternal<br />" & Environment.NewLine
                        templ &= "Text nur intern##oofinternal<br />" & Environment.NewLine
                        templ &= "Zeile 2 intern##oofinternal<br />" & Environment.NewLine
                        templ &= "<br />" & Environment.NewLine
                        templ &= "Ihre Mails werden @@oofforwardornot weitergeleitet.<br />" & Environment.NewLine
                        templ &= "In dringenden Fällen wenden Sie sich an ##oofforwarduser,  (Vorname: @@oofforwardgivenName, Nachname: @@oofforwardsn)<br />" & Environment.NewLine
                        templ &= "E-Mail: ##oofforwardmail<br />" & Environment.NewLine
                        templ &= "Telefon: ##oofforwardtelephoneNumber<br />" & Environment.NewLine
                        templ &= "Fax: ##oofforwardfacsimileTelephoneNumber<br />" & Environment.NewLine
                        templ &= "<br />" & Environment.NewLine
                        templ &= "Viele Grüße<br />" & Environment.NewLine
                        templ &= "@@givenName @@sn<br />" & Environment.NewLine
                        templ &= "</font>"
                        gSettings.cWS.Service_Template_Create("Standard.htm", templ)
                        gSettings.GlobalSettings.Templates = gSettings.cWS.Service_Template_List_All()
                    End If
                Catch ex As Exception
                    Log.Error("Exception X0: " & ex.ToString)
                End Try

                gSettings.GlobalSettings.GroupInfoList = gSettings.cWS.Service_Group_Read_All()
                Try
                    ' Likewise, an empty group list gets one group whose name and id are
                    ' INI_AllUsersGroup, using the Standard.htm template created above and
                    ' priority 0, and the list is read again.
                    If gSettings.GlobalSettings.GroupInfoList.Count = 0 Then
                        Dim tmpGroupModel = New GroupModel()
                        tmpGroupModel.Groupname = mySettingsOof.INI_AllUsersGroup
                        tmpGroupModel.Id = mySettingsOof.INI_AllUsersGroup
                        tmpGroupModel.OOFTemplate = "Standard.htm"
                        tmpGroupModel.Priority = 0
                        gSettings.GlobalSettings.GroupInfoList.Add(tmpGroupModel)
                        gSettings.cWS.Service_Group_Create(gSettings.GlobalSettings.GroupInfoList)
                        gSettings.GlobalSettings.GroupInfoList = gSettings.cWS.Service_Group_Read_All()
                    End If
                Catch ex As Exception
                    Log.Error("Exception X1: " & ex.ToString)
                End Try
            End If

        Catch ex As Exception
            ' Any other failure shows the HTML-encoded exception message and leaves with
            ' SomeChanged unchanged, so the form still counts as changed.
            Log.Error("Exception Save: " & ex.ToString)
            RadWindowManager1.RadAlert(HttpUtility.HtmlEncode(ex.Message), 500, 300, clr(gSettings.UserLanguage).
                                       ReturnLngString(clsLanguageStringContainer.LngString.ErrorInfo), "callBackFn", "~/images/error.png")
            Exit Sub
        End Try

        ' Reached only after the service steps succeed. The form is marked unchanged before the
        ' batch-file step, so errors there do not keep it marked as changed.
        SomeChanged = False
        CheckButtonState()
        Try
            ' A built-in default path, replaced by the BatchFileForAzure app setting when that
            ' setting is non-empty.
            Dim batchfile1 As String = "T:\BatchFiles\oof-run.bat"
            If Not String.IsNullOrEmpty(System.Web.Configuration.WebConfigurationManager.AppSettings("BatchFileForAzure")) Then
                batchfile1 = System.Web.Configuration.WebConfigurationManager.AppSettings("BatchFileForAzure")
            End If
            ' When the file is missing, SendMail.cc is called and execution goes on; OpenText then
            ' throws and the outer Catch logs it, so no line is added.
            If Not IO.File.Exists(batchfile1) Then
                Call SendMail.cc("OOF Batchfile not exist:" & batchfile1, "Customer: " & gSettings.GlobalSettings.CustomerID, "Customer: " & gSettings.GlobalSettings.CustomerID, "Error", "")
            End If

            Dim file As IO.StreamReader = IO.File.OpenText(batchfile1)

            Dim sLine As String = Nothing
            Dim lstText As New List(Of String)
            While file.Peek <> -1
                sLine = file.ReadLine()
                lstText.Add(sLine)
            End While
            file.Close()
            Dim bCustomerExist As Boolean = False

            Dim myCustomerPath1 As String = UserPropService.GetOOFCustomerPath(gSettings.GlobalSettings.CustomerID)
            For idx = 0 To lstText.Count - 1
                ' The customer counts as registered when any line contains "/lsf:" followed by its
                ' customer path.
                If lstText(idx).Contains("/lsf:" & myCustomerPath1) Then
                    bCustomerExist = True
                    Exit For
                End If
            Next
            If Not bCustomerExist Then
                ' The first line is the pattern: its reference to the fixed sample customer folder
                ' under SystemDriveForAzure is replaced by this customer's path, and the result is
                ' appended. If the first line lacks that sample path, an unchanged copy is
                ' appended. An empty file makes Item(0) throw, which is logged.
                Dim ssText4Append As String = lstText.Item(0)
                Dim myCustomerPath2 As String = IO.Path.Combine(System.Web.Configuration.WebConfigurationManager.AppSettings("SystemDriveForAzure"), "Customers\F0000100\C0000001")
                ssText4Append = ssText4Append.Replace("/lsf:" & myCustomerPath2, "/lsf:" & myCustomerPath1)
                lstText.Add(ssText4Append)
                IO.File.WriteAllLines(batchfile1, lstText)
            End If
        Catch ex As Exception
            Log.Error("Exception X2: " & ex.ToString)
        End Try

        ' The redirect runs whether or not the batch step succeeded; endResponse True ends the
        ' request here.
        Response.Redirect("default.aspx", True)

    End Sub

    Private Sub rbConfigGroups_Click(sender As Object, e As EventArgs) Handles rbConfigGroups.Click
        ' Each of these buttons only navigates to its editor page and ends the current request.
        Response.Redirect("OoFGroups.aspx", True)
    End Sub

    Private Sub rbConfigTemplates_Click(sender As Object, e As EventArgs) Handles rbConfigTemplates.Click
        Response.Redirect("OoFTemplates.aspx", True)
    End Sub
    Private Sub rbConfigUsers_Click(sender As Object, e As EventArgs) Handles rbConfigUsers.Click
        Response.Redirect("OofUsers2.aspx", True)
    End Sub

#End Region
End Class
