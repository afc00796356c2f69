''' <summary>
''' Code-behind page that sends visitors without a selected user or mail address to logon.aspx,
''' shows warnings in a panel, and maps a Hashtable of field values onto a UsersTableReader.
''' </summary>
Public Class OofServicePage
    Inherits BasePage
    Dim Log As NLog.Logger = NLog.LogManager.GetLogger("OofServicePage")

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Both a missing user and an empty mail address count as not logged on.
        If gSettings.mySelected_user Is Nothing OrElse String.IsNullOrEmpty(gSettings.mySelected_user.Mail) Then
            Try
                ' Passing True ends the response after redirecting; the empty catch swallows the
                ' exception raised by ending it.
                Response.Redirect("logon.aspx", True)
            Catch ex As Exception
            End Try
        End If
        ' The warning panel is hidden only on first load, so ShowWarning's state survives
        ' postbacks.
        If Not IsPostBack Then
            pnlWarning.Visible = False
        End If
    End Sub
    Private Sub ShowWarning(ByVal sText As String)
        pnlWarning.Visible = True
        lblWarning.Text = sText
    End Sub

    ''' <summary>
    ''' Returns Nothing when any DirectCast meets a value of another type, so callers must check the
    ''' result.
    ''' </summary>
    Private Function mapToUserTableReader(ByVal values As Hashtable) As UsersTableReader
        Dim user As UsersTableReader
        Try
            user = New UsersTableReader With {
                .Usr_id = TryCast(values("Usr_id"), String),
                .Username = DirectCast(values("Username"), String),
                .UserAlias = TryCast(values("UserAlias"), String),
                .Language = TryCast(values("Language"), String),
                .ShowOnlyThisGrp = TryCast(values("ShowOnlyThisGrp"), String),
                .ShowDateButton = DirectCast(values("ShowDateButton"), Boolean),
                .ShowForwardPanel = DirectCast(values("ShowForwardPanel"), Boolean),
                .bUserIsAdmin = DirectCast(values("bUserIsAdmin"), Boolean)
            }
        Catch ex As Exception
            Log.Error("mapToUserTableReader: " & ex.Message)
            user = Nothing
        End Try
        Return user
    End Function

    Private Sub bnTest_Click(sender As Object, e As EventArgs) Handles bnTest.Click

    End Sub

    Private Sub bnTestArchive_Click(sender As Object, e As EventArgs) Handles bnTestArchive.Click

    End Sub


    Private Sub Run()

    End Sub

    Private Sub bnTestProcessor_Click(sender As Object, e As EventArgs) Handles bnTestProcessor.Click
        ' Run executes on a worker task, and Wait blocks the request thread until it finishes.
        Dim t = New Task(AddressOf Run)

        t.Start()
        t.Wait()
    End Sub

End Class
