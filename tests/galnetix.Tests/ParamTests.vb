Imports galnetix

''' <summary>
''' The ;-separated switches that default.aspx and Dashboard.aspx pass to clsParam.
''' </summary>
Public Class ParamTests

    <Fact>
    Public Sub SwitchesTurnOnTheirFlagsAndNoTempDateTurnsOneOff()
        Dim p As New clsParam
        ' The switches come from one ;-separated string, and mixed case such as /DTZ still sets
        ' its flag.
        Assert.True(p.CheckCommandlineParameter("/dfs;/DTZ;/notempdate".Split(";"c)))
        Assert.True(p.DisableFullDayAppointmentCheckfield)
        Assert.True(p.DisableTimezone)
        Assert.False(p.TempDatesAllowed)
        Assert.False(p.HideTimezone)
    End Sub

    <Fact>
    Public Sub ProgramPathIsSkippedOnlyFirstAndServerKeepsItsValue()
        Dim p As New clsParam
        ' The first element is skipped as the program path, so this /server value never reaches
        ' OtherServer.
        p.CheckCommandlineParameter({"/server:first.exe", "/deleteforwarduser"})
        Assert.Equal("", p.OtherServer)
        Assert.True(p.DeleteForwardUser)
        ' One switch, /deleteforwarduser, sets both flags.
        Assert.True(p.UnCheckMessageToRecipientTooAndDisable)
        ' Here /debug is the skipped first element, so /Server: is read and its value keeps case
        ' and dots.
        p.CheckCommandlineParameter({"/debug", "/Server:Mail.Example.exe"})
        Assert.Equal("Mail.Example.exe", p.OtherServer)
    End Sub

End Class
