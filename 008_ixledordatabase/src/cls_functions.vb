' Gives record objects change tracking and text helpers. The prs_Property_Changed overloads take a
' storage location ByRef, so a property setter can pass its backing field and have it updated in
' place. When the value differs, the overload assigns it, sets isChanged and raises
' PropertyChanged. The class handles its own event to stamp lastChanges. Clear resets public
' properties through reflection and marks the object new, pus_AcceptChanges marks it saved, and
' puf_getChangestate reports whether it still needs saving. Two helpers convert between RTF and
' plain text through a RichTextBox.
Imports System.ComponentModel
Imports System.Drawing.Text
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms

Public Class cls_functions
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Set to True by every prs_Property_Changed overload when a value actually changes;
    ''' pus_AcceptChanges and Clear set it back to False.
    ''' </summary>
    Public isChanged As Boolean
    ''' <summary>
    ''' True after Clear and False after pus_AcceptChanges; puf_getChangestate treats a new object
    ''' as needing a save even when isChanged is False.
    ''' </summary>
    Public isNew As Boolean
    ''' <summary>
    ''' Cleared by Clear and set by pus_AcceptChanges, so it is the opposite of isNew after either
    ''' of those calls.
    ''' </summary>
    Public isSaved As Boolean
    ''' <summary>
    ''' Holds the name passed to the last prs_Property_Changed call, whether or not that call
    ''' changed anything.
    ''' </summary>
    Public CurrentPropertyname As String
    Public load As Boolean
    ''' <summary>
    ''' Written by prs_set_timestamp on each raised PropertyChanged and by Clear, so it reflects the
    ''' last tracked change or reset.
    ''' </summary>
    Public lastChanges As Date
    Public logging As Boolean
    Public accept_changes As Boolean

    Public TmpCls As Object

    Public dataTable As String

    ''' <summary>
    ''' The event is Private, so outside code can subscribe only through an INotifyPropertyChanged
    ''' reference; inside the class it is raised by its generated name.
    ''' </summary>
    Private Event INotifyPropertyChanged_PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' The Handles clause subscribes this object to its own event, so every RaiseEvent in the
    ''' overloads below also updates lastChanges.
    ''' </summary>
    Sub prs_set_timestamp() Handles Me.INotifyPropertyChanged_PropertyChanged
        Try
            lastChanges = Date.Now
        Catch ex As Exception

            Throw ex

        End Try
    End Sub


    ''' <summary>
    ''' Fallback overload for Object-typed storage; CallerMemberName fills propertyName with the
    ''' calling property's name when the argument is left out.
    ''' </summary>
    Sub prs_Property_Changed(ByRef _var As Object, ByRef _value As Object, <CallerMemberName> Optional propertyName As String = Nothing)
        Try

            ' Compares with Is, so only object identity counts: two distinct instances with equal
            ' content are treated as a change, while passing the stored instance again does
            ' nothing.
            If Not _var Is _value Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If
            ' Recorded after the If, so an assignment of an unchanged value still updates
            ' CurrentPropertyname without raising the event.
            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' String overload, which keeps string setters from binding to the Object version.
    ''' </summary>
    Sub prs_Property_Changed(ByRef _var As String, ByRef _value As String, <CallerMemberName> Optional propertyName As String = Nothing)
        Try

            ' Is compares string references, not text, so equal text held in a different string
            ' instance still counts as a change and raises the event.
            If Not _var Is _value Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If
            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub




    ''' <summary>
    ''' The overloads for non-nullable value types follow one pattern: compare with =, assign and
    ''' notify only when they differ, then record the name.
    ''' </summary>
    Sub prs_Property_Changed(ByRef _var As TimeSpan, ByRef _value As TimeSpan, <CallerMemberName> Optional propertyName As String = Nothing)
        Try

            If Not _var = _value Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If
            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' DateTimeOffset equality compares the UTC instant and ignores the offset.
    ''' </summary>
    Sub prs_Property_Changed(ByRef _var As DateTimeOffset, ByRef _value As DateTimeOffset, <CallerMemberName> Optional propertyName As String = Nothing)
        Try

            ' For example, stored 12:00 +02:00 and new 10:00 +00:00 are equal, so no assignment
            ' happens and the stored +02:00 offset is kept.
            If Not _var = _value Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If
            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    Sub prs_Property_Changed(ByRef _var As Date, ByRef _value As Date, <CallerMemberName> Optional propertyName As String = Nothing)
        Try

            If Not _var = _value Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If
            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    Sub prs_Property_Changed(ByRef _var As Integer, ByRef _value As Integer, <CallerMemberName> Optional propertyName As String = Nothing)
        Try

            If Not _var = _value Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If
            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    Sub prs_Property_Changed(ByRef _var As Boolean, ByRef _value As Boolean, <CallerMemberName> Optional propertyName As String = Nothing)
        Try

            If Not _var = _value Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If
            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    Sub prs_Property_Changed(ByRef _var As Decimal, ByRef _value As Decimal, <CallerMemberName> Optional propertyName As String = Nothing)
        Try

            If Not _var = _value Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If
            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    Sub prs_Property_Changed(ByRef _var As Single, ByRef _value As Single, <CallerMemberName> Optional propertyName As String = Nothing)
        Try

            If Not _var = _value Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If
            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    Sub prs_Property_Changed(ByRef _var As Double, ByRef _value As Double, <CallerMemberName> Optional propertyName As String = Nothing)
        Try

            If Not _var = _value Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If
            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Guid values compare by content with =, so a freshly built Guid with the same bytes as the
    ''' stored one causes no notification.
    ''' </summary>
    Sub prs_Property_Changed(ByRef _var As Guid, ByRef _value As Guid, <CallerMemberName> Optional propertyName As String = Nothing)
        Try

            If Not _var = _value Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If
            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub


    Sub prs_Property_Changed(ByRef _var As Long, ByRef _value As Long, <CallerMemberName> Optional propertyName As String = Nothing)
        Try

            If Not _var = _value Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If
            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' The nullable overloads share three branches: both set and different, set to empty, and empty
    ''' to set. When both are empty, nothing happens except recording the name.
    ''' </summary>
    Sub prs_Property_Changed(ByRef _var As Date?, ByRef _value As Date?, <CallerMemberName> Optional propertyName As String = Nothing)
        Try
            ' For example, stored 5 and new 5 do nothing; stored 5 and new Nothing takes the
            ' second branch; stored Nothing and new 5 takes the third. Each of the last two
            ' assigns and notifies.
            If _var.HasValue AndAlso _value.HasValue Then
                If Not _var.Value = _value.Value Then
                    _var = _value
                    Me.isChanged = True
                    RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
                End If
            ElseIf _var.HasValue AndAlso Not _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            ElseIf Not _var.HasValue AndAlso _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If

            ' Reached in every branch, including the both-empty case.
            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    Sub prs_Property_Changed(ByRef _var As Double?, ByRef _value As Double?, <CallerMemberName> Optional propertyName As String = Nothing)
        Try
            If _var.HasValue AndAlso _value.HasValue Then
                If Not _var.Value = _value.Value Then
                    _var = _value
                    Me.isChanged = True
                    RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
                End If
            ElseIf _var.HasValue AndAlso Not _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            ElseIf Not _var.HasValue AndAlso _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If

            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    Sub prs_Property_Changed(ByRef _var As Long?, ByRef _value As Long?, <CallerMemberName> Optional propertyName As String = Nothing)
        Try
            If _var.HasValue AndAlso _value.HasValue Then
                If Not _var.Value = _value.Value Then
                    _var = _value
                    Me.isChanged = True
                    RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
                End If
            ElseIf _var.HasValue AndAlso Not _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            ElseIf Not _var.HasValue AndAlso _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If

            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub


    Sub prs_Property_Changed(ByRef _var As Integer?, ByRef _value As Integer?, <CallerMemberName> Optional propertyName As String = Nothing)
        Try
            If _var.HasValue AndAlso _value.HasValue Then
                If Not _var.Value = _value.Value Then
                    _var = _value
                    Me.isChanged = True
                    RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
                End If
            ElseIf _var.HasValue AndAlso Not _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            ElseIf Not _var.HasValue AndAlso _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If

            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    Sub prs_Property_Changed(ByRef _var As Guid?, ByRef _value As Guid?, <CallerMemberName> Optional propertyName As String = Nothing)
        Try
            If _var.HasValue AndAlso _value.HasValue Then
                If Not _var.Value = _value.Value Then
                    _var = _value
                    Me.isChanged = True
                    RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
                End If
            ElseIf _var.HasValue AndAlso Not _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            ElseIf Not _var.HasValue AndAlso _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If

            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    Sub prs_Property_Changed(ByRef _var As Decimal?, ByRef _value As Decimal?, <CallerMemberName> Optional propertyName As String = Nothing)
        Try
            If _var.HasValue AndAlso _value.HasValue Then
                If Not _var.Value = _value.Value Then
                    _var = _value
                    Me.isChanged = True
                    RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
                End If
            ElseIf _var.HasValue AndAlso Not _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            ElseIf Not _var.HasValue AndAlso _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If

            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    Sub prs_Property_Changed(ByRef _var As Single?, ByRef _value As Single?, <CallerMemberName> Optional propertyName As String = Nothing)
        Try
            If _var.HasValue AndAlso _value.HasValue Then
                If Not _var.Value = _value.Value Then
                    _var = _value
                    Me.isChanged = True
                    RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
                End If
            ElseIf _var.HasValue AndAlso Not _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            ElseIf Not _var.HasValue AndAlso _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If

            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' A Boolean? has three states here: going from False to Nothing is a change because it takes
    ''' the second branch, even though neither value is True.
    ''' </summary>
    Sub prs_Property_Changed(ByRef _var As Boolean?, ByRef _value As Boolean?, <CallerMemberName> Optional propertyName As String = Nothing)
        Try
            If _var.HasValue AndAlso _value.HasValue Then
                If Not _var.Value = _value.Value Then
                    _var = _value
                    Me.isChanged = True
                    RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
                End If
            ElseIf _var.HasValue AndAlso Not _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            ElseIf Not _var.HasValue AndAlso _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If

            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    Sub prs_Property_Changed(ByRef _var As TimeSpan?, ByRef _value As TimeSpan?, <CallerMemberName> Optional propertyName As String = Nothing)
        Try
            If _var.HasValue AndAlso _value.HasValue Then
                If Not _var.Value = _value.Value Then
                    _var = _value
                    Me.isChanged = True
                    RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
                End If
            ElseIf _var.HasValue AndAlso Not _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            ElseIf Not _var.HasValue AndAlso _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If

            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Byte? follows the same three-branch rule; for example, 0 to Nothing is reported as a change.
    ''' </summary>
    Sub prs_Property_Changed(ByRef _var As Byte?, ByRef _value As Byte?, <CallerMemberName> Optional propertyName As String = Nothing)
        Try
            If _var.HasValue AndAlso _value.HasValue Then
                If Not _var.Value = _value.Value Then
                    _var = _value
                    Me.isChanged = True
                    RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
                End If
            ElseIf _var.HasValue AndAlso Not _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            ElseIf Not _var.HasValue AndAlso _value.HasValue Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If

            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub


    ''' <summary>
    ''' Arrays are tracked by reference only; the bytes are never compared element by element.
    ''' </summary>
    Sub prs_Property_Changed(ByRef _var As Byte(), ByRef _value As Byte(), <CallerMemberName> Optional propertyName As String = Nothing)
        Try
            If _var IsNot Nothing AndAlso _value IsNot Nothing Then
                ' Passing a new array with the same bytes counts as a change. Changing bytes
                ' inside the stored array in place never reaches this method and raises nothing.
                If Not _var Is _value Then
                    _var = _value
                    Me.isChanged = True
                    RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
                End If
            ElseIf _var Is Nothing And Not _value Is Nothing Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            ElseIf Not _var Is Nothing And _value Is Nothing Then
                ' Equivalent to assigning _value, which is Nothing in this branch.
                _var = Nothing
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If

            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Images are tracked by reference. The replaced Image is neither disposed nor otherwise
    ''' touched here, so the caller keeps responsibility for it.
    ''' </summary>
    Sub prs_Property_Changed(ByRef _var As Image, ByRef _value As Image, <CallerMemberName> Optional propertyName As String = Nothing)
        Try
            If _var IsNot Nothing AndAlso _value IsNot Nothing Then
                If Not _var Is _value Then
                    _var = _value
                    Me.isChanged = True
                    RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
                End If
            ElseIf _var Is Nothing And Not _value Is Nothing Then
                _var = _value
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            ElseIf Not _var Is Nothing And _value Is Nothing Then
                _var = Nothing
                Me.isChanged = True
                RaiseEvent INotifyPropertyChanged_PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If

            Me.CurrentPropertyname = propertyName
        Catch ex As Exception

            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Marks the current state as persisted. After this, puf_getChangestate returns False until a
    ''' setter reports a change or Clear runs.
    ''' </summary>
    Public Overridable Sub pus_AcceptChanges()

        Me.isChanged = False
        Me.isNew = False
        Me.isSaved = True

    End Sub

    ''' <summary>
    ''' MemberwiseClone makes a shallow copy: reference fields such as Image, Byte() and TmpCls are
    ''' shared with the original.
    ''' </summary>
    Public Function puf_Clone_Object(Of T)() As T
        ' The event's handler list is a field as well, so the copy starts with the original's
        ' subscribers, including the self-subscription made for prs_set_timestamp. The Object
        ' result is converted to T at run time, so a T the object cannot convert to fails here.
        Return MemberwiseClone()
    End Function

    ''' <summary>
    ''' Resets public properties by type through their setters and then marks the object as new.
    ''' Names listed in _PK receive a fresh Guid instead of Guid.Empty.
    ''' </summary>
    Sub Clear(Optional _PK As List(Of String) = Nothing)


        Dim _cls As Type = Me.GetType
        ' GetProperties returns only public properties of the runtime type, so properties declared
        ' in a subclass are included. A handled-type property without a setter makes SetValue
        ' throw.
        Dim _proplist As PropertyInfo() = Me.GetType().GetProperties


        For Each _prop As PropertyInfo In _proplist
            Select Case Type.GetTypeCode(_prop.PropertyType)
                Case TypeCode.String
                    _cls.GetProperty(_prop.Name).SetValue(Me, Nothing, Nothing)
                ' Activator.CreateInstance of an integral type gives its default, zero, boxed in
                ' the exact property type so SetValue accepts it.
                Case TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                    _cls.GetProperty(_prop.Name).SetValue(Me, Activator.CreateInstance(_prop.PropertyType), Nothing)
                Case TypeCode.Boolean
                    _cls.GetProperty(_prop.Name).SetValue(Me, False, Nothing)
                ' Guid and nullable types report TypeCode.Object, so they are told apart by
                ' comparing the Type itself.
                Case TypeCode.Object
                    Select Case _prop.PropertyType
                        Case GetType(Guid)
                            _cls.GetProperty(_prop.Name).SetValue(Me, Guid.Empty, Nothing)
                            ' For example, with _PK = {"ID"} and Guid properties ID and RefID, ID
                            ' gets Guid.NewGuid while RefID stays Guid.Empty. A name not matching
                            ' any Guid property has no effect.
                            If _PK IsNot Nothing Then

                                For Each _item As String In _PK


                                    If _prop.Name = _item Then
                                        _cls.GetProperty(_prop.Name).SetValue(Me, Guid.NewGuid, Nothing)
                                    End If

                                Next

                            End If
                        ' Among the nullables, only Integer? and Boolean? are cleared. Properties
                        ' of any other type reach no Case and keep their value, as do Decimal,
                        ' Double, Date and similar properties, whose TypeCode is not listed.
                        Case GetType(Integer?), GetType(Boolean?)
                            _cls.GetProperty(_prop.Name).SetValue(Me, Nothing, Nothing)
                    End Select
            End Select


        Next

        ' SetValue runs each property's setter, which may set isChanged and raise the event.
        ' Setting the flags after the loop overrides that, so a cleared object reads as new and
        ' unchanged.
        Me.isNew = True
        Me.isChanged = False
        Me.isSaved = False
        Me.lastChanges = Date.Now

    End Sub

    ''' <summary>
    ''' Returns True when the object was never saved or has unsaved changes; puf_getChangestate is
    ''' Overridable so a subclass can add its own conditions.
    ''' </summary>
    Public Overridable Function puf_getChangestate() As Boolean
        Try
            ' Or evaluates both fields, which is harmless for plain Boolean reads. Right after
            ' Clear this returns True because isNew is set.
            If Me.isNew Or Me.isChanged Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function


#Region "files"

#End Region
#Region "RTF"
    ''' <summary>
    ''' Lets the RichTextBox parse the RTF and returns its plain Text; a temporary control is
    ''' created per call and disposed by the Using block.
    ''' </summary>
    Protected Friend Function prf_ConvertRtfToText(ByVal input As String) As String
        Dim _endText As String = Nothing

        Try
            Dim _txtConverter As New RichTextBox()
            Using _txtConverter
                ' Input the control cannot parse as RTF throws here, and the exception is passed
                ' on to the caller.
                _txtConverter.Rtf = input
                _endText = _txtConverter.Text
            End Using
            Return _endText
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Loads plain text into a temporary RichTextBox and returns the RTF it generates with Arial 10
    ''' regular applied.
    ''' </summary>
    Protected Friend Function prf_ConvertTextToRtf(ByVal input As String) As String
        Dim _endRTF As String = Nothing

        Try
            Dim _rtfConverter As New RichTextBox()
            Using _rtfConverter
                _rtfConverter.Text = input
                ' The Rtf is read before the font's Using block ends, so the markup is produced
                ' while the font object is still valid.
                Using _font As New Drawing.Font("Arial", 10, FontStyle.Regular)
                    _rtfConverter.Font = _font
                    _endRTF = _rtfConverter.Rtf
                End Using
            End Using
            Return _endRTF
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
End Class
