' Holds one account's connection and behaviour settings as public read/write properties, which XML
' serialization writes as child elements named after each property and reads back. Almost every
' setting is a string kept in its own private field, and the property reads and writes it
' unchanged. Only a few properties add logic: emulation reports "0" when nothing is stored,
' MaxFileSize starts at 150 and is capped at 2000 on assignment, and the two URL properties start
' with addresses that a loaded value replaces. A deserializer builds the object first and then
' assigns the properties it finds, so a setting missing from the stored data keeps its field
' default. For the string fields that default is Nothing.
Imports System.Xml.Serialization

''' <summary>
''' The Serializable attribute matters only for runtime binary serialization, which works on the
''' private fields. XML serialization ignores it and uses the public properties instead.
''' </summary>
<Serializable()> Public Class Account
    Private _account As String
    Private _key As String
    Private _url_live As String
    Private _url_www As String
    Private _url_ddd As String
    Private _dir_talnotix As String
    Private _dir_config As String
    Private _emulation As String
    Private _debug As String
    Private _dir_debug As String
    Private _zip As String
    Private _waitingTime As String
    Private _remindingTime As String
    Private _deleteInvalidOrderState As String
    Private _ignoreNfcData As String
    Private _masterhld As String
    Private _filewatcher As String
    Private _devicewatcher As String
    Private _devicefilemove As String
    Private _dfm_start As String
    Private _dfm_delimiter As String
    Private _deviceGroups As String
    ''' <summary>
    ''' This default is assigned to the field directly, so the 2000 cap in the setter does not apply
    ''' to it. It also remains in place when loaded data has no MaxFileSize element.
    ''' </summary>
    Private _maxFileSize As Int64 = 150

    ''' <summary>
    ''' The plain string settings all follow this pattern: getter and setter pass the value through
    ''' without checks, so Nothing, empty and untrimmed text are kept as given.
    ''' </summary>
    Public Property account() As String
        Get
            Return _account
        End Get
        Set(ByVal value As String)
            _account = value
        End Set
    End Property
    Public Property key() As String
        Get
            Return _key
        End Get
        Set(ByVal value As String)
            _key = value
        End Set
    End Property
    Public Property url_live() As String
        Get
            Return _url_live
        End Get
        Set(ByVal value As String)
            _url_live = value
        End Set
    End Property
    Public Property url_www() As String
        Get
            Return _url_www
        End Get
        Set(ByVal value As String)
            _url_www = value
        End Set
    End Property
    ''' <summary>
    ''' Address of the REST list of received messages (ReceivedMessagesGet, Winsped); the query follows it.
    ''' </summary>
    Public Property url_received As String = "https://api.service.example/v1/dataoverip/message/list/received?"
    ''' <summary>
    ''' Address of the version service of the update (pusf_talnotix: currentversion.php, currentversionset.php follow it).
    ''' </summary>
    Public Property url_version As String = "http://version.service.example/TALNOTIX/"
    Public Property url_ddd() As String
        Get
            Return _url_ddd
        End Get
        Set(ByVal value As String)
            _url_ddd = value
        End Set
    End Property
    Public Property dir_talnotix() As String
        Get
            Return _dir_talnotix
        End Get
        Set(ByVal value As String)
            _dir_talnotix = value
        End Set
    End Property
    Public Property dir_config() As String
        Get
            Return _dir_config
        End Get
        Set(ByVal value As String)
            _dir_config = value
        End Set
    End Property
    Public Property emulation() As String
        Get
            ' In Visual Basic, = between a string and Nothing treats Nothing as an empty string,
            ' so this branch covers both an unset field and an empty element. For example,
            ' _emulation = "" returns "0", while "1" is returned unchanged.
            If _emulation = Nothing Then
                Return "0"
            Else
                Return _emulation
            End If
        End Get
        Set(ByVal value As String)
            ' Nothing is stored as is, and only the getter substitutes "0", so the field and the
            ' reported value can differ.
            _emulation = value
        End Set
    End Property
    Public Property debug() As String
        Get
            Return _debug
        End Get
        Set(ByVal value As String)
            _debug = value
        End Set
    End Property
    Public Property dir_debug() As String
        Get
            Return _dir_debug
        End Get
        Set(ByVal value As String)
            _dir_debug = value
        End Set
    End Property
    Public Property zip() As String
        Get
            Return _zip
        End Get
        Set(ByVal value As String)
            _zip = value
        End Set
    End Property
    Public Property waitingTime() As String
        Get
            Return _waitingTime
        End Get
        Set(ByVal value As String)
            _waitingTime = value
        End Set
    End Property
    Public Property remindingTime() As String
        Get
            Return _remindingTime
        End Get
        Set(ByVal value As String)
            _remindingTime = value
        End Set
    End Property
    Public Property deleteInvalidOrderState() As String
        Get
            Return _deleteInvalidOrderState
        End Get
        Set(ByVal value As String)
            _deleteInvalidOrderState = value
        End Set
    End Property
    Public Property IgnoreNfcData() As String
        Get
            Return _ignoreNfcData
        End Get
        Set(ByVal value As String)
            _ignoreNfcData = value
        End Set
    End Property
    ''' <summary>
    ''' The element name comes from the property, not from the field, so the XML tag is
    ''' MasterTALNOTIX.
    ''' </summary>
    Public Property MasterTALNOTIX() As String
        Get
            ' The property reads and writes _masterhld, but the field name plays no part in the
            ' XML element name. Renaming the field therefore leaves the XML output unchanged.
            Return _masterhld
        End Get
        Set(ByVal value As String)
            _masterhld = value
        End Set
    End Property
    Public Property Filewatcher() As String
        Get
            Return _filewatcher
        End Get
        Set(ByVal value As String)
            _filewatcher = value
        End Set
    End Property
    Public Property Devicewatcher() As String
        Get
            Return _devicewatcher
        End Get
        Set(ByVal value As String)
            _devicewatcher = value
        End Set
    End Property
    Public Property Devicefilemove() As String
        Get
            Return _devicefilemove
        End Get
        Set(ByVal value As String)
            _devicefilemove = value
        End Set
    End Property
    Public Property dfm_start() As String
        Get
            Return _dfm_start
        End Get
        Set(ByVal value As String)
            _dfm_start = value
        End Set
    End Property
    Public Property dfm_delimiter() As String
        Get
            Return _dfm_delimiter
        End Get
        Set(ByVal value As String)
            _dfm_delimiter = value
        End Set
    End Property
    Public Property DeviceGroups() As String
        Get
            Return _deviceGroups
        End Get
        Set(ByVal value As String)
            _deviceGroups = value
        End Set
    End Property
    ''' <summary>
    ''' This is the one numeric setting here, so stored text that does not parse as an Int64 makes
    ''' XML loading fail instead of being kept.
    ''' </summary>
    Public Property MaxFileSize() As Int64
        Get
            Return _maxFileSize
        End Get
        Set(ByVal value As Int64)
            ' The cap applies only from above: 5000 stores 2000 and 2000 stores 2000, while 0 or a
            ' negative number is stored unchanged. XML loading goes through this setter as well.
            If value > 2000 Then
                _maxFileSize = 2000
            Else
                _maxFileSize = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The driver-card settings are declared as field-and-property pairs. Like the settings above,
    ''' they are strings stored as given with no default, so each stays Nothing until it is assigned
    ''' or loaded.
    ''' </summary>
    Private _DriverCardActive As String
    Public Property DriverCardActive() As String
        Get
            Return _DriverCardActive
        End Get
        Set(ByVal value As String)
            _DriverCardActive = value
        End Set
    End Property
    Private _DriverCardReader As String
    Public Property DriverCardReader() As String
        Get
            Return _DriverCardReader
        End Get
        Set(ByVal value As String)
            _DriverCardReader = value
        End Set
    End Property
    Private _DriverCardFolder As String
    Public Property DriverCardFolder() As String
        Get
            Return _DriverCardFolder
        End Get
        Set(ByVal value As String)
            _DriverCardFolder = value
        End Set
    End Property
    Private _DriverCardURL As String
    Public Property DriverCardURL() As String
        Get
            Return _DriverCardURL
        End Get
        Set(ByVal value As String)
            _DriverCardURL = value
        End Set
    End Property
    Private _DriverCardArchive As String
    Public Property DriverCardArchive() As String
        Get
            Return _DriverCardArchive
        End Get
        Set(ByVal value As String)
            _DriverCardArchive = value
        End Set
    End Property
    Private _DriverCardArchivePath As String
    Public Property DriverCardArchivePath() As String
        Get
            Return _DriverCardArchivePath
        End Get
        Set(ByVal value As String)
            _DriverCardArchivePath = value
        End Set
    End Property
    Private _DriverCardGatewayActive As String
    Public Property DriverCardGatewayActive() As String
        Get
            Return _DriverCardGatewayActive
        End Get
        Set(ByVal value As String)
            _DriverCardGatewayActive = value
        End Set
    End Property

    'EDK Files
    Private _EDKActive As String
    ''' <summary>
    ''' This uses the same pass-through pattern as the driver-card group, and the four EDK settings
    ''' have neither defaults nor checks.
    ''' </summary>
    Public Property EDKActive() As String
        Get
            Return _EDKActive
        End Get
        Set(ByVal value As String)
            _EDKActive = value
        End Set
    End Property
    Private _EDKFolder As String
    Public Property EDKFolder() As String
        Get
            Return _EDKFolder
        End Get
        Set(ByVal value As String)
            _EDKFolder = value
        End Set
    End Property
    Private _EDKURL As String
    Public Property EDKURL() As String
        Get
            Return _EDKURL
        End Get
        Set(ByVal value As String)
            _EDKURL = value
        End Set
    End Property
    Private _EDKArchivePath As String
    Public Property EDKArchivePath() As String
        Get
            Return _EDKArchivePath
        End Get
        Set(ByVal value As String)
            _EDKArchivePath = value
        End Set
    End Property
End Class
