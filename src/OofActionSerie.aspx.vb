Imports Independentsoft.Exchange
Imports Telerik.Web.UI

''' <summary>
''' The first step of a series absence: OofActionPage's first step (subject, dates and times of the
''' first occurrence, time zone, template, switch time) plus the pattern of the series, daily or
''' weekly, and the date it ends. Next and Cancel go where OofAction's go; in EditData the series
''' item being edited is shown as OofActionPage shows it.
''' </summary>
Public Class OofActionSeriePage
    Inherits OofActionPage

    ' OofActionPage's Page_Load clears gSettings.globalRecurrence for a new item. The series that
    ' Next built is kept here, so that Previous shows it again.
    Private _builtRecurrence As Recurrence

    Private Sub OofActionSeriePage_PreLoad(sender As Object, e As EventArgs) Handles Me.PreLoad
        _builtRecurrence = gSettings.globalRecurrence
    End Sub

    ' Runs after OofActionPage's Page_Load, which has filled the common fields.
    Private Sub OofActionSeriePage_Load(sender As Object, e As EventArgs) Handles Me.Load
        lblSerieEnd.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sEndBy)

        If Not IsPostBack Then
            pnlSerie.Visible = gSettings.ActionMode = CloudSettings.myMode.NewSerieData
            If pnlSerie.Visible Then
                ltActionHeader.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblMsgCreateRecurringAppointment)
            Else
                ltActionHeader.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblMsgEditRecurringAppointment)
            End If

            cboPattern.Items.Add(New RadComboBoxItem(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sWeekly), "Weekly"))
            cboPattern.Items.Add(New RadComboBoxItem(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDaily), "Daily"))
            cboPattern.SelectedIndex = 0
            jsccSerieEndDate.SelectedDate = gSettings.Item.From.AddMonths(1)
            ' Back from a later step: the pattern and end date that Next built.
            If gSettings.Action1Done AndAlso TypeOf _builtRecurrence?.Range Is EndDateRecurrenceRange Then
                If TypeOf _builtRecurrence.Pattern Is DailyRecurrencePattern Then cboPattern.SelectedValue = "Daily"
                jsccSerieEndDate.SelectedDate = CType(_builtRecurrence.Range, EndDateRecurrenceRange).EndDate
            End If
        End If
    End Sub

    ''' <summary>
    ''' OofActionPage's FillItem, then the series: every day or every week on the start's weekday,
    ''' from the first occurrence's start date to the end date.
    ''' </summary>
    Public Overrides Sub FillItem(sMailBox As String)
        MyBase.FillItem(sMailBox)

        Dim recurrence As New Recurrence
        If cboPattern.SelectedValue = "Daily" Then
            recurrence.Pattern = New DailyRecurrencePattern(1)
        Else
            recurrence.Pattern = New WeeklyRecurrencePattern(1, New List(Of Independentsoft.Exchange.DayOfWeek) From {CType(gSettings.Item.From.DayOfWeek, Independentsoft.Exchange.DayOfWeek)})
        End If
        recurrence.Range = New EndDateRecurrenceRange(gSettings.Item.From, jsccSerieEndDate.SelectedDate.Value)
        gSettings.globalRecurrence = recurrence
    End Sub

End Class
