''' <summary>
''' Holds the proxy of the update web service; callers point RAcess.Url at the server they want.
''' </summary>
Public Class RA
    Public RAcess As New WebVerChecker.WebServicesVerChecker()
End Class
