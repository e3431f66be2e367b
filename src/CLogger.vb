Imports System.Collections.Specialized
Imports System.Data.SQLite

''' <summary>
''' Posts statuses and exceptions to the status service and records each in pg_log of the lap DB.
''' Never throws: FormMain calls it from Catch blocks.
''' </summary>
Public Class CLogger

    Public Enum AppCodeType
        Practice
    End Enum

    Dim mLicense As CLicense
    Dim mCon As SQLiteConnection
    Dim mAppCode As AppCodeType

    Public Sub New(pLicense As CLicense, pCon As SQLiteConnection, pAppCode As AppCodeType)
        mLicense = pLicense
        mCon = pCon
        mAppCode = pAppCode
    End Sub

    ''' <summary>
    ''' True when the status service accepted the post.
    ''' </summary>
    Public Function PostPGStatus(pStatus As String, pMessage As String) As Boolean
        Return PostAndLog("status", "status", pStatus, pMessage)
    End Function

    Public Sub PostExceptionLog(pWhere As String, pMessage As String)
        PostAndLog("exception", "where", pWhere, pMessage)
    End Sub

    Private Function PostAndLog(pPath As String, pKind As String, pStatus As String, pMessage As String) As Boolean
        Dim posted As Boolean = False
        Try
            posted = CNetwork.Post(pPath, New NameValueCollection From {
                {"app", mAppCode.ToString}, {"host", New CPCInfo().HostName}, {"sid", mLicense.SID},
                {pKind, pStatus}, {"message", pMessage}}) = "OK"
        Catch ex As Exception
        End Try
        Try
            CDecoder.Execute(mCon, "insert into pg_log(log_time, status, message, posted) values(@now, @status, @message, @posted)",
                             "@now", Now.ToString("yyyy-MM-dd HH:mm:ss"), "@status", pStatus, "@message", pMessage, "@posted", If(posted, 1, 0))
        Catch ex As Exception
        End Try
        Return posted
    End Function

End Class
