' Builds and disposes the account form and holds its per-instance state: change, restart and load
' flags, a tour data set and table, a file-exception binding source, a controller for the named
' Windows service and a card reader.
Imports System.Management


Imports System.ComponentModel

Imports LandaNex.ConstantValue

Imports System.Security.Principal

Imports TALNOTIX.DataBase.NET


Imports Infragistics.Win.UltraWinGrid

Imports TALNOTIX.FileParser.NET

Imports LandaNex.StaticValues

Imports LandaNex.Backup


Imports DriverCardReader
Imports System.Data
Imports System.Data.SqlClient

Imports TALNOTIXCommon.NET
Partial Public Class frm_TALNOTIX_Account
    Inherits System.Windows.Forms.Form

    Private WithEvents cls_taltabex_test As New GallaFen.TaltaBex
    Dim lpv_changed As Boolean = False
    Dim lpv_restart As Boolean = False
    Dim lpv_geladen As Boolean = False
    Private _bs_fileexception As New BindingSource
    Private pds_Tour As New DataSet
    Private pdt_Tour As New DataTable
    Dim sc As New ServiceProcess.ServiceController("TALNOTIX.Service.NET")
    Dim cardReader As New DriverCardReader.CardReader

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Designer components are disposed only on an explicit Dispose call, never from the
            ' finalizer; Finally still runs the base disposal if this throws.
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
