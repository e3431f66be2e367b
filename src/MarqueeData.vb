''' <summary>
''' One marquee message and the colour it is shown in.
''' </summary>
Public Class MarqueeData
    Public messageStr As String
    Public color As Color

    Public Sub New(pMessageStr As String, pColor As Color)
        messageStr = pMessageStr
        color = pColor
    End Sub
End Class
