' Holds update and transfer settings as a serializable record of eight string properties, each
' backed by a plain field. Nothing here parses, validates or combines the values, so any
' conversion happens in the code that reads them.
Imports System.Data.Common

<Serializable>
Public Class Updater
    Private _version As String
    Public Property version() As String
        Get
            Return _version
        End Get
        Set(value As String)
            _version = value
        End Set
    End Property

    ''' <summary>
    ''' activate and restart are stored as text rather than Boolean, so callers must agree on the
    ''' exact strings they compare against.
    ''' </summary>
    Private _activate As String
    Public Property activate() As String
        Get
            Return _activate
        End Get
        Set(value As String)
            _activate = value
        End Set
    End Property

    Private _restart As String
    Public Property restart() As String
        Get
            Return _restart
        End Get
        Set(value As String)
            _restart = value
        End Set
    End Property

    ''' <summary>
    ''' version and ftp_version are stored independently; this class never compares or synchronises
    ''' them.
    ''' </summary>
    Private _ftp_version As String
    Public Property ftp_version() As String
        Get
            Return _ftp_version
        End Get
        Set(value As String)
            _ftp_version = value
        End Set
    End Property

    Private _ftp_art As String
    Public Property ftp_art() As String
        Get
            Return _ftp_art
        End Get
        Set(value As String)
            _ftp_art = value
        End Set
    End Property

    Private _ftp_url As String
    Public Property ftp_url() As String
        Get
            Return _ftp_url
        End Get
        Set(value As String)
            _ftp_url = value
        End Set
    End Property

    Private _ftp_user As String
    Public Property ftp_user() As String
        Get
            Return _ftp_user
        End Get
        Set(value As String)
            _ftp_user = value
        End Set
    End Property

    ''' <summary>
    ''' Like every other value here, ftp_key is kept and serialized unchanged.
    ''' </summary>
    Private _ftp_key As String
    Public Property ftp_key() As String
        Get
            Return _ftp_key
        End Get
        Set(value As String)
            _ftp_key = value
        End Set
    End Property

End Class
