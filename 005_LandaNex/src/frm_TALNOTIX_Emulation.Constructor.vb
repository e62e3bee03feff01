' Creates six BindingSource fields when the form is constructed and provides a constructor that
' builds the form through InitializeComponent.
Partial Public Class frm_TALNOTIX_Emulation

#Region "GlobalVariables"

    Private _bs As New BindingSource
    Private _bs_lists As New BindingSource
    Private _bs_individual As New BindingSource
    Private _bs_individual_type As New BindingSource
    Private _bs_individual_assignlist As New BindingSource
    Private _bs_individual_assign_config As New BindingSource

#End Region

#Region "Events"
#End Region

#Region "Constructor"

    ''' <summary>
    ''' The BindingSource field initializers run before InitializeComponent, so the fields already
    ''' exist when it executes.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Properties"
#End Region

#Region "Methods"
#End Region


End Class
