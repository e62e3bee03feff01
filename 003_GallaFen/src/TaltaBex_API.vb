Namespace TaltaBex_API
    ''' <summary>
    ''' Holds the request and reply types of the received-messages call, nested so their short names
    ''' Send and Result stay inside this class.
    ''' </summary>
    Public Class MessagesDataoverip
        ''' <summary>
        ''' Request (cSend) and reply rows (cResult) of the REST list of messages received from the
        ''' devices (GlobalFunctions.ReceivedMessagesGet).
        ''' </summary>
        Public Class ReceivedMessages
            ''' <summary>
            ''' Both members are created with the object, so a caller can set request fields and add
            ''' reply rows without a null check; the reply list starts empty.
            ''' </summary>
            Public cSend As New Send
            Public cResult As New List(Of Result)

            Public Class Send
                Public Property devices As String
                Public Property msgOffset As Integer
                Public Property limit As Integer
                Public Property newOnly As Boolean
                ''' <summary>
                ''' This flag alone defaults to True, so a new request leaves out system messages
                ''' unless a caller sets it to False.
                ''' </summary>
                Public Property withoutSysMsg As Boolean = True
                ''' <summary>
                ''' From and to are nullable, so Nothing leaves that time bound without a value.
                ''' </summary>
                Public Property from As Date?
                ''' <summary>
                ''' The brackets are needed because To is a Visual Basic keyword.
                ''' </summary>
                Public Property [to] As Date?
                Public Property nometa As Boolean
            End Class

            Public Class Result
                Public Property Message_id As Long
                Public Property Message As String
                Public Property Ts As Date
                Public Property State As Boolean
                Public Property Device As Long
                Public Property Messagetext As String
            End Class
        End Class
    End Class
End Namespace
