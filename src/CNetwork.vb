Imports System.Collections.Specialized
Imports System.Configuration

''' <summary>
''' The network: whether this PC has one, and posts to the service at appSettings ServerUrl.
''' </summary>
Public Class CNetwork

    Public Shared ReadOnly Property IsInternetConnected As Boolean
        Get
            Return Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable()
        End Get
    End Property

    ''' <summary>
    ''' Posts the form fields to ServerUrl + pPath and returns the reply text. Throws when the
    ''' service cannot be reached.
    ''' </summary>
    Public Shared Function Post(pPath As String, pValues As NameValueCollection) As String
        Using client As New Net.WebClient
            Return Text.Encoding.UTF8.GetString(client.UploadValues(ConfigurationManager.AppSettings("ServerUrl") + pPath, pValues))
        End Using
    End Function

End Class
