''' <summary>
''' Facts about this PC that the status posts and the message service need.
''' </summary>
Public Class CPCInfo

    Public ReadOnly Property CurrentCultureName As String
        Get
            Return Globalization.CultureInfo.CurrentCulture.Name
        End Get
    End Property

    Public ReadOnly Property HostName As String
        Get
            Return Net.Dns.GetHostName()
        End Get
    End Property

End Class
