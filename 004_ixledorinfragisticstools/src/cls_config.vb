' Adds to cls_infragistics one shared cls_config instance, grid_config, whose only state is the
' grid_admin Boolean behind a plain property.
Partial Public Class cls_infragistics
    Public Shared grid_config As New cls_config

    Public Class cls_config
        Private _grid_admin As Boolean

        Public Property grid_admin() As Boolean
            Get
                Return _grid_admin
            End Get
            Set(ByVal value As Boolean)
                _grid_admin = value
            End Set
        End Property
    End Class
End Class
