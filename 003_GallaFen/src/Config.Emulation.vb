' Holds the settings of one emulation as public properties for XML serialization: exchange
' directories, logging and archiving switches, watcher intervals, coordinate output, FTP access
' and device texts. On/off switches are stored as strings, and the *_bool properties give an
' XML-ignored Boolean view of the same fields. Interval setters raise values that are too small:
' four of them to a fixed floor, and two only from 1–4 up to 5. The FTP password exists as plain
' text, which neither serializer writes, and as an encrypted copy that is written. FTPEncrypt must
' run before saving, and FTPDecrypt or FTPDecryptPassword after loading.
Imports System.Xml.Serialization

<Serializable()>
Public Class Emulation
    ''' <summary>
    ''' Binary deserialization runs no field initializers, so this NonSerialized field is Nothing
    ''' after it. FTPDecryptPassword recreates the field for that case with the same constructor
    ''' argument, while FTPEncrypt and FTPDecrypt use it as is.
    ''' </summary>
    <NonSerialized()> Private Wrapper As Crypt = New Crypt("TaltaBex GmbH")

    Private _art_to_gps As String
    Private _dir_to_gps As String
    Private _dir_to_emu As String
    Private _dir_db As String
    Private _dir_log As String
    Private _dir_archiv_success As String
    Private _dir_archiv_error As String
    Private _active_log As String
    Private _active_archiv_success As String
    Private _active_archiv_error As String
    ''' <summary>
    ''' The interval defaults are set on the fields directly, bypassing the setter floors, but each
    ''' one already meets its floor. _fmswatcher_interval and _status_interval start at 0, which
    ''' their setters also keep.
    ''' </summary>
    Private _filewatcher_interval As Integer = 15000
    Private _positionwatcher_interval As Integer = 100000
    Private _statewatcher_interval As Integer = 15000
    Private _devicewatcher_interval As Integer = 15000
    Private _fmswatcher_interval As Integer = 0
    Private _emulationName As String
    Private _emulationPicturePath As String
    Private _master As Boolean = True
    Private _Coordinate_format As String = "0"
    Private _Coordinate_delimiter As String = ""
    Private _FTP_Server As String
    Private _FTP_User As String
    ''' <summary>
    ''' The plain password is NonSerialized here and its property is XmlIgnore, so it is absent from
    ''' both serialized forms. Only _FTP_PasswordCrypt is stored.
    ''' </summary>
    <NonSerialized()> Private _FTP_Password As String
    Private _FTP_PasswordCrypt As String
    Private _FTP_Port As String
    Private _FTP_Version As String
    Private _status_interval As Integer = 0
    Private _AutomaticJobDelete As Boolean = False
    Private _AutomaticJobDeleteTime As Integer = 22

    Private _device_text_tour As String
    Private _device_text_tour_station As String
    Private _device_text_station_pickup As String
    Private _device_text_station_deliver As String
    Private _set_text_messages_as_read As String

    Public Property art_to_gps() As String
        Get
            Return _art_to_gps
        End Get
        Set(ByVal value As String)
            _art_to_gps = value
        End Set
    End Property

    Public Property dir_to_gps() As String
        Get
            Return _dir_to_gps
        End Get
        Set(ByVal value As String)
            _dir_to_gps = value
        End Set
    End Property

    Public Property dir_to_emu() As String
        Get
            Return _dir_to_emu
        End Get
        Set(ByVal value As String)
            _dir_to_emu = value
        End Set
    End Property

    Public Property dir_db() As String
        Get
            Return _dir_db
        End Get
        Set(ByVal value As String)
            _dir_db = value
        End Set
    End Property

    Public Property dir_log() As String
        Get
            Return _dir_log
        End Get
        Set(ByVal value As String)
            _dir_log = value
        End Set

    End Property

    Public Property dir_archiv_success() As String
        Get
            Return _dir_archiv_success
        End Get
        Set(ByVal value As String)
            _dir_archiv_success = value
        End Set
    End Property

    Public Property dir_archiv_error() As String
        Get
            Return _dir_archiv_error
        End Get
        Set(ByVal value As String)
            _dir_archiv_error = value
        End Set
    End Property

    Public Property active_log() As String
        Get
            ' As with the other string switches, = Nothing in Visual Basic is also true for an
            ' empty string, so an unset field and an empty element both read back as "0".
            If _active_log = Nothing Then
                Return "0"
            Else
                Return _active_log
            End If
        End Get
        Set(ByVal value As String)
            _active_log = value
        End Set
    End Property

    Public Property active_archiv_success() As String
        Get
            If _active_archiv_success = Nothing Then
                Return "0"
            Else
                Return _active_archiv_success
            End If
        End Get
        Set(ByVal value As String)
            _active_archiv_success = value
        End Set
    End Property

    Public Property active_archiv_error() As String
        Get
            If _active_archiv_error = Nothing Then
                Return "0"
            Else
                Return _active_archiv_error
            End If
        End Get
        Set(ByVal value As String)
            _active_archiv_error = value

        End Set
    End Property

    <XmlIgnore()>
    Public Property active_log_bool() As Boolean
        Get
            ' Only the exact text "1" counts as on; "0", Nothing, "true" and " 1" all give False.
            ' The check reads the raw field rather than active_log, and the setter always
            ' overwrites the field with "1" or "0".
            If _active_log = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                _active_log = "1"
            Else
                _active_log = "0"
            End If
        End Set
    End Property

    <XmlIgnore()>
    Public Property active_archiv_success_bool() As Boolean
        Get
            If _active_archiv_success = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                _active_archiv_success = "1"
            Else
                _active_archiv_success = "0"
            End If
        End Set
    End Property

    <XmlIgnore()>
    Public Property active_archiv_error_bool() As Boolean
        Get
            If _active_archiv_error = "1" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                _active_archiv_error = "1"
            Else
                _active_archiv_error = "0"
            End If
        End Set
    End Property

    Public Property Filewatcher_interval() As Integer
        Get
            Return _filewatcher_interval
        End Get
        Set(ByVal value As Integer)
            ' Floor of 15000: assigning 500 stores 15000, and 20000 stores 20000. XML loading goes
            ' through this setter, so a smaller value in the file is raised too.
            If value < 15000 Then
                _filewatcher_interval = 15000
            Else
                _filewatcher_interval = value
            End If
        End Set
    End Property
    Public Property Positionwatcher_interval() As Integer
        Get
            Return _positionwatcher_interval
        End Get
        Set(ByVal value As Integer)
            ' This floor is 10000, lower than the other watchers, while the default is 100000.
            ' Assigning 9999 stores 10000.
            If value < 10000 Then
                _positionwatcher_interval = 10000
            Else
                _positionwatcher_interval = value
            End If
        End Set
    End Property

    Public Property Statewatcher_interval() As Integer
        Get
            Return _statewatcher_interval
        End Get
        Set(ByVal value As Integer)
            If value < 15000 Then
                _statewatcher_interval = 15000
            Else
                _statewatcher_interval = value
            End If
        End Set
    End Property
    Public Property Devicewatcher_interval() As Integer
        Get
            Return _devicewatcher_interval
        End Get
        Set(ByVal value As Integer)
            If value < 15000 Then
                _devicewatcher_interval = 15000
            Else
                _devicewatcher_interval = value
            End If
        End Set
    End Property
    Public Property Fmswatcher_interval() As Integer
        Get
            Return _fmswatcher_interval
        End Get
        Set(ByVal value As Integer)
            ' Only 1 to 4 are raised to 5, while 0 and negative numbers are kept. For example, 3
            ' stores 5, 0 stores 0 and 7 stores 7.
            If value > 0 And value < 5 Then
                _fmswatcher_interval = 5
            Else
                _fmswatcher_interval = value
            End If
        End Set
    End Property
    Public Property Master() As Boolean
        Get
            Return _master
        End Get
        Set(ByVal value As Boolean)
            _master = value
        End Set
    End Property

    Public Property EmulationName() As String
        Get
            Return _emulationName
        End Get
        Set(ByVal value As String)
            _emulationName = value
        End Set
    End Property
    Public Property EmulationPicturePath() As String
        Get
            Return _emulationPicturePath
        End Get
        Set(ByVal value As String)
            _emulationPicturePath = value
        End Set
    End Property
    Public Property Coordinate_format() As String
        Get
            ' The field default "0" is also what the getter returns when the field is Nothing or
            ' empty, so an empty loaded element reads as "0".
            If _Coordinate_format = Nothing Then
                Return "0"
            Else
                Return _Coordinate_format
            End If
        End Get
        Set(ByVal value As String)
            _Coordinate_format = value
        End Set
    End Property
    Public Property Coordinate_delimiter() As String
        Get
            ' Nothing becomes "" here, so callers always get a string, and the default delimiter
            ' is "" as well.
            If _Coordinate_delimiter = Nothing Then
                Return ""
            Else
                Return _Coordinate_delimiter
            End If
        End Get
        Set(ByVal value As String)
            _Coordinate_delimiter = value
        End Set
    End Property

    Public Property FTP_Server() As String
        Get
            Return _FTP_Server
        End Get
        Set(ByVal value As String)
            _FTP_Server = value
        End Set
    End Property

    Public Property FTP_User() As String
        Get
            Return _FTP_User
        End Get
        Set(ByVal value As String)
            _FTP_User = value
        End Set
    End Property

    Public Property FTP_Port() As String
        Get
            Return _FTP_Port
        End Get
        Set(ByVal value As String)
            _FTP_Port = value
        End Set
    End Property

    Public Property FTP_Version() As String
        Get
            Return _FTP_Version
        End Get
        Set(ByVal value As String)
            _FTP_Version = value
        End Set
    End Property

    Public Property Status_interval() As Integer
        Get
            Return _status_interval
        End Get
        Set(ByVal value As Integer)
            ' This follows the same rule as Fmswatcher_interval: 1 to 4 become 5, and everything
            ' else is stored as given.
            If value > 0 And value < 5 Then
                _status_interval = 5
            Else
                _status_interval = value
            End If
        End Set
    End Property

    Public Property AutomaticJobDelete() As Boolean
        Get
            Return _AutomaticJobDelete
        End Get
        Set(ByVal value As Boolean)
            _AutomaticJobDelete = value
        End Set
    End Property
    ''' <summary>
    ''' The default 22 is set on the field, and the setter stores any integer without a range check.
    ''' </summary>
    Public Property AutomaticJobDeleteTime() As Integer
        Get
            Return _AutomaticJobDeleteTime
        End Get
        Set(ByVal value As Integer)
            _AutomaticJobDeleteTime = value
        End Set
    End Property

    Public Property FTP_PasswordCrypt() As String
        Get
            Return _FTP_PasswordCrypt
        End Get
        Set(ByVal value As String)
            _FTP_PasswordCrypt = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property FTP_Password() As String
        Get
            Return _FTP_Password
        End Get
        Set(ByVal value As String)
            _FTP_Password = value
        End Set
    End Property

    Public Property Device_text_tour As String
        Get
            Return _device_text_tour
        End Get
        Set(value As String)
            _device_text_tour = value
        End Set
    End Property
    Public Property Device_text_station_pickup As String
        Get
            Return _device_text_station_pickup
        End Get
        Set(value As String)
            _device_text_station_pickup = value
        End Set
    End Property
    Public Property Device_text_station_deliver As String
        Get
            Return _device_text_station_deliver
        End Get
        Set(value As String)
            _device_text_station_deliver = value
        End Set
    End Property
    Public Property Device_text_tour_station As String
        Get
            Return _device_text_tour_station
        End Get
        Set(value As String)
            _device_text_tour_station = value
        End Set
    End Property
    Public Property Set_text_messages_as_read As String
        Get
            If _set_text_messages_as_read = Nothing Then
                Return ""
            Else
                Return _set_text_messages_as_read
            End If
        End Get
        Set(ByVal value As String)
            _set_text_messages_as_read = value
        End Set
    End Property

    Public Sub FTPEncrypt()
        ' This overwrites the encrypted form from the current plain password. Call it after
        ' setting FTP_Password and before serializing, otherwise the saved FTP_PasswordCrypt keeps
        ' its previous value.
        _FTP_PasswordCrypt = Wrapper.EncryptData(_FTP_Password)
    End Sub

    Public Sub FTPDecrypt()
        ' This reverses FTPEncrypt, filling the plain password from the loaded encrypted form.
        ' Unlike FTPDecryptPassword, it neither recreates Wrapper nor catches exceptions.
        _FTP_Password = Wrapper.DecryptData(_FTP_PasswordCrypt)
    End Sub
    Public Function FTPDecryptPassword() As String
        Dim tmp As String = Nothing

        Try
            ' Wrapper is rebuilt when it is Nothing, as after binary deserialization, so
            ' decryption still works on such an instance.
            If Wrapper Is Nothing Then
                Wrapper = New Crypt("TaltaBex GmbH")
            End If
            tmp = Wrapper.DecryptData(FTP_PasswordCrypt)
            Return tmp
        Catch
            Return tmp
        End Try
    End Function

End Class
