Partial Public Class Astrata
    ''' <summary>
    ''' Import record of the Astrata emulation; it carries no fields.
    ''' </summary>
    <Serializable()> Public Class Import
    End Class
End Class
