' Stand-in for the driver-card reader library (a smart-card device that can't be had here). It
' reads no card: no reader is listed and InitDriver only records where card files would go.
Namespace DriverCardReader
    Public Class StatusChangedEventArgs
        Inherits EventArgs
        Public Property StatusText As String
    End Class

    Public Class CardReader
        Public Property Folder As String
        Public Property ReaderName As String
        Public Event StatusTextChanged As EventHandler(Of StatusChangedEventArgs)

        ''' <summary>Would start watching the reader and write read cards as .ddd files into folder.</summary>
        Public Sub InitDriver(ByVal folder As String, ByVal owner As Object, ByVal readerName As String)
            Me.Folder = folder
            Me.ReaderName = readerName
            RaiseEvent StatusTextChanged(Me, New StatusChangedEventArgs With {.StatusText = "Kein Kartenleser gefunden"})
        End Sub
    End Class

    Public Class CardNativeDriver
        ''' <summary>The names of the connected card readers: none here.</summary>
        Public Function ListReaders() As List(Of String)
            Return New List(Of String)
        End Function
    End Class

    Public Class APDUSender
        Private Shared ReadOnly _instance As New APDUSender
        Public ReadOnly Property cardNativeDriver As New CardNativeDriver

        Public Shared Function getInstance() As APDUSender
            Return _instance
        End Function
    End Class
End Namespace
