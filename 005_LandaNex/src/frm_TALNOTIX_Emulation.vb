' Designer-generated part of a Windows Forms form that holds private fields for an emulation
' object, an untyped object, a flag, a string and an assignment list.
Imports Infragistics.Win.UltraWinGrid
Imports GallaFen
Imports Infragistics.Win.UltraWinEditors


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frm_TALNOTIX_Emulation
    Inherits System.Windows.Forms.Form

    'Wird vom Windows Form-Designer benötigt.

    Private _emulation As GallaFen.IEmulation
    Private _cls_Temp As Object
    Private _lpv_new As Boolean
    ''' <summary>
    ''' Starts as Nothing, not an empty string, until assigned.
    ''' </summary>
    Private lpv_Antwort As String
    Private assignList As IndividualAssignTotal.IndividualAssignListType
End Class
