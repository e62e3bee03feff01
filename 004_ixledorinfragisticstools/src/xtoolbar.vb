' Builds an Infragistics ribbon inside an existing toolbars manager from one flat list of
' configuration records, each tagged as a tab, a group or a tool. The records are first sorted
' into three lists by type. Nested loops then attach each visible group to a tab whose Id equals
' the group's Id_tab, and each visible tool to a group whose Id equals the tool's Id_group. Tools
' are registered in the manager's Tools collection before being placed in a group by key. The
' xinfragistics class holds only an empty nested grid class.
Imports ixledor.[global].system_config
Imports Infragistics.Win.UltraWinToolbars
Imports System.IO

Public Class xinfragistics

    Class grid

    End Class

End Class

Public Class toolbar

    ''' <summary>
    ''' utm must already hold a manager with a Ribbon. Records whose Type is not one of the three
    ''' exact strings are dropped without notice.
    ''' </summary>
    Public Shared sub puss_create_ultratoolbars_manager(ByRef utm as ultratoolbarsmanager, Lst as list(Of cls_toolbarsmanager_configuration ))
        Try
            Dim lsttabs As New List(Of cls_toolbarsmanager_configuration)
            Dim lstgroups As New List(Of cls_toolbarsmanager_configuration)
            Dim lsttools As New List(Of cls_toolbarsmanager_configuration)

            For Each objConfiguration As cls_toolbarsmanager_configuration In Lst
                Select Case objConfiguration.Type
                    Case "tab"
                        lsttabs.Add(objConfiguration)
                    Case "group"
                        lstgroups.Add(objConfiguration)
                    Case "tool"
                        lsttools.Add(objConfiguration)
                End Select
            Next
            ' Tabs appear in list order. Groups and tools are reached only through a visible tab,
            ' so hiding a tab also leaves out everything under it, whatever their own Visible
            ' flags say.
            For Each objtab In lsttabs
                If objtab.Visible Then
                    Dim objultratabs_TAB As New Infragistics.Win.UltraWinToolbars.RibbonTab(objtab.Key, objtab.Caption)
                    utm.Ribbon.Tabs.Add(objultratabs_TAB)
                    With objultratabs_TAB
                        For Each objgroup In lstgroups
                            If objgroup.Visible Then
                                If (objgroup.Id_tab = objtab.Id) Then
                                    Dim objultratabs_GROUP As New Infragistics.Win.UltraWinToolbars.RibbonGroup(objgroup.Key, objgroup.Caption)
                                    .Groups.Add(objultratabs_GROUP)
                                    ' Large is the group's default size. Tools with Size 0 or 1
                                    ' set their own size below.
                                    objultratabs_GROUP.PreferredToolSize = Infragistics.Win.UltraWinToolbars.RibbonToolSize.Large
                                    With objultratabs_GROUP
                                        For Each objTool In lsttools
                                            If objTool.Visible Then
                                                If (objTool.Id_group = objgroup.Id) Then
                                                    Dim objTool_ButtonTool As New ButtonTool(objTool.Key)
                                                    objTool_ButtonTool.SharedProps.Caption = objTool.Caption
                                                    If objTool.Image_large IsNot Nothing Then
                                                        ' Copying into a new Bitmap gives the image its own
                                                        ' pixel data, because the stream behind
                                                        ' Image.FromStream is closed at End Using.
                                                        Using ms As New MemoryStream(objTool.Image_large)
                                                            objTool_ButtonTool.SharedProps.AppearancesLarge.Appearance.Image = New System.Drawing.Bitmap(System.Drawing.Image.FromStream(ms))
                                                        End Using
                                                    End If
                                                    If objTool.Image_small IsNot Nothing Then
                                                        Using ms As New MemoryStream(objTool.Image_small)
                                                            objTool_ButtonTool.SharedProps.AppearancesSmall.Appearance.Image = New System.Drawing.Bitmap(System.Drawing.Image.FromStream(ms))
                                                        End Using
                                                    End If
                                                    ' Size 0 gives Large and 1 gives Normal. Any other
                                                    ' value leaves PreferredSizeOnRibbon untouched.
                                                    If objTool.Size = 0 Then
                                                        objTool_ButtonTool.InstanceProps.PreferredSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.Large
                                                    ElseIf objTool.Size = 1 Then
                                                        objTool_ButtonTool.InstanceProps.PreferredSizeOnRibbon = Infragistics.Win.UltraWinToolbars.RibbonToolSize.Normal
                                                    End If
                                                    ' The tool must be in utm.Tools before this line,
                                                    ' because AddTool on the next line finds it by Key.
                                                    utm.Tools.Add(objTool_ButtonTool)
                                                    objultratabs_GROUP.Tools.AddTool(objTool.Key)
                                                End If
                                            End If
                                        Next
                                    End With
                                End If
                            End If
                        Next
                    End With
                End If
            Next
        Catch ex As Exception
            ' A failure partway through leaves the tabs, groups and tools already added inside
            ' utm.
            Throw (ex)
        End Try
    End Sub


End Class
