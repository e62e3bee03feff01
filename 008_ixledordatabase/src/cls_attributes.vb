''' <summary>
''' Groups four nested attribute classes that carry metadata: PrimaryKey holds an ID type defaulting
''' to Guid, ColumnName holds a name and a type, Ignore holds a flag defaulting to True, and Table
''' holds a name.
''' </summary>
Public Class cls_attributes

    Public Class PrimaryKey
        Inherits Attribute
        Public IDType As System.Type

        Public Sub New()
            Me.IDType = Guid.NewGuid.GetType
        End Sub
    End Class

    Public Class ColumnName
        Inherits Attribute
        Public ColumnName As String = ""
        Public ColumnType As Type
    End Class

    Public Class Ignore
        Inherits Attribute
        Public IgnoreObject As Boolean = True
    End Class

    Public Class Table
        Inherits Attribute
        Public table_name As String = ""
    End Class

End Class
