''' <summary>
''' Callect Calls for WR_Token
''' </summary>
Public Class WebRequestToken
	Inherits WebRequestBase(Of RequestTokenHttp.RequestTokenSoap, RequestTokenHttp.RequestTokenSoapClient)
	Private Log As NLog.Logger

	Public Overrides ReadOnly Property ServiceAddress() As String
		Get
			Return "WebService/RequestToken.asmx"
		End Get
	End Property

	Public Sub New(webcode As String, customerid As String)
		MyBase.New(webcode, customerid)
		Me.Log = NLog.LogManager.GetLogger("WebRequestToken")
	End Sub

	''' <summary>
	''' Try to Refesh Office365 Acces Token
	''' </summary>
	''' <param name="forceUpdate">Force to refresh the Token (even if it's already fresh)</param>
	''' <returns>True on Success</returns>
	Public Function GetToken(Optional forceUpdate As Boolean = False) As RequestTypes.returnString
		Dim ret As New RequestTypes.returnString With {.responseState = sOK, .responseValue = String.Empty}

		' This checks the CryptString result of the stored code, so the call is rejected
		' before any request is sent.
		If String.IsNullOrEmpty(WebCode) Then
			ret.responseState = sError
			ret.responseValue = "Wrong or Empty WebCode."
			Return ret
		End If

		Try
			' The password, WebCode and CustomerID values sent here are the CryptString forms
			' from the base class getters.
			Dim soapret As RequestTokenHttp.returnString = GetService.UpdaterTokenFile(WebCode, CustomerID, Password, forceUpdate)

			ret.responseState = soapret.responseState
			ret.responseValue = soapret.responseValue
			ret.returnValue = soapret.returnValue

		Catch ex As Exception
			' Failures are logged at Info level, and the state is the upper-case "ERROR"
			' rather than sError ("error"). A case-sensitive check against sError will not
			' match it.
			Me.Log.Info("ERROR: " & ex.ToString)
			ret.responseState = "ERROR"
			ret.responseValue = ex.ToString
		End Try

		Return ret

	End Function

End Class
