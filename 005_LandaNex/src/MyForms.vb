''' <summary>
''' Tracks open forms in one shared list so callers can show a form, block duplicates by Name, check
''' whether a Name is loaded, and close one form or all of them. Show adds each new form and hooks
''' its Closed event, and the Closed handler removes it again, so the list holds only forms that
''' have not finished closing.
''' </summary>
Public Class MyForms
    Private Shared formsCollection As New ArrayList()
    
    Public Shared ReadOnly Property IsFormLoaded(name As String) As Boolean
        Get
            ' Matching is on Form.Name, not on type or instance, so two different forms that share
            ' a Name count as the same.
            For Each f As Form In formsCollection
                If f.Name = name Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property
    
    Public Shared Sub Show(frm As Form)
        Show(frm, False, Nothing)
    End Sub
    
    Public Shared Sub Show(frm As Form, allowMulti As Boolean)
        Show(frm, allowMulti, Nothing)
    End Sub
    
    Public Shared Sub Show(frm As Form, allowMulti As Boolean, owner As Form)
        Dim isAlreadyLoaded As Boolean = False
        ' If this exact instance is already listed, it is simply shown again. If another form with
        ' the same Name is found and duplicates are not allowed, the new form is disposed without
        ' being shown, leaving the existing one in place.
        For Each f As Form In formsCollection
            If frm Is f Then
                isAlreadyLoaded = True
                Exit For
            ElseIf Not allowMulti AndAlso frm.Name = f.Name Then
                frm.Dispose()
                Return
            End If
        Next
        If Not isAlreadyLoaded Then
            formsCollection.Add(frm)
            AddHandler frm.Closed, AddressOf Closed
            If owner IsNot Nothing Then
                owner.AddOwnedForm(frm)
            End If
        End If
        frm.Show()
    End Sub
    
    Private Shared Sub Closed(sender As Object, e As EventArgs)
        formsCollection.Remove(sender)
    End Sub
    
    Public Shared Sub CloseAll()
        ' The loop runs over a copy because each Close raises Closed, which removes that form from
        ' formsCollection and would otherwise change the list while it is being enumerated.
        Dim col As ArrayList = formsCollection.Clone()
        For Each f As Form In col
            f.Close()
        Next
    End Sub
    
    Public Shared Sub Close(formname As String)
        Try
            For Each f As Form In formsCollection
                If f.Name = formname Then
                    f.Close()
                    ' If Closed has already fired, this Remove finds nothing; Exit For then leaves
                    ' the loop before the altered list is enumerated again.
                    formsCollection.Remove(f)
                    Exit For
                End If
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
  
End Class
