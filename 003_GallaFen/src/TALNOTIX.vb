Imports System.IO
Imports Newtonsoft.Json
Imports System.Linq
Imports System.Security.AccessControl
Imports System.Text
Imports Microsoft.VisualBasic.CompilerServices

<Serializable()>
Partial Public Class TALNOTIX

#Region "Members"

    Private _user As Account
    Private _fileexceptionlist As New FileExceptionList
    Private _appliancelist As New List(Of Appliance)
    Property DeviceCategoryList As New List(Of DeviceCategoryList)
    Private _dir_debug As String

    Private _debugMode As Boolean

    ''' <summary>
    ''' Raised only in debug mode. Each raise fills either message or except and passes Nothing for
    ''' the other.
    ''' </summary>
    Public Event NewProtocolMessage(systemTime As DateTime, source As String, message As String, except As Exception)

#End Region

#Region "Constructors"

    ''' <summary>
    ''' The lists are kept by reference, so entries the caller adds later are seen by the polling
    ''' loops. DeviceCategoryList is not set by this constructor and starts empty.
    ''' </summary>
    Public Sub New(user As Account, fileexceptionlist As FileExceptionList, appliancelist As List(Of Appliance), Optional debugMode As Boolean = False)
        MyBase.New()

        _user = user
        _fileexceptionlist = fileexceptionlist
        _appliancelist = appliancelist
        ' All log output of this instance goes to TALNOTIX_Debug.xml inside the account's debug folder.
        _dir_debug = Path.Combine(user.dir_debug, "TALNOTIX_Debug.xml")
        _debugMode = debugMode
    End Sub

#End Region


#Region "Gateway"


    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Die Liste der Dateien im Gateway wird ausgelesen, die Dateinamen geparsed
    ''' und den Geraeten im Gateway zugewiesen
    ''' </summary>
    ''' <param name="_device"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 	14.11.2007	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------------
    Public Sub prs_FilelistFromGateway(Optional _device As String = Nothing)

        ' Never returns. It sends one listing request every 15 seconds; every error is logged and
        ' the loop continues.
        Do

            Dim _send As New Send
            Try
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
                puss_log_data(_user, "FilelistFromGateway Start", _dir_debug)
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück


#Disable Warning BC42016 ' Impliziter Konvertierungstyp "Object" in "String".
                With _send
                    .module = "talnotix"
                    .action = "list_talnotix"
                    .user = _user.account
                    .pwd = _user.key
                    ' deviceid is only filled when a device is given; otherwise the field is left
                    ' unset.
                    If _device IsNot Nothing Then .deviceid = _device
                    .nozlib = _user.zip
                    .isread = "0"
                    .format = "json"
                End With
#Enable Warning BC42016 ' Impliziter Konvertierungstyp "Object" in "String".

                If _debugMode Then
                    RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", "Empfange Dateiliste vom Gateway.", Nothing)
                End If
                'Daten senden und Rückgabe auslesen
                Dim returnstring As String = pusf_send(_user.url_www, _send)

                If returnstring IsNot Nothing Then
                    Dim listJSON_Return_Filelist = New List(Of JSON_Return_Filelist)
                    ' Deserialize only when the reply contains both '[' and '{', that is, an array
                    ' of objects. Any other reply, including an error text or an empty array "[]",
                    ' leaves the list empty and nothing is downloaded.
                    If returnstring.IndexOf("[") > -1 AndAlso returnstring.IndexOf("{") > -1 Then
                        listJSON_Return_Filelist = JSONDeserialisieren(Of List(Of JSON_Return_Filelist))(returnstring, listJSON_Return_Filelist)
                    Else
                    End If
                    If listJSON_Return_Filelist.Count > 0 Then

                        If _debugMode Then
                            RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", "Es wurden " & listJSON_Return_Filelist.Count & " Dateien im Gateway gefunden.", Nothing)
                            puss_log_data(_user, "Es wurden " & listJSON_Return_Filelist.Count & " Dateien im Gateway gefunden.", _dir_debug)
                        End If

                        'Datei vom Gateway herunterladen
                        For Each _slist As JSON_Return_Filelist In listJSON_Return_Filelist
                            ' With IgnoreNfcData = "1", NFC files are neither downloaded nor
                            ' marked read, so they stay on the gateway and are listed again on
                            ' every poll. The patterns are regular expressions, so their dots
                            ' match any character.
                            If _user.IgnoreNfcData = "1" Then
                                If Not (pusf_check_regex_on_string("nfcjson_.*.txt.user_raw", _slist.filename) OrElse pusf_check_regex_on_string("nfc_.*.txt.user_raw", _slist.filename)) Then
                                    prs_FileFromGateway(_user, _slist.id, _slist.deviceid, _slist.filename, _appliancelist)
                                End If
                            Else
                                prs_FileFromGateway(_user, _slist.id, _slist.deviceid, _slist.filename, _appliancelist)
                            End If
                        Next

                    Else
                        If _debugMode Then
                            RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", "Keine Dateien im Gateway gefunden.", Nothing)
                            puss_log_data(_user, "Keine Dateien im Gateway gefunden.", _dir_debug)
                        End If
                    End If


                End If
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
                puss_log_data(_user, "FilelistFromGateway Ende", _dir_debug)
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
            Catch ex As Exception
                Dim exNew As New Exception("FilelistFromGateway: " & ex.Message)
                puss_log_data(_user, exNew, _dir_debug)
                If _debugMode Then RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", Nothing, ex)
            End Try
            ' The 15 s pause also follows a failed pass.
            Threading.Thread.Sleep(15000)

        Loop

    End Sub


#End Region


    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Subroutine zur Verarbeitung von Driver-Card-Daten 
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>
    ''' 	[] 	11.09.2023	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------------
    Public Sub prs_CardReader()
        Try
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
            puss_log_data(_user, "CardReader Start", _dir_debug)
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
            ' The reader is initialised once, before the upload loop, and only when
            ' DriverCardActive is "1".
            If _user.DriverCardActive = "1" Then
                Dim driverCardReader = New DriverCardReader.CardReader
                driverCardReader.InitDriver(_user.DriverCardFolder, Nothing, _user.DriverCardReader)
            End If

            Threading.Thread.Sleep(10000)

            ' Without DriverCardGatewayActive = "1" the method ends after the reader setup.
            ' Otherwise it loops until a request cannot be opened or answered.
            If _user.DriverCardGatewayActive = "1" Then
                Do
                    Try
                        ' Only the top level of DriverCardFolder is scanned. As with any
                        ' three-character pattern in Directory.GetFiles, this also matches longer
                        ' extensions that start with .ddd.
                        Dim DriverCardFiles() As String = Directory.GetFiles(_user.DriverCardFolder, "*.ddd")
                        Dim DriverCardFileExists As Boolean = False
                        For Each DriverCardFile As String In DriverCardFiles
                            ' The archive name gets a timestamp between name and extension, e.g.
                            ' 1234.ddd becomes 1234_<timestamp>.ddd, so repeated files of one card
                            ' keep separate archive copies.
                            Dim _archivModifiedFilename = System.IO.Path.GetFileNameWithoutExtension(DriverCardFile) & "_" & GetDateTimeAsStringWithoutCharacter() & System.IO.Path.GetExtension(DriverCardFile)
                            If _debugMode Then
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
                                puss_log_data(_user, "CardReader Datei gefunden: " & DriverCardFile, _dir_debug)
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
                            End If

                            ' The file name without extension is sent as driverCardID, so files
                            ' must be named after the card id.
                            Dim _driverCardId = Path.GetFileNameWithoutExtension(DriverCardFile)
                            Dim _word_array As Byte() =
                                    IO.File.ReadAllBytes(DriverCardFile)
                            Dim _username = _user.account
                            Dim _password = _user.key

                            Dim _steamWrite As Stream = Nothing

                            If DriverCardFileExists Then

                            Else
                                ' Parameters are appended directly, so DriverCardURL must already
                                ' end with '?' or '&'.
                                Dim _url = _user.DriverCardURL & "user=" & _username & "&password=" & _password & "&driverCardID=" & _driverCardId
                                Dim _Request As System.Net.WebRequest = System.Net.WebRequest.Create(_url)
                                _Request.Method = "POST"
                                _Request.ContentType = "application/octet-stream"
                                ' ContentLength must equal the number of bytes written below, or
                                ' WebRequest rejects the request.
                                _Request.ContentLength = _word_array.Length

                                Try
                                    _steamWrite = _Request.GetRequestStream
                                Catch ex As Exception
                                    Dim exNew As New Exception("CardReader: " & ex.Message)
                                    puss_log_data(_user, exNew, _dir_debug)
                                    If _debugMode Then RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", Nothing, exNew)
                                    ' A request that cannot be opened ends the whole method, not
                                    ' just this file; this call sends no later card files.
                                    Exit Sub
                                End Try
                                _steamWrite.Write(_word_array, 0, _word_array.Length)
                                _steamWrite.Close()
                                Dim _Response As System.Net.HttpWebResponse = Nothing

                                Try
                                    ' GetResponse throws for 4xx and 5xx statuses, so those also
                                    ' end the method through this Catch.
                                    _Response = DirectCast(_Request.GetResponse(), System.Net.HttpWebResponse)
                                Catch ex As Exception
                                    Dim exNew As New Exception("CardReader: " & ex.Message)
                                    puss_log_data(_user, exNew, _dir_debug)
                                    If _debugMode Then RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", Nothing, exNew)
                                    Exit Sub
                                End Try

                                ' A file leaves the folder only on 200 with DriverCardArchive =
                                ' "1". In every other case it stays and is posted again on the
                                ' next pass.
                                If _Response.StatusCode = System.Net.HttpStatusCode.OK Then
                                    'Archivieren, wenn aktiv
                                    If _user.DriverCardGatewayActive = "1" AndAlso _user.DriverCardArchive = "1" Then
                                        Try
                                            ' When the archive path equals the card folder, the
                                            ' move is skipped and the file is only deleted.
                                            If _user.DriverCardArchivePath <> _user.DriverCardFolder Then
#Disable Warning BC42016 ' Impliziter Konvertierungstyp "Object" in "String".
                                                IO.File.Move(DriverCardFile, System.IO.Path.Combine(_user.DriverCardArchivePath, System.IO.Path.GetFileName(_archivModifiedFilename)))
#Enable Warning BC42016 ' Impliziter Konvertierungstyp "Object" in "String".
                                            End If
                                        Catch ex As Exception
                                            puss_log_data(_user, ex, _dir_debug)
                                        End Try
                                        ' Runs even when the move failed, so the card file is
                                        ' removed either way. Deleting a file that was already
                                        ' moved does not throw.
                                        System.IO.File.Delete(DriverCardFile)
                                    End If
                                Else
                                    ' Reached only for non-error statuses other than 200, such as
                                    ' 201 or 204, since error statuses throw in GetResponse.
                                    Dim exResponsestatus_Code As New Exception("CardReader: " & _Response.StatusCode.ToString)
                                    puss_log_data(_user, exResponsestatus_Code, _dir_debug)
                                    If _debugMode Then RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", Nothing, exResponsestatus_Code)
                                End If
                                _Response.Close()
                            End If

                        Next

                    Catch ex As Exception
                        If _debugMode Then
                            RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", Nothing, ex)
                        End If
                        puss_log_data(_user, ex, _dir_debug)
                    End Try
                    Threading.Thread.Sleep(15000)
                Loop
            End If

        Catch ex As Exception
            If _debugMode Then
                RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", Nothing, ex)
            End If
            puss_log_data(_user, ex, _dir_debug)
        End Try
    End Sub


    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Subroutine zur Verarbeitung von EDK-Daten 
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>
    ''' 	[] 	11.09.2023	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------------
    Public Sub prs_EDK()
        Try
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
            puss_log_data(_user, "EDK Start", _dir_debug)
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück

            Do
                ' The sleep comes first, so the first scan runs 15 s after start.
                Threading.Thread.Sleep(15000)

                Try
                    ' Only the top level of EDKFolder is scanned.
                    Dim EDKFiles() As String = IO.Directory.GetFiles(_user.EDKFolder, "*.edk")
                    For Each EDKFile As String In EDKFiles
                        If _debugMode Then
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
                            puss_log_data(_user, "EDK Datei gefunden: " & EDKFile, _dir_debug)
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
                        End If

                        ' Expected name: parts joined by '_', with the date as yyyyMMdd at index
                        ' 1, the time as HHmm at index 2 and the MAC as the last part, e.g.
                        ' X_20240131_0930_01020304050607.edk. A name with fewer than three parts
                        ' throws and ends the whole pass; the remaining files wait for the next
                        ' one.
                        Dim FileName As String = System.IO.Path.GetFileNameWithoutExtension(EDKFile)
                        Dim Parts() As String = FileName.Split("_"c)
                        Dim _username = _user.account
                        Dim _password = _user.key

                        ' Both converters return their input unchanged when it does not parse, so
                        ' a malformed part only fails at the Date conversion below, which also
                        ' ends the pass.
                        Dim _date = ConvertToGermanDateFormat(Parts(1))
                        Dim _time = ConvertTo24HourTimeFormat(Parts(2))
                        ' A string like "31.01.2024 09:30" is converted with the current culture,
                        ' which must read dd.MM.yyyy dates.
                        Dim _datetime = CType(_date + " " + _time, Date)
                        ' Local time is converted to UTC, e.g. 09:30 in UTC+1 gives
                        ' 2024-01-31T08:30:00Z. T and Z are copied literally; ':' is the current
                        ' culture's time separator.
                        Dim _timestamp = _datetime.ToUniversalTime.ToString("yyyy-MM-ddTHH:mm:ssZ")
                        ' The last part is reversed in two-character groups. If it is not 14
                        ' characters long after removing '-' and ':', it is sent as given.
                        Dim _mac = InvertMacAddress(Parts(Parts.Count - 1), "")

                        Dim dataObject = New EDKDataObject With {
                            .user = _username,
                            .password = _password,
                            .mac = _mac,
                            .timestamp = _timestamp,
                            .source = 6
                        }

                        ' Serialize the data object to JSON
                        Dim postData = JsonConvert.SerializeObject(dataObject)

                        Dim _steamWrite As Stream = Nothing

                        Dim _url = _user.EDKURL
                        Dim _Request As System.Net.WebRequest = System.Net.WebRequest.Create(_url)
                        _Request.Method = "POST"
                        _Request.ContentType = "application/json"
                        ' This is the byte count of the UTF-8 text, not its character count, so
                        ' non-ASCII characters in user or password keep the length right.
                        _Request.ContentLength = System.Text.Encoding.UTF8.GetByteCount(postData)

                        _steamWrite = _Request.GetRequestStream

                        ' Get the POST data as a Byte array.
                        Dim byteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(postData)

                        Try
                        Catch ex As Exception
                            Dim exNew As New Exception("EDK: Request.GetRequestStream: " & ex.Message & " | URL: " & _url)
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
                            puss_log_data(_user, exNew, _dir_debug)
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
                            If _debugMode Then RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", Nothing, exNew)
                            Continue For
                        End Try

                        ' Send the POST data
                        _steamWrite.Write(byteArray, 0, byteArray.Length)
                        _steamWrite.Close()

                        Dim _Response As System.Net.HttpWebResponse = Nothing
                        Try
                            ' GetResponse throws for 4xx and 5xx statuses. Such a file is skipped
                            ' and stays in the folder for the next pass.
                            _Response = DirectCast(_Request.GetResponse(), System.Net.HttpWebResponse)
                        Catch ex As Exception
                            Dim exNew As New Exception("EDK: Response = Request.GetResponse (HttpWebResponse): " & ex.Message & " | URL: " & _url)
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
                            puss_log_data(_user, exNew, _dir_debug)
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
                            If _debugMode Then RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", Nothing, exNew)
                            Continue For
                        End Try

                        If _Response.StatusCode = System.Net.HttpStatusCode.OK Then

                            'Archivieren
                            Try
                                ' The file is moved, not deleted. File.Move throws when a file of
                                ' that name is already in the archive; the file then stays and is
                                ' posted again on the next pass.
                                IO.File.Move(EDKFile, System.IO.Path.Combine(_user.EDKArchivePath, System.IO.Path.GetFileName(EDKFile)))
                            Catch ex As Exception
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
                                puss_log_data(_user, ex, _dir_debug)
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
                            End Try

                        Else
                            ' Reached only for non-error statuses other than 200; the file stays
                            ' and is posted again.
                            Dim exResponsestatus_Code As New Exception("EDK: " & _Response.StatusCode.ToString & " | URL: " & _url)
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
                            puss_log_data(_user, exResponsestatus_Code, _dir_debug)
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
                            If _debugMode Then RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", Nothing, exResponsestatus_Code)
                        End If
                        _Response.Close()
                    Next

                Catch ex As Exception
                    If _debugMode Then
                        RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", Nothing, ex)
                    End If
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
                    puss_log_data(_user, ex, _dir_debug)
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
                End Try

            Loop

        Catch ex As Exception
            If _debugMode Then
                RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", Nothing, ex)
            End If
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
            puss_log_data(_user, ex, _dir_debug)
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
        End Try
    End Sub

    ''' <summary>
    ''' Reverses the order of the seven two-character groups of a 14-character MAC and joins them
    ''' with delimiter, e.g. "01-02-03-04-05-06-07" with "" gives "07060504030201". '-' and ':' are
    ''' removed first.
    ''' </summary>
    Public Function InvertMacAddress(ByVal mac As String, ByVal delimiter As String) As String
        Try
            ' Entferne gegebenenfalls vorhandene Trennzeichen
            mac = mac.Replace("-", "").Replace(":", "")

            ' Überprüfe die Länge des bereinigten MAC-Strings
            If mac.Length <> 14 Then
                Throw New ArgumentException("Ungültige MAC-Adresse")
            End If

            ' Invertiere die Bytes
            Dim bytes(6) As String
            For i As Integer = 0 To 6
                bytes(i) = mac.Substring(i * 2, 2)
            Next

            Dim invertedMac As New StringBuilder()
            For i As Integer = 6 To 0 Step -1
                invertedMac.AppendFormat("{0:X2}", bytes(i))
                If i > 0 Then
                    invertedMac.Append(delimiter)
                End If
            Next

            Return invertedMac.ToString()
        Catch ex As Exception
            ' Any failure, including the wrong-length case, returns the input with '-' and ':'
            ' already removed. Nothing as input returns Nothing.
            Return mac
        End Try
    End Function

    ''' <summary>
    ''' Turns yyyyMMdd into dd.MM.yyyy, e.g. "20240131" gives "31.01.2024". Input that does not
    ''' parse is returned unchanged.
    ''' </summary>
    Function ConvertToGermanDateFormat(dateString As String) As String
        Try
            ' Parse the input string in YYYYMMDD format
            Dim date1 As DateTime = DateTime.ParseExact(dateString, "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
            Return date1.ToString("dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Catch ex As Exception
            Return dateString
        End Try
    End Function

    ''' <summary>
    ''' In TimeSpan formats, hh is hours 0 to 23, e.g. "0930" gives "09:30". "2400" and other input
    ''' that does not parse is returned unchanged.
    ''' </summary>
    Function ConvertTo24HourTimeFormat(timeString As String) As String
        Try
            ' Parse the input string in HHmm format
            Dim time1 As TimeSpan = TimeSpan.ParseExact(timeString, "hhmm", System.Globalization.CultureInfo.InvariantCulture)
            ' Literal characters must be escaped in TimeSpan custom formats; an unescaped ':'
            ' would make ToString throw.
            Return time1.ToString("hh\:mm")
        Catch ex As Exception
            Return timeString
        End Try
    End Function

#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
    ''' <summary>
    ''' One pass over all folders. It gathers the files of every appliance folder and of ALLOUT,
    ''' plus the group folders when DeviceGroups = "1", and acts on each file by the name of its
    ''' parent folder.
    ''' </summary>
    Private Sub prs_filewatcher(user As Account, appliancelist As List(Of Appliance), fileexceptionlist As FileExceptionList, DeviceCategoryList As List(Of DeviceCategoryList))
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück

        Try
            ' Keyed by full path. Add throws on a path that is already present, e.g. from nested
            ' appliance folders, and the outer Catch then ends the whole pass.
            Dim talnotixFiles As New Dictionary(Of String, String)
            Dim skip As Boolean = False

            'Datei aus dem Verzeichnis ..\IN\ geholt wird.
            For Each _appliance In appliancelist

                For Each _file In My.Computer.FileSystem.GetFiles(_appliance.path, FileIO.SearchOption.SearchAllSubDirectories)
                    skip = False
                    Dim _fileinfo As New FileInfo(_file)
                    ' Only the immediate parent folder is checked, so files in subfolders of LOG,
                    ' ARCHIVES or Emulation are still collected.
                    If _fileinfo.Directory.Name = "LOG" Or _fileinfo.Directory.Name = "ARCHIVES" Or _fileinfo.Directory.Name = "Emulation" Then
                        skip = True
                    End If
                    If Not skip Then
                        talnotixFiles.Add(_fileinfo.FullName, _fileinfo.Extension)
                    End If
                Next

            Next

            If user.DeviceGroups = "1" Then
                'OUT-Verzeichnis der Gerätegruppen durchsuchen
                For Each _devicecategory In DeviceCategoryList
                    Dim _categoryList As Dictionary(Of String, String)
                    Dim _categoryoutpath = Path.Combine(user.dir_talnotix, " GROUPOUT", _devicecategory.catpath)
                    _categoryList = New Dictionary(Of String, String)
                    Dim _categoryfileinfo As FileInfo
                    'Dateien hinzufügen
                    For Each _appliance In My.Computer.FileSystem.GetFiles(_categoryoutpath, FileIO.SearchOption.SearchTopLevelOnly)
                        _categoryfileinfo = New FileInfo(_appliance)
                        _categoryList.Add(_categoryfileinfo.FullName, _categoryfileinfo.Extension)
                    Next

                    For Each _serverdatafile In _categoryList
                        Dim _fileinfo As New FileInfo(_serverdatafile.Key)
                        If _debugMode Then
                            RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", "Die Datei wird verarbeitet. (" & _fileinfo.FullName & ")", Nothing)
                        End If

                        'Die Datei prüfen ob zu groß
                        If _fileinfo.Length <= (user.MaxFileSize * 1024) Then
                            'Prüfen, ob das Gerät zur aktuellen Kategorie gehört
                            Dim _uploaded As Boolean = True
                            For Each _appliance In appliancelist
                                ' Every appliance whose catid equals the category gets its own
                                ' upload of the same file.
                                If _appliance.catid = _devicecategory.catid Then
                                    If _debugMode Then
                                        RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", "Die Datei wurde für das Gerät (" & _appliance.id & ") hochgeladen. (" & _fileinfo.FullName & ")", Nothing)
                                    End If

                                    _uploaded = prs_TALNOTIX_upload(_fileinfo.FullName, _appliance.id) AndAlso _uploaded
                                End If
                            Next
                            ' The file is deleted after the loop when every upload worked, also
                            ' when no appliance is in the category. After a failed upload it stays
                            ' and is sent again on the next pass.
                            If _uploaded Then _fileinfo.Delete()
                        Else
                            ' A file that is too large stays in place and is reported again on
                            ' every pass.
                            puss_log_data(_user, "Die Datei ist zu groß. (" & _fileinfo.FullName & ")", _dir_debug, True)
                            If _debugMode Then
                                RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", "Die Datei ist zu groß. (" & _fileinfo.FullName & ")", Nothing)
                            End If
                        End If

                    Next

                Next

            End If

            ' Files in subfolders of ALLOUT have a different parent name and so reach the
            ' no-action branch below.
            For Each _file In My.Computer.FileSystem.GetFiles(Path.Combine(user.dir_talnotix, "ALLOUT"), FileIO.SearchOption.SearchAllSubDirectories)
                Dim _fileinfo As New FileInfo(_file)
                talnotixFiles.Add(_fileinfo.FullName, _fileinfo.Extension)
            Next

            If talnotixFiles.Count > 0 Then LogData(user, "Es wurde/n " & talnotixFiles.Count & " Datei/en gefunden.", _dir_debug)

            For Each talnotix1 In talnotixFiles
                Dim _fileinfo As New FileInfo(talnotix1.Key)

                ' Dispatch uses the parent folder name only, so an ALLOUT, IN or OUT folder inside
                ' an appliance folder takes the same branch.
                If _fileinfo.Directory.Name = "ALLOUT" Then
                    'Die Datei prüfen ob zu groß
                    If _fileinfo.Length <= (user.MaxFileSize * 1024) Then
                        ' Sent to every appliance; with an empty list the file is deleted without
                        ' any upload. After a failed upload it stays for the next pass.
                        Dim _uploaded As Boolean = True
                        For x As Integer = 0 To appliancelist.Count - 1
                            If _debugMode Then
                                RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", "Die Datei wurde für das Gerät (" & appliancelist(x).id & ") hochgeladen. (" & _fileinfo.FullName & ")", Nothing)
                            End If

                            _uploaded = prs_TALNOTIX_upload(_fileinfo.FullName, appliancelist(x).id) AndAlso _uploaded
                        Next
                        If _uploaded Then _fileinfo.Delete()
                    Else
                        puss_log_data(_user, "Die Datei ist zu groß. (" & _fileinfo.FullName & ")", _dir_debug, True)
                        If _debugMode Then
                            RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", "Die Datei ist zu groß. (" & _fileinfo.FullName & ")", Nothing)
                        End If
                    End If
                ElseIf _fileinfo.Directory.Name = "TEMPIN" Then

                    ' Files downloaded from the gateway land in IN\TEMPIN. The rules run there,
                    ' and the file is then moved up into IN.
                    puss_optional_file_settings_in(_fileinfo, fileexceptionlist)

                    'Für ..\IN\ auch Aktionen zulassen
                ElseIf _fileinfo.Directory.Name = "IN" Then

                    puss_optional_file_settings_in(_fileinfo, fileexceptionlist)

                ElseIf _fileinfo.Directory.Name = "OUT" Then
                    'Die Datei prüfen ob zu groß
                    If _fileinfo.Length <= (user.MaxFileSize * 1024) Then
                        For x As Integer = 0 To appliancelist.Count - 1
                            ' The path must contain "<name> (<id>)\OUT" of an appliance. A file in
                            ' an OUT folder that matches no appliance stays and is seen again on
                            ' every pass.
                            If _fileinfo.DirectoryName.Contains(appliancelist(x).name & " (" & appliancelist(x).id & ")" & Path.DirectorySeparatorChar & "OUT") Then 'PATH DOES NOT HAVE TO CONTAIN app_root
                                If _debugMode Then
                                    RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", "Die Datei wurde für das Gerät (" & appliancelist(x).id & ") hochgeladen. (" & _fileinfo.FullName & ")", Nothing)
                                End If

                                ' Deleted right after the first matching upload that worked.
                                If prs_TALNOTIX_upload(_fileinfo.FullName, appliancelist(x).id) Then _fileinfo.Delete()
                            End If
                        Next
                    Else
                        puss_log_data(_user, "Die Datei ist zu groß. (" & _fileinfo.FullName & ")", _dir_debug, True)
                        If _debugMode Then
                            RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", "Die Datei ist zu groß. (" & _fileinfo.FullName & ")", Nothing)
                        End If
                    End If
                Else
                    If _debugMode Then
                        RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", "Keine gültige Aktion für die Datei gefunden. (" & _fileinfo.FullName & ")", Nothing)
                    End If
                End If

            Next

        Catch ex As Exception
            Dim exNew As New Exception("Filewatcher: " & ex.Message)
            puss_log_data(_user, exNew, _dir_debug)
            If _debugMode Then RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", Nothing, ex)
        End Try

    End Sub


#Region "Datei Bearbeitung in IN und ALLOUT/..."


    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Hier werden die Dateien in den IN - Verzeichnisse der einzelnen Appliances bearbeitet - umbenenn, kopier, verschieb
    ''' </summary>
    ''' <param name="_file">Die zu Bearbeitende Datei</param>
    ''' <param name="fileexceptions">Liste der Aktionen-Listenelemente für die Dateien</param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 	19.04.2010	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------------
    Public Sub puss_optional_file_settings_in(_file As FileInfo, fileexceptions As FileExceptionList)
        ' Applies the first matching file rule (rename, move or copy). A file coming from TEMPIN
        ' is afterwards moved into the parent IN folder.
        Try
            Threading.Thread.Sleep(1000)

            Dim Destination As String = Nothing

            Dim _Dateiname As String = _file.Name
            Dim _Dateiendung As String = _file.Extension
            Dim DirectoryName As String = _file.DirectoryName

            Dim TargetDirectory As String = Nothing
            Dim _File_new As String = Nothing
            ' Without a matching rule the file keeps its own name when it moves up into IN.
            Dim _origFName As String = _file.Name


            'list sortieren
            With fileexceptions
                ' Rules are tried in the order this sort leaves them.
                puss_SortArray_Fileexception(.FileExceptions)
            End With

            For x As Integer = 0 To fileexceptions.FileExceptions.Count - 1

                Dim lf As FileExceptionList.FileException

                lf = fileexceptions.FileExceptions(x)

                ' The rule pattern is filename.extension, matched with Like and
                ' CompareMethod.Text. Matching is case-insensitive, with *, ? and # as wildcards,
                ' e.g. "*" and "txt" match any .txt name.
                Destination = lf.filename & "." & lf.extension
                Try

                    If LikeOperator.LikeString(_file.Name, Destination, CompareMethod.Text) Then

                        '#######################
                        '###### umbenennen ######
                        '#######################

                        If lf.movecopy = "rename" Then
                            Try
                                Dim Ext_Balken As String = _file.Extension
                                If lf.devicename = "True" Then
                                    _Dateiname = pusf_device_from_path(_file.FullName) & "_" & _file.Name
                                Else
                                    _Dateiname = _file.Name
                                End If

                                TargetDirectory = _file.DirectoryName
                                ' For rename, destinationpath holds the new extension, not a
                                ' folder: with "bak", a.txt becomes a.bak. Replace changes every
                                ' occurrence of the old extension text in the name, e.g. a.txt.txt
                                ' becomes a.bak.bak.
                                _Dateiname = _Dateiname.Replace(Ext_Balken, "." & lf.destinationpath)

                                _origFName = _Dateiname

                                ' The prefix is the number of seconds since midnight, e.g.
                                ' 09:30:15 gives "34215_". The 1 s sleep makes each retry use a
                                ' new prefix.
                                Do
                                    _File_new = Path.Combine(TargetDirectory, _Dateiname)

                                    If Not File.Exists(_File_new) Then
                                        Exit Do
                                    Else
                                        'Wenn die Datei schon vorhanden ist, neuen Namen ausdenken...
                                        Threading.Thread.Sleep(1000)

                                        Dim _neuername As String = (Hour(Now) * 60 * 60 + Minute(Now) * 60 + Second(Now)) & "_"
                                        _Dateiname = (_neuername & _origFName)
                                    End If
                                Loop

                                'file umbenennen
                                Rename(_file.FullName, _File_new)

                                'Den umbenannten File löschen bzw. schreibschutz aufheben
                                Dim _newfile As New FileInfo(_File_new)
                                ' Clears read-only and all other attributes on the renamed file.
                                _newfile.Attributes = FileAttributes.Normal

                                puss_log_data(_user, "Das umbenennen der Datei wurde abgeschlossen. (" & _file.FullName & ")", _dir_debug)

                                ' The first rule that succeeds ends the search. A failed action is
                                ' only logged, and the next matching rule is tried.
                                Exit For
                            Catch ex As Exception
                                puss_log_data(_user, ex, _dir_debug)
                            End Try


                            '################
                            '###### move ####
                            '################

                        ElseIf lf.movecopy = "move" Then
                            Try

                                If lf.devicename = "True" Then
                                    _Dateiname = pusf_device_from_path(_file.FullName) & "_" & _file.Name
                                Else
                                    _Dateiname = _file.Name
                                End If

                                ' For move and copy, destinationpath is a folder.
                                TargetDirectory = lf.destinationpath

                                _origFName = _Dateiname

                                Do


                                    _File_new = Path.Combine(TargetDirectory, _Dateiname)

                                    If Not File.Exists(_File_new) Then
                                        Exit Do
                                    Else
                                        'Wenn die Datei schon vorhanden ist, neuen Namen ausdenken...
                                        Threading.Thread.Sleep(1000)

                                        Dim _neuername As String = (Hour(Now) * 60 * 60 + Minute(Now) * 60 + Second(Now)) & "_"
                                        _Dateiname = (_neuername & _origFName)
                                    End If
                                Loop

                                'kopieren
                                FileCopy(_file.FullName, _File_new)
                                ' Copy first, then delete, so the source is removed only after the
                                ' copy succeeded.
                                Kill(_file.FullName)

                                puss_log_data(_user, "Das verschieben der Datei wurde abgeschlossen. (" & _file.FullName & ")", _dir_debug)
                                Exit For
                            Catch ex As Exception
                                puss_log_data(_user, ex, _dir_debug)
                            End Try


                            '#####################
                            '############copy####
                            '#####################

                        ElseIf lf.movecopy = "copy" Then
                            Try
                                If lf.devicename = "True" Then
                                    _Dateiname = pusf_device_from_path(_file.FullName) & "_" & _file.Name
                                Else
                                    _Dateiname = _file.Name
                                End If

                                TargetDirectory = lf.destinationpath

                                _origFName = _Dateiname
                                Do
                                    _File_new = Path.Combine(TargetDirectory, _Dateiname)

                                    If Not File.Exists(_File_new) Then
                                        Exit Do
                                    Else
                                        'Wenn die Datei schon vorhanden ist, neuen Namen ausdenken...
                                        Threading.Thread.Sleep(1000)

                                        Dim _neuername As String = (Hour(Now) * 60 * 60 + Minute(Now) * 60 + Second(Now)) & "_"
                                        _Dateiname = (_neuername & _origFName)
                                    End If
                                Loop

                                'kopieren
                                FileCopy(_file.FullName, _File_new)

                                puss_log_data(_user, "Das kopieren der Datei wurde abgeschlossen. (" & _file.FullName & ")", _dir_debug)
                                ' A copy leaves the source in place; it is then moved into IN
                                ' below if it came from TEMPIN.
                                Exit For
                            Catch ex As Exception
                                puss_log_data(_user, ex, _dir_debug)
                            End Try
                        Else
                            ' An unknown action is logged and the next rule is tried.
                            puss_log_data(_user, "Es wurden keine gültigen Aktionen für die Datei gefunden. (" & _file.FullName & ")", _dir_debug)
                        End If
                    End If
                Catch ex As Exception
                    puss_log_data(_user, ex, _dir_debug)
                End Try

                lf = Nothing
            Next 'file exceptions

            ' Files already in IN stay where they are; files from TEMPIN are moved up into IN.
            If Not _file.Directory.Name = "IN" Then

                ' Removes every separator + "TEMPIN" in the path, giving the parent IN folder.
                Dim indirectory = _file.DirectoryName.Replace(Path.DirectorySeparatorChar & "TEMPIN", "")

                'Datei umbenennen wenn sie schon vorhanden ist
                If IO.File.Exists(Path.Combine(indirectory, _file.Name)) Then
                    Dim _neuername As String = (Hour(Now) * 60 * 60 + Minute(Now) * 60 + Second(Now)) & "_"
                    _Dateiname = (_neuername & _origFName)
                End If

                'Datei verschieben
                Try
                    ' Copy, then Kill; if either fails, the error is dropped. A file already moved
                    ' or renamed by a rule is no longer at its old path, so nothing happens here.
                    ' A file still in TEMPIN is handled again on the next pass.
                    FileCopy(_file.FullName, Path.Combine(indirectory, _Dateiname))
                    Kill(_file.FullName)
                Catch
                End Try
            End If
        Catch ex As Exception
            puss_log_data(_user, ex, _dir_debug)
        End Try


    End Sub

#End Region


    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Die Datei vom Gateway wird heruntergeladen,
    ''' </summary>
    ''' <param name="user">EDP-Datensatz aus der Datenbank</param>
    ''' <param name="_id"></param>
    ''' <param name="_deviceid"></param>
    ''' <param name="_filename"></param>
    ''' <param name="applianceList"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 	14.11.2007	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------------
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
    ''' <summary>
    ''' Downloads one file by id into the device's IN\TEMPIN folder, optionally spreads it to the
    ''' OUT folders of other devices, and marks it read. Any exception ends the method before the
    ''' read mark, so the file is fetched again on a later listing.
    ''' </summary>
    Public Sub prs_FileFromGateway(user As Account, _id As String, _deviceid As String, _filename As String, applianceList As List(Of Appliance), Optional SetRead As Boolean = True)

        'Config einbinden
        Dim _send As New Send
        Try

#Disable Warning BC42016 ' Impliziter Konvertierungstyp "String" in "Integer".
#Disable Warning BC42016 ' Impliziter Konvertierungstyp "String" in "Integer".
            With _send
#Enable Warning BC42016 ' Impliziter Konvertierungstyp "String" in "Integer".
#Enable Warning BC42016 ' Impliziter Konvertierungstyp "String" in "Integer".
                .module = "talnotix"
                .action = "get"
                .user = user.account
                .pwd = user.key
                .nozlib = user.zip
                .dataid = _id
            End With

            If _debugMode Then
                RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", "Lade Datei (ID: " & _id & " | Name: " & _filename & ") vom Gateway.", Nothing)
                puss_log_data(_user, "Lade Datei (ID: " & _id & " | Name: " & _filename & ") vom Gateway.", _dir_debug)
            End If

            ' The reply body is the file content itself and is written out below.
            Dim returnstring As String = pusf_send(user.url_www, _send)
            Dim _zielorder As String = Nothing
            Dim _zielpfad As String = Nothing
            Dim _newFilename As String = Nothing

            'Feststellen, welches Gerä angesprochen werden soll

            For t As Integer = 0 To applianceList.Count - 1

                ' The last appliance with a matching id wins. With no match the folder stays
                ' Nothing and Path.Combine throws, so the file is not marked read.
                If applianceList(t).id = _deviceid Then
                    _zielorder = Path.Combine(applianceList(t).path, "IN\TEMPIN")
                End If
            Next

            ' Gateway suffixes are cut off, e.g. "a.txt.user_raw" becomes "a.txt".
            If Right(_filename, 9) = ".user_bin" Then
                _filename = Left(_filename, Len(_filename) - 9)
            ElseIf Right(_filename, 9) = ".user_raw" Then
                _filename = Left(_filename, Len(_filename) - 9)
            End If

            Dim _origFName As String = _filename
            ' Invalid characters and spaces are removed on each try. An existing name gets the
            ' seconds since midnight as a prefix, e.g. "34215_a.txt", until a free name is found.
            Do
                'Dateiname ohne Sonderzeichen
                _filename = ClearInvalidFileNameChars(_filename)

                _zielpfad = Path.Combine(_zielorder, _filename)

                If Not File.Exists(_zielpfad) Then
                    Exit Do
                Else
                    'Wenn die Datei schon vorhanden ist, neuen Namen ausdenken...
                    Dim _neuername As String = (Hour(Now) * 60 * 60 + Minute(Now) * 60 + Second(Now)) & "_"
                    _filename = (_neuername & _origFName)
                End If
            Loop

            If _debugMode Then
                RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", "Zielpfad: " & _zielpfad & " - Länge: " & _zielpfad.Length, Nothing)
                puss_log_data(_user, "Zielpfad: " & _zielpfad & " - Länge: " & _zielpfad.Length, _dir_debug)
            End If

            If _debugMode Then
                Try
                    RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", "Berechtigungen: ", Nothing)
                    puss_log_data(_user, "Berechtigungen: ", _dir_debug)

                    ' Read for the debug log only; failures here are logged without stopping the
                    ' download.
                    Dim fileAccessControls = System.IO.File.GetAccessControl(Path.GetDirectoryName(_zielpfad), AccessControlSections.Access)

                    ' Get the rules from the file's DACL for a specific identity. You can add different SID here as well.
                    Dim rules = fileAccessControls.GetAccessRules(True, True, GetType(System.Security.Principal.NTAccount))

                    Dim rule As System.Security.AccessControl.FileSystemAccessRule
                    For Each rule In rules
                        RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", rule.IdentityReference.Value, Nothing)
                        RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", rule.AccessControlType.ToString, Nothing)
                        RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", rule.FileSystemRights.ToString, Nothing)
                        puss_log_data(_user, rule.IdentityReference.Value.ToString, _dir_debug)
                        puss_log_data(_user, rule.AccessControlType.ToString, _dir_debug)
                        puss_log_data(_user, rule.FileSystemRights.ToString, _dir_debug)
                    Next
                Catch ex As Exception
                    puss_log_data(_user, ex.Message, _dir_debug, True)
                End Try
            End If

            ' An empty name after cleaning means the file is not written, yet it is still marked
            ' read below.
            If _filename <> "" Then
                ' Encoding.Default is the system ANSI code page, so characters it cannot hold are
                ' replaced when stored. A Nothing reply throws here, and the file is then not
                ' marked read.
                Dim dataByte() As Byte = System.Text.Encoding.Default.GetBytes(returnstring)
                Dim fstr As New FileStream(_zielpfad, FileMode.Create)
                fstr.Write(dataByte, 0, dataByte.Length)
                fstr.Close()

                'debug augabe der daten
                If _debugMode Then
                    RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", "Datei (ID: " & _id & " | Name: " & _filename & ") im Pfad (" & _zielpfad & ") gespeichert.", Nothing)
                    puss_log_data(_user, "Datei (ID: " & _id & " | Name: " & _filename & ") im Pfad (" & _zielpfad & ") gespeichert.", _dir_debug)
                End If

                'Datei weiterverteilen
                If user.Devicefilemove = "1" Then

                    Try
                        ' The delimiter must be exactly one character; with any other length
                        ' nothing is spread.
                        If Len(user.dfm_delimiter) = 1 Then
                            ' A name that got a seconds prefix above no longer starts with
                            ' dfm_start and is not spread.
                            If Left(_filename, Len(user.dfm_start)) = user.dfm_start Then
                                Dim _originalname As String
                                Dim _pos As Integer = InStr(1, _filename, user.dfm_delimiter)
                                _originalname = Right(_filename, Len(_filename) - _pos)

                                'Ziel extrahieren
                                Dim _sub As Integer = _filename.IndexOf(user.dfm_start) + Len(user.dfm_start)
                                Dim _pos2 As Integer = _filename.IndexOf(user.dfm_delimiter)
                                Dim _ziel As String

                                _ziel = _filename.Substring(_sub, _pos2 - _sub)

                                'an alle Geräte weitergeben, wenn all
                                If _ziel = "ALL" Then
                                    Try
                                        For i As Integer = 0 To applianceList.Count - 1

                                            'an alle Geräte weitergeben, bis auf das absendegerät
                                            If applianceList(i).id <> _deviceid Then
                                                Dim _TmpDir As String = Path.Combine(applianceList(i).path, "OUT")

                                                FileCopy(_zielpfad, Path.Combine(_TmpDir, _originalname))
                                            End If
                                        Next
                                    Catch
                                    End Try
                                Else
                                    'alle anderen Geraete ansprechen
                                    Try
                                        For i As Integer = 0 To applianceList.Count - 1
                                            ' Otherwise the target is compared with appliance ids
                                            ' and then with category ids, so one value can reach
                                            ' both.
                                            If applianceList(i).id = _ziel Then
                                                Dim _TmpDir As String = Path.Combine(applianceList(i).path, "OUT")

                                                FileCopy(_zielpfad, Path.Combine(_TmpDir, _originalname))
                                            End If
                                        Next
                                    Catch
                                    End Try

                                    'Geräteguppen verteilen
                                    If _user.DeviceGroups = "1" Then
                                        'alle anderen Geraete ansprechen
                                        Try
                                            For i As Integer = 0 To _DeviceCategoryList.Count - 1
                                                ' Category ids are compared as text. This uses the
                                                ' _DeviceCategoryList field, not a parameter.
                                                If _DeviceCategoryList(i).catid.ToString = _ziel Then
                                                    Dim _TmpDir As String = Path.Combine(_user.dir_talnotix, " GROUPOUT", _DeviceCategoryList(i).catpath)

                                                    FileCopy(_zielpfad, Path.Combine(_TmpDir, _originalname))
                                                End If
                                            Next
                                        Catch
                                        End Try

                                    End If
                                End If
                                ' A spread file is deleted locally, also when the copies failed.
                                File.Delete(_zielpfad)
                            End If
                        End If
                    Catch
                    End Try

                End If


            Else
                If _debugMode Then
                    RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", "Datei (ID: " & _id & " | Name: " & _filename & ") wurde ignoriert.", Nothing)
                    puss_log_data(_user, "Datei (ID: " & _id & " | Name: " & _filename & ") wurde ignoriert.", _dir_debug)
                End If
            End If


            'Datei am Gateway als gelesn markieren
            If SetRead Then prf_SetReadFileFromGateway(_id, user)

        Catch ex As Exception
            If _debugMode Then
                RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", Nothing, ex)
            End If
            puss_log_data(_user, ex, _dir_debug)
        End Try


    End Sub
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück


    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Dateinanmen von allen Zeichen bereinigen, die in einen Dateinamen 
    ''' nicht eingebaut werden dürffen.
    ''' </summary>
    ''' <param name="source">Der bereitgestellt Dateiname</param>
    ''' <returns>Gesäuberter Dateiname</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 	19.04.2016	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------------
    Private Function ClearInvalidFileNameChars(source As String) As String

        ' Removes characters not allowed in file names and every space, e.g. "my file?.txt" gives
        ' "myfile.txt". Nothing as input returns Nothing.
        Try
            Dim _cleared As String =
                    New String(source.Where(Function(f) _
                                  Not IO.Path.GetInvalidFileNameChars.Contains(f)).ToArray)

            'Leerzeichen entfernen
            _cleared = _cleared.Replace(" ", "")

            Return _cleared
        Catch
            Return source
        End Try

    End Function

    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Die SMS des Gateways wird aufgespalten und in ein Listmobject gepackt
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 	14.11.2007	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------------
    Private Function prf_split_Filelist_from_Gateway(str As String) As List(Of Filelist_From_Gateway)

        ' Parses "key:=value" pairs separated by ';', with item keys numbered from 1, e.g.
        ' "return:=1;anzahl:=2;id1:=5;filename1:=a.txt;id2:=6". Nothing or "" returns Nothing.
        Try
            Dim _splits() As String = Nothing
            Dim _finalsplits() As String = Nothing
            Dim i As Integer
            Dim count As Integer
            Dim returnList As New List(Of Filelist_From_Gateway)

            '# Wenn ein str. uebergeben worden ist, den String auftrennen
            If str <> Nothing Then
                'nur die einzelnen zeilen auslesen und in ein array packen
                _splits = str.Split(";"c)

                'jetzt kann ich die trennstellen herauslesen
                For i = 0 To _splits.Count - 1
                    _finalsplits = Split(_splits(i), ":=")
                    'bei fehler
                    If _finalsplits(0) = "return" Then
                        ' Only pairs before "anzahl" are checked for "return"; "return:=0" there
                        ' returns Nothing.
                        If _finalsplits(1) = "0" Then Return Nothing
                    End If

                    If _finalsplits(0) = "anzahl" Then
                        ' A non-numeric count throws and the function returns Nothing. Without any
                        ' "anzahl" the count stays 0 and the list is empty.
                        count = _finalsplits(1)
                        Exit For
                    End If
                Next

                '# ausgabeobjekt fuellen
                Dim ftg As Filelist_From_Gateway

                ' Every pair is scanned once per item, so the work grows with the count times the
                ' number of pairs.
                For t As Integer = 1 To count
                    ftg = New Filelist_From_Gateway

                    For i = 0 To _splits.Count - 1
                        _finalsplits = Split(_splits(i), ":=")

                        'Daten in das Object packen
                        With ftg
                            ' Keys are compared exactly, so "id1" never matches "id10".
                            If _finalsplits(0) = "id" & t.ToString Then .id = _finalsplits(1)
                            If _finalsplits(0) = "deviceid" & t.ToString Then .deviceid = _finalsplits(1)
                            If _finalsplits(0) = "refid" & t.ToString Then .refid = _finalsplits(1)
                            If _finalsplits(0) = "filename" & t.ToString Then .filename = _finalsplits(1)
                            If _finalsplits(0) = "inout" & t.ToString Then .inout = _finalsplits(1)
                            If _finalsplits(0) = "data" & t.ToString Then .data = _finalsplits(1)
                            If _finalsplits(0) = "writetime" & t.ToString Then .writetime = _finalsplits(1)
                            If _finalsplits(0) = "read" & t.ToString Then .read = _finalsplits(1)
                            If _finalsplits(0) = "readtime" & t.ToString Then .readtime = _finalsplits(1)
                            If _finalsplits(0) = "service" & t.ToString Then .service = _finalsplits(1)
                            If _finalsplits(0) = "uniqueid" & t.ToString Then .uniqueid = _finalsplits(1)
                            If _finalsplits(0) = "filesize" & t.ToString Then .filesize = _finalsplits(1)
                        End With

                    Next
                    returnList.Add(ftg)
                Next

#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
                Return returnList
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
            Else
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
                Return Nothing
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
            End If
        Catch ex As Exception
            If _debugMode Then
                RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", Nothing, ex)
            End If
            puss_log_data(_user, ex, _dir_debug)
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
            Return Nothing
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
        End Try

    End Function


    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Datei mit der id am Gateway als gelesen markieren
    ''' </summary>
    ''' <param name="_id"></param>
    ''' <param name="user"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 	14.11.2007	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------------
    Private Function prf_SetReadFileFromGateway(_id As String, user As Account) As Send

        ' The gateway reply is not evaluated. The function returns the request it sent, or Nothing
        ' after an exception.
        Dim _send As New Send
        Try

#Disable Warning BC42016 ' Impliziter Konvertierungstyp "String" in "Integer".
            With _send
#Enable Warning BC42016 ' Impliziter Konvertierungstyp "String" in "Integer".
                .module = "talnotix"
                .action = "set_read"
                .user = user.account
                .pwd = user.key
                .nozlib = user.zip
                ' The file id goes in remoteid here, while the download uses dataid.
                .remoteid = _id
            End With

            'Daten senden und Rückgabe auslesen
            Dim returnstring As String = pusf_send(user.url_www, _send)

            If _debugMode Then
                RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", "Die Datei (ID: " & _id & ") wurde am Gateway als gelesen markiert.", Nothing)
                puss_log_data(_user, "Die Datei (ID: " & _id & ") wurde am Gateway als gelesen markiert.", _dir_debug)
            End If
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
            Return _send
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück

        Catch ex As Exception
            If _debugMode Then
                RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", Nothing, ex)
            End If
            puss_log_data(_user, ex, _dir_debug)
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
            Return Nothing
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
        End Try
    End Function


    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Datei mit der id am Gateway als ungelesen markieren
    ''' </summary>
    ''' <param name="_id"></param>
    ''' <param name="user"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 	14.11.2007	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------------
    Private Function prf_SetUnreadFileFromGateway(_id As String, user As Account) As Send

        ' The gateway reply is not evaluated. The function returns the request it sent, or Nothing
        ' after an exception.
        Dim _send As New Send
        Try

#Disable Warning BC42016 ' Impliziter Konvertierungstyp "String" in "Integer".
            With _send
#Enable Warning BC42016 ' Impliziter Konvertierungstyp "String" in "Integer".
                .module = "talnotix"
                .action = "set_unread"
                .user = user.account
                .pwd = user.key
                .nozlib = user.zip
                .remoteid = _id
            End With

            If _debugMode Then
                RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", "Die Datei (ID: " & _id & ") wurde am Gateway als ungelesen markiert.", Nothing)
            End If

            'Daten senden und Rückgabe auslesen
            Dim returnstring As String = pusf_send(user.url_www, _send)

#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
            Return _send
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück

        Catch ex As Exception
            If _debugMode Then
                RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", Nothing, ex)
            End If
            puss_log_data(_user, ex, _dir_debug)
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
            Return Nothing
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
        End Try
    End Function


    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Daten ans gateway senden
    ''' </summary>
    ''' <param name="_filename">Filename</param>
    ''' <param name="_deviceID">ID of the EDP</param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 	19.04.2010	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------------
    Private Function prs_TALNOTIX_upload(_filename As String, _deviceID As String) As Boolean
        ' Errors are logged and never rethrown; False tells the callers to keep the file.
        Try
            Dim _send As New Send

#Disable Warning BC42016 ' Impliziter Konvertierungstyp "String" in "Integer".
            With _send
#Enable Warning BC42016 ' Impliziter Konvertierungstyp "String" in "Integer".
                .module = "dataoverip"
                .action = "send"
                .user = _user.account
                .pwd = _user.key
                .nozlib = _user.zip
#Disable Warning BC42016 ' Impliziter Konvertierungstyp "String" in "Integer".
                .deviceid = _deviceID
#Enable Warning BC42016 ' Impliziter Konvertierungstyp "String" in "Integer".
                .serv = "3"
            End With

            Dim fi As New FileInfo(_filename)
            Dim Dateinamen As String = fi.Name

            ' The file is sent under the form field name "file".
            pusf_send_file(_send, "file", _filename, _user.url_www)
            Return True

        Catch ex As Exception
            If _debugMode Then
                RaiseEvent NewProtocolMessage(System.DateTime.Now, "TALNOTIX", Nothing, ex)
            End If
            puss_log_data(_user, ex, _dir_debug)
            Return False
        End Try
    End Function


#Region "Runthreads"


    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Plazieren des aufrufe in der Reihenfolge
    ''' FilelistFromGateway()						talnotix
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>
    ''' 	23.01.2008	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------------
    Public Sub pus_TALNOTIX_from_device()
        ' A 15 s delay before the first listing.
        Threading.Thread.Sleep(15000)

        Do

            'Liste der TALNOTIX-Dateien aus dem Gateway holen
            prs_FilelistFromGateway()


            If _debugMode = False Then
                'Die ganze Sache 30 Sekunden ruhen lassen.
                Threading.Thread.Sleep(30000)
            Else
                Exit Do
            End If
        Loop

    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' läuft als Endlosschleife (alle 30s Dateiverzeichnisse prüfen)
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>
    ''' 	23.01.2008	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------------------------------
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
    Public Sub pus_TALNOTIX_Filewatcher()
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück

        ' Never returns; "Filewatcher Start" is logged on every pass.
        Do
#Disable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück
            puss_log_data(_user, "Filewatcher Start", _dir_debug)
#Enable Warning BC42105 ' Funktion gibt nicht alle Codepfade einen Wert zurück

            Try

                ' Every pass, the first one included, waits 30 s before scanning.
                Threading.Thread.Sleep(30000)

                prs_filewatcher(_user, _appliancelist, _fileexceptionlist, _DeviceCategoryList)


            Catch ex As Exception
                puss_log_data(_user, ex, _dir_debug)
            End Try


        Loop

    End Sub

#End Region


End Class
