Imports System.Web

''' <summary>
''' Converts a System.Collections.Specialized.NameValueCollection to a URL query string.
''' </summary>
''' <remarks>
''' <para><example>Sample code that takes some query string parameters from the URL and merges them with new value,
''' then redirects back to the Index page.
''' <code>
''' Public Class aspnet_merge_querystring
'''    Inherits System.Web.UI.Page
'''
'''    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
'''        ' Create a NameValueCollection from the query string of the current request.
'''        Dim qscoll As System.Collections.Specialized.NameValueCollection = HttpUtility.ParseQueryString(Me.Request.QueryString.ToString)
'''
'''        ' Then add a new or changed parameter value to it:
'''        qscoll("name") = "value"
'''
'''        ' Or remove a parameter from it:
'''        qscoll.Remove("page")
'''
'''        ' Convert the collection back to a query string parameter and redirect back to the Index page.
'''        Response.Redirect("Index.aspx?" & ToQueryString(qscoll))
'''    End Sub
''' End Class
''' </code></example></para>
''' </remarks>
Public Module NameValueCollectionExtensions
    ''' <summary>
    ''' Builds one name=value pair for each value and URL-encodes both sides. An empty collection
    ''' gives an empty string.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function ToQueryString(ByVal nvc As System.Collections.Specialized.NameValueCollection) As String
        Dim list As New List(Of String)

        For Each key As Object In nvc
            ' A repeated key emits one pair per value. For example, a = {"1","2"} and b = {"x y"}
            ' gives "a=1&a=2&b=x+y".
            For Each value As Object In If(nvc.GetValues(key), New String() {})
                ' Nothing values are skipped, so they produce no pair at all.
                If value IsNot Nothing Then
                    list.Add(String.Format("{0}={1}", HttpUtility.UrlEncode(key), HttpUtility.UrlEncode(value)))
                End If
            Next
        Next

        Return String.Join("&", list)
    End Function
End Module
