''' <summary>
''' Outcome of SaveClass: Sucessful stays True unless the save failed, then Ex holds the exception.
''' </summary>
Public Class Response
    Public Property Sucessful As Boolean = True
    Public Property Ex As Exception
End Class
