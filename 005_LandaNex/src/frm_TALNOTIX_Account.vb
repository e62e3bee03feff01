' Declares the designer-held Infragistics controls of an account settings form, a few private
' string fields, and the PC/SC smart card constants and winscard.dll declarations. The PC/SC calls
' work through handles in a fixed order. First, SCardEstablishContext yields a context. Next,
' SCardListReaders uses that context to enumerate reader names. SCardConnect then opens a card
' handle on one reader, and SCardTransmit exchanges data through it. Finally, SCardDisconnect
' closes the card handle and SCardReleaseContext frees the context. Each call reports success as
' SCARD_S_SUCCESS (0).
Imports Infragistics.Win.UltraWinGrid
Imports GallaFen
Imports System.ServiceProcess
Imports DriverCardReader

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frm_TALNOTIX_Account
    Inherits System.Windows.Forms.Form

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods of this partial class bind to these controls' events through Handles
    ''' clauses, and Friend exposes the controls to the rest of the assembly.
    ''' </summary>
    Friend WithEvents ul_filesize As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents BtnCheck As Infragistics.Win.Misc.UltraButton
    Friend WithEvents uch_Devicewatcher As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents uch_Filewatcher As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents ute_dfm_delimiter As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents ute_dfm_start As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents uch_devicefilemove As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents ul_start As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ul_delimiter As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents BtnStart As Infragistics.Win.Misc.UltraButton
    Friend WithEvents UltraPictureBox1 As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents upb_logo As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents BtnClose As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents UltraPictureBox2 As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents BtnPath As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents UltraLabel3 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel2 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents BtnEmu As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents UltraPictureBox3 As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents TpcKarte As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraPictureBox4 As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents UltraLabel4 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraPictureBox5 As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents TxtCardReaderPath As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents BtnHochladen As Infragistics.Win.Misc.UltraButton
    Friend WithEvents BtnInfo As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents UltraLabel5 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents TxeCardURL As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents CbeReaders As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents LblCardReader As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ChkDriverCardArchive As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraLabel6 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents BtnSelectArchivePath As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents TxeDriverCardArchivePath As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents ChkDriverCardGatewayActive As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents ChkCard As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents TpcEDK As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents ChkEDKGatewayActive As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents UltraLabel7 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents BtnEDKArchivePath As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents TxeEDKArchivePath As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents UltraLabel9 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents TxeEDKURL As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents UltraLabel10 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents BtnEDKPath As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents TxtEDKPath As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents UltraPictureBox8 As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents UltraButton1 As Infragistics.Win.Misc.UltraButton

    ''' <summary>
    ''' These per-instance strings start as Nothing and keep that value until code of this class
    ''' assigns them.
    ''' </summary>
    Private currentDirectoryPath As String
    Private username As String
    Private password As String

    ''' <summary>
    ''' SCARD_S_SUCCESS is the return code every winscard function here gives on success; the three
    ''' scope values are the choices for lScope of SCardEstablishContext.
    ''' </summary>
    Public Const SCARD_S_SUCCESS = 0&
    Public Const SCARD_SCOPE_USER = &H0&
    Public Const SCARD_SCOPE_TERMINAL = &H1&
    Public Const SCARD_SCOPE_SYSTEM = &H2&

    '''''''''''''''''''''' Context ''''''''''''''''''''''
    Public Const SCARD_ALL_READERS As String = "SCard$AllReaders" & Chr(0)
    ''' <summary>
    ''' Group names are passed as mszGroups, which winscard reads as a list of null-terminated
    ''' strings ended by an empty one. The explicit Chr(0) plus the terminator added when the String
    ''' is marshalled yields that final double null.
    ''' </summary>
    Public Const SCARD_DEFAULT_READERS As String = "SCard$DefaultReaders" & Chr(0)
    Public Const SCARD_LOCAL_READERS As String = "SCard$LocalReaders" & Chr(0)
    Public Const SCARD_SYSTEM_READERS As String = "SCard$SystemReaders" & Chr(0)
    ''' <summary>
    ''' These are the lShareMode choices for SCardConnect. Exclusive blocks other applications from
    ''' the card, and Shared allows concurrent access.
    ''' </summary>
    Public Const SCARD_SHARE_EXCLUSIVE = &H1&
    Public Const SCARD_SHARE_SHARED = &H2&
    Public Const SCARD_SHARE_DIRECT = &H3&
    ''' <summary>
    ''' Protocol values are bit flags for lPreferredProtocols. For example, T0 Or T1 = 3 accepts
    ''' either, and the chosen one comes back in lActiveProtocol.
    ''' </summary>
    Public Const SCARD_PROTOCOL_UNDEFINED = 0&
    Public Const SCARD_PROTOCOL_T0 = 1&
    Public Const SCARD_PROTOCOL_T1 = 2&
    Public Const SCARD_PROTOCOL_RAW = &H10000&
    ''' <summary>
    ''' These are the lDisposition choices for SCardDisconnect, stating what happens to the card
    ''' after the handle closes.
    ''' </summary>
    Public Const SCARD_LEAVE_CARD = 0&
    Public Const SCARD_RESET_CARD = 1&
    Public Const SCARD_UNPOWER_CARD = 2&
    Public Const SCARD_EJECT_CARD = 3&

    ''' <summary>
    ''' Both reserved pointers take IntPtr.Zero. On success the new context handle is written into
    ''' hContext, and it stays valid until SCardReleaseContext.
    ''' </summary>
    Public Declare Function SCardEstablishContext Lib "winscard.dll" (
  ByVal lScope As Integer,
  ByVal pvReserved1 As IntPtr, ByVal pvReserved2 As IntPtr,
  ByRef hContext As IntPtr) As Integer

    ''' <summary>
    ''' Call this once per established context, after every card handle opened from it has been
    ''' disconnected.
    ''' </summary>
    Public Declare Function SCardReleaseContext Lib "winscard.dll" (
  ByVal hContext As IntPtr) As Integer

    ''' <summary>
    ''' This ANSI entry point can be called twice. A call with Nothing for mszReaders returns the
    ''' needed length in lLenResponse, and a second call with a string of that length receives the
    ''' reader names, each ended by Chr(0).
    ''' </summary>
    Public Declare Function SCardListReaders Lib "winscard.dll" Alias "SCardListReadersA" (
  ByVal hContext As IntPtr,
  ByVal mszGroups As String, ByVal mszReaders As String,
  ByRef lLenResponse As Integer) As Integer

    ''' <summary>
    ''' szReader must be one name taken from the SCardListReaders result. On success hCard holds the
    ''' card handle and lActiveProtocol holds the negotiated protocol.
    ''' </summary>
    Public Declare Function SCardConnect Lib "winscard.dll" Alias "SCardConnectA" (
  ByVal hContext As IntPtr,
  ByVal szReader As String,
  ByVal lShareMode As Integer,
  ByVal lPreferredProtocols As Integer,
  ByRef hCard As IntPtr,
  ByRef lActiveProtocol As Integer) As Integer

    ''' <summary>
    ''' Disconnecting invalidates hCard, so no SCardTransmit may follow on it.
    ''' </summary>
    Public Declare Function SCardDisconnect Lib "winscard.dll" (
  ByVal hCard As IntPtr,
  ByVal lDisposition As Integer) As Integer

    ''' <summary>
    ''' szRecvBuffer is a ByVal string that the call writes into, so it must already hold
    ''' lRecvLength characters. On return, lRecvLength holds the number of bytes received.
    ''' Passing IntPtr.Zero for pioRecvPci means no receive header is wanted.
    ''' </summary>
    Public Declare Function SCardTransmit Lib "winscard.dll" (
  ByVal hCard As IntPtr,
  ByRef pioSendPci As SCARD_IO_REQUEST,
  ByVal szSendBuffer As String, ByVal lSendLength As Integer,
  ByVal pioRecvPci As IntPtr,
  ByVal szRecvBuffer As String, ByRef lRecvLength As Integer) As Integer

    ''' <summary>
    ''' This binds the same native export as SCardListReaders above, with an identical signature, so
    ''' either name gives the same result.
    ''' </summary>
    Public Declare Function SCardListReadersA Lib "winscard.dll" (
    ByVal hContext As IntPtr,
    ByVal mszGroups As String,
    ByVal mszReaders As String,
    ByRef lLenResponse As Integer
   ) As Integer

    ''' <summary>
    ''' This binds the same native export as SCardConnect above, with identical parameters.
    ''' </summary>
    Public Declare Function SCardConnectA Lib "winscard.dll" (
    ByVal hContext As IntPtr,
    ByVal szReader As String,
    ByVal lShareMode As Integer,
    ByVal lPreferredProtocols As Integer,
    ByRef hCard As IntPtr,
    ByRef lActiveProtocol As Integer
   ) As Integer

    ''' <summary>
    ''' The layout mirrors the native header of two 32-bit fields, 8 bytes in all, which is the
    ''' usual cbPciLength. dwProtocol should match the lActiveProtocol returned by SCardConnect.
    ''' </summary>
    Public Structure SCARD_IO_REQUEST
        Public dwProtocol As Integer
        Public cbPciLength As Integer
    End Structure

End Class
