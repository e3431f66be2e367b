''' <summary>
''' One lap for the passing list: class, driver name (the TP number when unnamed) and lap time in
''' seconds.
''' </summary>
Public Class PassingDataForDisplay
    Public className As String
    Public driverName As String
    Public lapTime As Double

    Public Sub New(pClassName As String, pDriverName As String, pLapTime As Double)
        className = pClassName
        driverName = pDriverName
        lapTime = pLapTime
    End Sub
End Class
