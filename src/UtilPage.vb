''' <summary>
''' The site's time: the server time shifted by the general TimeDiff, that is the TimeDiff option
''' of store 0, else the TimeDiff config value, as DraveTro computes it for store code 0.
''' </summary>
Public Class UtilPage
    Function GetDateTime() As DateTime
        Return New DraveTro().GetDateTime()
    End Function
End Class
