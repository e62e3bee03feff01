' Stand-in for zlib.NET's ZOutputStream (outside code, not served by a registry): a stream that
' inflates the zlib data written into it into the stream it was given, handing on to the
' framework's DeflateStream.
Imports System.IO
Imports System.IO.Compression

Namespace Global.zlib
    Public Class ZOutputStream
        Inherits Stream

        Private ReadOnly _out As Stream
        Private ReadOnly _in As New MemoryStream

        Public Sub New(ByVal output As Stream)
            _out = output
        End Sub

        Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
            _in.Write(buffer, offset, count)
        End Sub

        ''' <summary>Inflates all that was written (after the two-byte zlib header) into the output.</summary>
        Public Sub finish()
            _in.Position = 2
            Using inflater As New DeflateStream(_in, CompressionMode.Decompress, True)
                inflater.CopyTo(_out)
            End Using
            _in.SetLength(0)
        End Sub

        Public Overrides ReadOnly Property CanRead As Boolean = False
        Public Overrides ReadOnly Property CanSeek As Boolean = False
        Public Overrides ReadOnly Property CanWrite As Boolean = True
        Public Overrides ReadOnly Property Length As Long
            Get
                Return _in.Length
            End Get
        End Property
        Public Overrides Property Position As Long
            Get
                Return _in.Position
            End Get
            Set(value As Long)
                Throw New NotSupportedException
            End Set
        End Property
        Public Overrides Sub Flush()
        End Sub
        Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
            Throw New NotSupportedException
        End Function
        Public Overrides Function Seek(offset As Long, origin As SeekOrigin) As Long
            Throw New NotSupportedException
        End Function
        Public Overrides Sub SetLength(value As Long)
            Throw New NotSupportedException
        End Sub
    End Class
End Namespace
