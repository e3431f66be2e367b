Imports System.Collections.Specialized

''' <summary>
''' The startup and ad messages for this app and culture from the message service: message 0 at
''' start, then the next one per call. "" when there are no more or the service cannot be reached.
''' </summary>
Public Class CAddMsg

    Public Enum AppCodeType
        Practice
    End Enum

    Dim mCultureName As String
    Dim mAppCode As AppCodeType
    Dim mNextNo As Integer = 1

    Public Sub New(pCultureName As String, pAppCode As AppCodeType)
        mCultureName = pCultureName
        mAppCode = pAppCode
    End Sub

    Public Function GetStartupMessage() As String
        Return GetMessage(0)
    End Function

    Public Function GetADMessage() As String
        mNextNo += 1
        Return GetMessage(mNextNo - 1)
    End Function

    Private Function GetMessage(pNo As Integer) As String
        Try
            Return CNetwork.Post("message", New NameValueCollection From {{"app", mAppCode.ToString}, {"culture", mCultureName}, {"no", pNo.ToString}})
        Catch ex As Net.WebException
            Return ""
        End Try
    End Function

End Class
