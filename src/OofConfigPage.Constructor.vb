' Gives the page class a named NLog logger, three Boolean flags that start False, and an empty
' constructor.
Imports NLog
Imports System.Data.SqlClient
Imports System.Web.UI

Partial Public Class OofConfigPage
    Inherits BasePage

    ''' <summary>
    ''' The logger name is a fixed string, so log output groups under it.
    ''' </summary>
    Private Log As Logger = LogManager.GetLogger("OofConfigPage")
    Dim Changed As Boolean = False
    Dim SomeChanged As Boolean = False
    Dim StartupComplete As Boolean = False

    Public Sub New()
    End Sub

#Region "EventHandlers"

#End Region
End Class
