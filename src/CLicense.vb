Imports System.Collections.Specialized
Imports System.Data.SQLite
Imports System.Security.Principal

''' <summary>
''' The licence of this PC, kept in the lap DB (tables license and last_use). Only a licence that
''' the licence service returned for a pass code is stored; nothing else passes the checks.
''' </summary>
Public Class CLicense

    Public Enum AppCodeType
        Practice
    End Enum

    Dim mCon As SQLiteConnection
    Dim mAppCode As AppCodeType

    Public Sub New(pCon As SQLiteConnection, pAppCode As AppCodeType)
        mCon = pCon
        mAppCode = pAppCode
    End Sub

    ''' <summary>
    ''' This PC's SID. Mono has no Windows SID, so the host name stands in there.
    ''' </summary>
    Public ReadOnly Property SID As String
        Get
            Try
                Return WindowsIdentity.GetCurrent().User.AccountDomainSid.Value
            Catch ex As NotImplementedException
                Return "S-" + Environment.MachineName
            End Try
        End Get
    End Property

    ''' <summary>
    ''' False when the PC clock is earlier than the last use that SetLastUse stored.
    ''' </summary>
    Public Function ChkPCDate() As Boolean
        Return CDecoder.Query(mCon, "select count(*) from last_use where use_time > @now", "@now", Now.ToString("yyyy-MM-dd HH:mm:ss")).Rows(0)(0) = 0
    End Function

    ''' <summary>
    ''' False unless a registered licence whose expiry date has not passed is stored.
    ''' </summary>
    Public Function ChkExpireDate() As Boolean
        Dim lic As DataRow = StoredLicense()
        Return lic IsNot Nothing AndAlso lic("expire_date").ToString >= Today.ToString("yyyy-MM-dd")
    End Function

    ''' <summary>
    ''' False unless the stored licence was issued for this PC's SID.
    ''' </summary>
    Public Function ChkSID() As Boolean
        Dim lic As DataRow = StoredLicense()
        Return lic IsNot Nothing AndAlso lic("sid").ToString = SID
    End Function

    Public Function LicenseText() As String
        Dim lic As DataRow = StoredLicense()
        If lic Is Nothing Then
            Return My.Resources.LicenseString1
        End If
        Return String.Format(My.Resources.LicenseString2, lic("pass_code"), lic("expire_date"))
    End Function

    Public Sub SetLastUse()
        CDecoder.Execute(mCon, "delete from last_use; insert into last_use(use_time) values(@now)", "@now", Now.ToString("yyyy-MM-dd HH:mm:ss"))
    End Sub

    ''' <summary>
    ''' Posts the pass code with this PC's SID to the licence service. The reply's first line is the
    ''' code: 0 registered (then the SID and the expiry date follow and are stored), 1 wrong pass
    ''' code, 2 PC not licensed. −1 when the service cannot be reached.
    ''' </summary>
    Public Function LicecseRegistPost(pPassCode As String) As Integer
        Dim reply() As String
        Try
            reply = CNetwork.Post("license", New NameValueCollection From {{"app", mAppCode.ToString}, {"sid", SID}, {"passcode", pPassCode}}).Split(vbLf)
        Catch ex As Net.WebException
            Return -1
        End Try
        Dim rtn As Integer = CInt(reply(0))
        If rtn = 0 Then
            CDecoder.Execute(mCon, "insert into license(sid, pass_code, expire_date, regist_time) values(@sid, @passCode, @expireDate, @now)",
                             "@sid", reply(1).Trim, "@passCode", pPassCode, "@expireDate", reply(2).Trim, "@now", Now.ToString("yyyy-MM-dd HH:mm:ss"))
        End If
        Return rtn
    End Function

    Private Function StoredLicense() As DataRow
        Dim table As DataTable = CDecoder.Query(mCon, "select sid, pass_code, expire_date from license order by regist_time desc limit 1")
        If table.Rows.Count = 0 Then
            Return Nothing
        End If
        Return table.Rows(0)
    End Function

End Class
