' Lists the deployment modes a solution can use, numbered from zero.
Imports System.Web

Public Class clsSolutionMode

    Public Enum solutionModes
        ExchangeEOP = 0
        HybridxOnPremise
        HybridxInCloud
        CloudOnly
    End Enum

End Class
