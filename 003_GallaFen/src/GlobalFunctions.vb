' Shared helpers for a service that exchanges files, messages, jobs, positions and vehicle data
' with a remote web API and mirrors them into local folders for emulation modules. Most API calls
' fill a Send object's module, action, user, pwd and nozlib and hand it to pusf_send. That call
' flattens the public fields into a dictionary and posts it form-encoded through prsf_GetData, and
' the caller then parses the reply either as "key:=value;" pairs or as JSON. Configuration lists
' live as XML files under the account's dir_config; they are read with
' pusf_default_Deserialisieren or created empty with pusf_default_Serialisieren. puss_load_user
' has to fill the account first, because its URLs, credentials, zip flag and folders feed most
' other methods. Logging runs through the puss_log_data overloads, gated by the account's debug
' flag or the emulation's active_log_bool.
Imports System.Net
Imports System.IO
Imports System.Xml
Imports System.Runtime.Serialization.Json
Imports Newtonsoft.Json.Linq
Imports zlib
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization
Imports System.Web.Script.Serialization
Imports System.Security.Cryptography
''' <summary>
''' Every member is Shared and the class declares no fields, so the helpers keep no state of their
''' own. What they share is the Account and Emulation objects passed in, plus the process-wide
''' ServicePointManager settings that prsf_GetData changes on each call.
''' </summary>
Public Class GlobalFunctions
    ''' <summary>
    ''' Selects the layout for the two coordinate converters. The From converter has branches only
    ''' for 1, 2 and 3, and the To converter for 1 to 4 plus a raw 0. Any other value, 99 included,
    ''' falls through every branch and returns a Send whose lat and lon were never set.
    ''' </summary>
    Public Enum CoordinateFormat
        Dezimalgrad = 1
        GradDezimalminuten = 2
        GradMinutenSekunden = 3
        GradMinutenSekunden2 = 4
        TaltaBex = 99
    End Enum

    ''' <summary>
    ''' Picks which parts GetDateTimeLongAsStringWithoutCharacter emits: DateTime gives date, "_"
    ''' and time, while OnlyDate and OnlyTime give just their own part.
    ''' </summary>
    Public Enum DateOrTime
        DateTime = 0
        OnlyDate = 1
        OnlyTime = 2
    End Enum

    ''' <summary>
    ''' Issues a plain GET on url and returns the whole response body, read by a StreamReader with
    ''' its default UTF-8 decoding. Every failure becomes Nothing rather than an exception,
    ''' including the WebException that GetResponse raises for an HTTP error status, so callers must
    ''' test the result for Nothing.
    ''' </summary>
    Public Shared Function getLoginresponce(ByVal email As String, ByVal password As String, ByVal url As String) As String
        Try
            Dim sURL As String
            sURL = url
            Dim wrGETURL As HttpWebRequest
            wrGETURL = WebRequest.Create(sURL)
            wrGETURL.Method = "GET"
            wrGETURL.ContentType = "application/json; charset=utf-8"
            Dim objResponse As HttpWebResponse = wrGETURL.GetResponse()
            Dim objStream As Stream = objResponse.GetResponseStream()
            Dim objReader As StreamReader = New StreamReader(objStream)
            Dim sLine As String = objReader.ReadToEnd
            Dim responce = sLine
            objReader.Close()
            objResponse.Close()
            Return responce
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads received messages over GET and maps them to Result objects. The reply must be a JSON
    ''' array whose element 1 is an array of rows, each row itself an array in a fixed column order.
    ''' A transport or top-level parse failure returns Nothing. A failing row is logged through the
    ''' Emulation overload of puss_log_data into dir_debug and skipped, so the list can be shorter
    ''' than the row count.
    ''' </summary>
    Public Shared Function ReceivedMessagesGet(ByVal _Account As Account, ByVal _Send As TaltaBex_API.MessagesDataoverip.ReceivedMessages.Send, ByRef cls_emu As Emulation, ByRef dir_debug As String) As List(Of TaltaBex_API.MessagesDataoverip.ReceivedMessages.Result)
        Try
            ' url_received is used as a bare prefix and must already end in "?" or "&", because
            ' "user=" is appended to it directly.
            Dim url = String.Format(_Account.url_received & "user={0}&password={1}", _Account.account, _Account.key)
            With _Send
                If Not .devices Is Nothing Then
                    url += String.Format("&devices={0}", .devices)
                End If
                ' msgOffset and limit are always sent. The two flags are sent in one state each,
                ' newOnly only as true and withoutSysMsg only as false; the other state of each is
                ' expressed by leaving the parameter out of the URL.
                url += String.Format("&msgOffset={0}", .msgOffset.ToString)
                url += String.Format("&limit={0}", .limit.ToString)
                If .newOnly = True Then
                    url += "&newOnly=true"
                End If
                If .withoutSysMsg = False Then
                    url += "&withoutSysMsg=false"
                End If
                If .from.HasValue Then
                    ' Both bounds are converted to UTC first and written as "yyyy-MM-dd HH:mm:ss";
                    ' the space between date and time goes into the URL as it stands.
                    url += String.Format("&from={0}", .from.Value.ToUniversalTime.ToString("yyyy-MM-dd HH:mm:ss"))
                End If
                If .to.HasValue Then
                    url += String.Format("&to={0}", .to.Value.ToUniversalTime.ToString("yyyy-MM-dd HH:mm:ss"))
                End If
                ' nometa is a bare flag with no "=" and no value.
                If .nometa Then
                    url += "&nometa"
                End If
            End With
            ' getLoginresponce yields Nothing on any failure, and JArray.Parse then throws on the
            ' Nothing. The outer catch returns Nothing in that case, so a transport failure and
            ' malformed JSON look the same to the caller.
            Dim result = getLoginresponce("", "", url)
            Dim jContainer As Newtonsoft.Json.Linq.JArray = Newtonsoft.Json.Linq.JArray.Parse(result)
            Dim lst_ReceivedMessages = New List(Of TaltaBex_API.MessagesDataoverip.ReceivedMessages.Result)
            ' Only element 1 is read. An array with zero or one elements gives an empty list
            ' rather than Nothing, and element 0 and anything after element 1 are ignored.
            If jContainer.Count > 1 Then
                Try
                    Dim lst_children = jContainer(1).Children().ToList()
                    If lst_children.Count > 0 Then
                        For i = 0 To lst_children.Count - 1
                            Dim ReceivedMessage As TaltaBex_API.MessagesDataoverip.ReceivedMessages.Result
                            ' Each row has its own try block. A row with a missing column or a
                            ' value that will not convert is logged and skipped, and later rows
                            ' are still read.
                            Try
                                ReceivedMessage = New TaltaBex_API.MessagesDataoverip.ReceivedMessages.Result()
                                Dim lst_column As List(Of Newtonsoft.Json.Linq.JToken)
                                lst_column = lst_children(i).Children.ToList()
                                With ReceivedMessage
                                    ' Columns are read by position, not by name: index 0 becomes
                                    ' the Long id, 1 the raw text, 2 the timestamp, 3 the Boolean
                                    ' state and 4 the Long device. A row with fewer than five
                                    ' entries throws at the first missing index.
                                    .Message_id = lst_column(0).Value(Of Long)()
                                    .Message = lst_column(1).Value(Of String)()
                                    .Ts = lst_column(2).Value(Of DateTime)()
                                    .State = lst_column(3).Value(Of Boolean)()
                                    .Device = lst_column(4).Value(Of Long)()
                                    ' Messagetext holds the message with its first line cut off,
                                    ' as TextFromMessagetext computes it; the full text stays in
                                    ' Message.
                                    .Messagetext = GlobalFunctions.TextFromMessagetext(.Message)
                                End With
                                lst_ReceivedMessages.Add(ReceivedMessage)
                            Catch ex As Exception
                                puss_log_data(cls_emu, ex, dir_debug)
                            End Try
                        Next
                    End If
                Catch ex As Exception
                    puss_log_data(cls_emu, ex, dir_debug)
                End Try
            End If
            Return lst_ReceivedMessages
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Drops the first line of a message. For "HEAD" &amp; CRLF &amp; "body" the newline is at 4,
    ''' so 4 + 2 = 6 characters go and "body" remains. A message without a newline, or with nothing
    ''' after it, is returned whole. A null message lands in the catch and comes back as Nothing.
    ''' </summary>
    Public Shared Function TextFromMessagetext(ByVal _Message As String) As String
        Try
            ' IndexOf gives -1 when there is no newline, so LenRes becomes 1 and the LenRes > 1
            ' test rejects it. A real newline at position p gives p + 2, which is at least 2.
            Dim LenRes = _Message.IndexOf(vbNewLine) + 2
            Dim Length = _Message.Length
            Dim res = _Message
            If LenRes > 1 AndAlso Length > LenRes Then
                ' Right keeps the last Length - LenRes characters, which is everything after the
                ' CR LF pair.
                res = Right(_Message, _Message.Length - LenRes)
            End If
            Return res
        Catch ex As Exception
            Return _Message
        End Try
    End Function

    ''' <summary>
    ''' Deletes the characters * | \ : &lt; &gt; ? / from a file name instead of substituting them,
    ''' so "a:b/c?.txt" becomes "abc.txt". The double quote and control characters are left in
    ''' place. A Nothing name raises NullReferenceException, which is rethrown.
    ''' </summary>
    Public Shared Function pusf_replace_invalid_characters_filename(ByVal filename As String) As String
        Try
            filename = filename.Replace("*", "").Replace("|", "").Replace("\", "").Replace(":", "").Replace("<", "").Replace(">", "").Replace("?", "").Replace("/", "")
            Return filename
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reports whether regex_string matches anywhere in input_string; note that the pattern comes
    ''' first. The search is unanchored, so a match inside a longer string counts, and "." in the
    ''' pattern matches any character. An invalid pattern raises ArgumentException and a Nothing
    ''' input raises ArgumentNullException, and both are rethrown.
    ''' </summary>
    Public Shared Function pusf_check_regex_on_string(ByVal regex_string As String, ByVal input_string As String) As Boolean
        Try
            Dim match = Regex.Match(input_string, regex_string, RegexOptions.None)
            If match.Success Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Loads the account from TALNOTIX_account.xml in the common application data folder, or builds
    ''' defaults when that file is missing. Defaults built for a missing file are not written to
    ''' disk here.
    ''' </summary>
    Public Shared Sub puss_load_user(ByRef user As Account)
        Try
            ' The account file lives in a fixed subfolder of the common application data folder,
            ' the same folder later used as the default dir_config. The outer Path.Combine gets a
            ' single argument and returns it unchanged.
            Dim pfad = System.IO.Path.Combine(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TaltaBex GmbH\TALNOTIX.Service.NET\TALNOTIX_account.xml"))
            If System.IO.File.Exists(pfad) Then
                ' The file is read twice. It is first deserialised into the account, then loaded
                ' as an XmlDocument only to see which elements exist. Each element missing from
                ' the file gets its default below, so a file written before a setting existed
                ' still yields a complete account, and stored values are kept. An element that is
                ' present but empty keeps whatever the serializer made of it.
                user = pusf_default_Deserialisieren(pfad, user)
                '################################### neue Elemente einfügen wenn Config erweitert wurde auf das dafault setzen
                Dim XDoc As XmlDocument
                XDoc = New XmlDocument
                XDoc.Load(pfad)
                With user
                    ' The XPath checks are exact and case-sensitive, so an element spelled with
                    ' different case counts as missing and is set to its default.
                    If XDoc.SelectNodes("/Account/account").Count = 0 Then .account = "0000"
                    If XDoc.SelectNodes("/Account/key").Count = 0 Then .key = Nothing
                    If XDoc.SelectNodes("/Account/url_live").Count = 0 Then .url_live = "https://live.service.example/?"
                    If XDoc.SelectNodes("/Account/url_www").Count = 0 Then .url_www = "https://talnotix.service.example/?"
                    If XDoc.SelectNodes("/Account/DriverCardURL").Count = 0 Then .DriverCardURL = "https://api-talnotix.service.example/v1/timesheet/remotefiles/?"
                    If XDoc.SelectNodes("/Account/EDKURL").Count = 0 Then .EDKURL = "https://api.service.example/v1/driver/authenticate?"
                    If XDoc.SelectNodes("/Account/dir_talnotix").Count = 0 Then .dir_talnotix = "C:\"
                    If XDoc.SelectNodes("/Account/dir_config").Count = 0 Then .dir_config = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TaltaBex GmbH\TALNOTIX.Service.NET")
                    If XDoc.SelectNodes("/Account/emulation").Count = 0 Then .emulation = "0"
                    If XDoc.SelectNodes("/Account/debug").Count = 0 Then .debug = "0"
                    ' Uses dir_talnotix as loaded, before the "\TALNOTIX" suffix is added below.
                    If XDoc.SelectNodes("/Account/dir_debug").Count = 0 Then .dir_debug = System.IO.Path.Combine(.dir_talnotix, "TALNOTIX\LOG")
                    If XDoc.SelectNodes("/Account/zip").Count = 0 Then .zip = "1"
                    If XDoc.SelectNodes("/Account/deleteInvalidOrderState").Count = 0 Then .deleteInvalidOrderState = "0"
                    If XDoc.SelectNodes("/Account/IgnoreNfcData").Count = 0 Then .IgnoreNfcData = "0"
                    If XDoc.SelectNodes("/Account/MasterTALNOTIX").Count = 0 Then .MasterTALNOTIX = "1"
                    If XDoc.SelectNodes("/Account/Filewatcher").Count = 0 Then .Filewatcher = "1"
                    If XDoc.SelectNodes("/Account/Devicewatcher").Count = 0 Then .Devicewatcher = "1"
                    If XDoc.SelectNodes("/Account/Devicefilemove").Count = 0 Then .Devicefilemove = "0"
                    If XDoc.SelectNodes("/Account/DeviceGroups").Count = 0 Then .DeviceGroups = "0"
                End With
            Else
                ' With no account file, the folder is created so that the default dir_config,
                ' which is this same folder, exists. The account is then built from defaults in
                ' memory.
                If Not System.IO.Directory.Exists(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TaltaBex GmbH\TALNOTIX.Service.NET")) Then
                    System.IO.Directory.CreateDirectory(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TaltaBex GmbH\TALNOTIX.Service.NET"))
                End If
                user = New Account
                With user
                    .account = "0000"
                    .key = Nothing
                    .url_live = "https://live.service.example/?"
                    .url_www = "https://talnotix.service.example/?"
                    .DriverCardURL = "https://api-talnotix.service.example/v1/timesheet/remotefiles/?"
                    .EDKURL = "https://api.service.example/v1/driver/authenticate?"
                    .dir_talnotix = "C:\"
                    ' dir_debug is derived while dir_talnotix is still "C:\", which gives
                    ' "C:\TALNOTIX\LOG". dir_talnotix itself only gets its TALNOTIX suffix in the
                    ' steps after this If.
                    .dir_debug = System.IO.Path.Combine(.dir_talnotix, "TALNOTIX\LOG")
                    .dir_config = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TaltaBex GmbH\TALNOTIX.Service.NET")
                    .debug = "0"
                    .emulation = "0"
                    .zip = "1"
                    .deleteInvalidOrderState = "0"
                    .IgnoreNfcData = "0"
                    .MasterTALNOTIX = "1"
                    .Filewatcher = "1"
                    .Devicewatcher = "1"
                    .Devicefilemove = "0"
                    .DeviceGroups = "0"
                End With
            End If
            ' A bare drive such as "C:" first gets a backslash, because Path.Combine("C:", "TALNOTIX")
            ' would give the drive-relative "C:TALNOTIX".
            If Right(user.dir_talnotix, 1) = ":" Then
                With user
                    .dir_talnotix += "\"
                End With
            End If
            ' This is a case-sensitive substring test. "C:\" becomes "C:\TALNOTIX" and "D:\Data"
            ' becomes "D:\Data\TALNOTIX", while "D:\TALNOTIX_old" is left as it is.
            If user.dir_talnotix.IndexOf(System.IO.Path.DirectorySeparatorChar & "TALNOTIX") < 0 Then user.dir_talnotix = System.IO.Path.Combine(user.dir_talnotix, "TALNOTIX")
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Bubble-sorts the array in place by ascending order value; the ByRef array is changed, not
    ''' copied. Each outer pass i walks the pairs from the lower bound to i, so the largest
    ''' remaining value sinks to position i + 1. For [3,1,2], pass i=1 swaps to [1,3,2] and then to
    ''' [1,2,3], and pass i=0 finds nothing to swap. Only a strictly greater value moves, so equal
    ''' orders keep their input order.
    ''' </summary>
    Public Shared Sub puss_SortArray_Fileexception(ByRef arr() As FileExceptionList.FileException)
        Try
            Dim i As Integer
            Dim i2 As Integer
            Dim strbuffer As FileExceptionList.FileException
            ' With zero or one element, the start value UBound - 1 is already below LBound, so the
            ' body never runs and the array is left as it is. A Nothing array makes UBound throw,
            ' and that exception is rethrown.
            For i = UBound(arr) - 1 To LBound(arr) Step -1
                For i2 = LBound(arr) To i
                    If arr(i2).order > arr(i2 + 1).order Then
                        strbuffer = arr(i2)
                        arr(i2) = arr(i2 + 1)
                        arr((i2 + 1)) = strbuffer
                    End If
                Next i2
            Next i
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites only the encoding attribute of an existing XML declaration; a document whose first
    ''' node is not a declaration comes back untouched. The same XmlDocument instance is modified
    ''' and returned, without making a copy. A document with no child nodes has FirstChild Nothing,
    ''' and the NodeType access throws.
    ''' </summary>
    Public Shared Function pusf_ChangeXmlEncoding(ByVal xmlDoc As XmlDocument, ByVal newEncoding As String) As XmlDocument
        Try
            Dim decl As XmlDeclaration
            If (xmlDoc.FirstChild.NodeType = XmlNodeType.XmlDeclaration) Then
                decl = DirectCast(xmlDoc.FirstChild, XmlDeclaration)
                decl.Encoding = newEncoding
            End If

            Return xmlDoc
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Posts a file as multipart form data together with the Send request's public fields, minus
    ''' return and anzahl, in the layout pusf_PostFile builds. Any failure propagates to the caller.
    ''' </summary>
    Public Shared Function pusf_send_file(ByVal cls As Send, ByVal _filename As String, ByVal _filepath As String, ByVal _url As String) As String
        Try
            Return pusf_PostFile(prsf_GetDictionary_From_Send(cls), _filename, _filepath, _url)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds a multipart/form-data body by hand: one text part per dictionary entry, then one
    ''' binary part with the file, then the closing boundary. The boundary is the current tick count
    ''' in hex, so it changes on every call. The file part's name attribute is the filename
    ''' argument, and its filename attribute is the full filepath as given.
    ''' </summary>
    Public Shared Function pusf_PostFile(parameters As Dictionary(Of String, String), filename As String, filepath As String, url As String) As String
        Try
            Dim request As WebRequest = WebRequest.Create(url)
            request.Method = "POST"
            Dim boundary = DateTime.Now.Ticks.ToString("x")
            request.ContentType = "multipart/form-data, boundary=" & boundary

            Dim requestStream As Stream = request.GetRequestStream()
            Dim streamWriter As StreamWriter = New StreamWriter(requestStream, System.Text.Encoding.UTF8)
            ' This first empty line sits before the first boundary, in the multipart preamble,
            ' which receivers skip.
            streamWriter.WriteLine()

            ' Dictionary order decides part order. Each value is written as one text/plain part
            ' followed by a line break, with no escaping.
            For Each pair As KeyValuePair(Of String, String) In parameters
                streamWriter.WriteLine("--" & boundary)
                streamWriter.WriteLine("Content-Disposition: form-data; name=""" & pair.Key & """")
                streamWriter.WriteLine("Content-Type: text/plain")
                streamWriter.WriteLine()
                streamWriter.WriteLine(pair.Value)

            Next

            streamWriter.WriteLine("--" & boundary)
            streamWriter.WriteLine(String.Format("content-disposition: form-data; name=""{0}""; filename=""{1}""", filename, filepath))
            streamWriter.WriteLine("Content-Type: application/octet-stream")
            streamWriter.WriteLine("Content-Transfer-Encoding: binary")
            streamWriter.WriteLine()

            ' The whole file is read into memory at once. A missing or locked file throws here,
            ' and the exception reaches the caller.
            Dim data As Byte() = File.ReadAllBytes(filepath)
            ' Flush pushes the buffered header text into the request stream first. Without it, the
            ' raw file bytes written next to BaseStream would land before the part headers.
            streamWriter.Flush()

            ' Writing to BaseStream bypasses the UTF-8 encoder, so the file bytes go out
            ' unchanged.
            streamWriter.BaseStream.Write(data, 0, data.Length)
            streamWriter.WriteLine()
            ' The closing boundary ends with "--". Disposing the writer closes the request stream,
            ' which has to happen before GetResponse is called.
            streamWriter.WriteLine("--" & boundary & "--")
            streamWriter.Flush()
            streamWriter.Dispose()

            ' GetResponse sends the request and throws WebException for HTTP error statuses; that
            ' exception is rethrown to the caller.
            Dim Response As WebResponse = request.GetResponse()

            ' Unlike prsf_GetData, this reply is decoded as UTF-8.
            Dim objReader = New StreamReader(Response.GetResponseStream(), System.Text.Encoding.UTF8)
            Dim responce = objReader.ReadToEnd()
            objReader.Close()
            Response.Close()
            objReader.Dispose()

            Return responce
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' A Nothing request returns Nothing, and no HTTP call is made. Otherwise the public fields of
    ''' the Send, minus return and anzahl, are posted form-encoded through prsf_GetData, and the raw
    ''' reply text is returned.
    ''' </summary>
    Public Shared Function pusf_send(ByVal _url As String, ByVal cls As Send) As String
        Try
            If Not cls Is Nothing Then
                Return prsf_GetData(_url, prsf_GetDictionary_From_Send(cls))
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Variant for any other request type: it collects public properties rather than fields and
    ''' excludes no names. When the argument is a Send, VB picks the non-generic overload above,
    ''' because it prefers a non-generic method over a generic one that fits equally well.
    ''' </summary>
    Public Shared Function pusf_send(Of t)(ByVal _url As String, ByVal cls As t) As String
        Try
            If Not cls Is Nothing Then
                Return prsf_GetData(_url, prsf_GetDictionary_From_Send(cls))
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Turns each public property of cls with a non-Nothing value into a name and ToString pair.
    ''' Properties holding Nothing are left out entirely. An empty string is kept as an empty value,
    ''' so the receiver sees "key=" for it.
    ''' </summary>
    Public Shared Function prsf_GetDictionary_From_Send(Of t)(ByVal cls As t) As Dictionary(Of String, String)
        Try
            Dim fis() As PropertyInfo
            fis = cls.GetType.GetProperties()
            Dim dc1 As Dictionary(Of String, String)
            dc1 = New Dictionary(Of String, String)
            For i = 0 To fis.Length - 1
                ' GetValue is called twice per property, once for the test and once for the value,
                ' so each property getter runs twice.
                If Not fis(i).GetValue(cls, Nothing) Is Nothing Then
                    dc1.Add(fis(i).Name, fis(i).GetValue(cls, Nothing).ToString())
                End If
            Next
            Return dc1
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '##############################################################PRIVATE
    Private Shared Function prsf_GetDictionary_From_Send(ByVal cls As Send) As Dictionary(Of String, String)
        Try
            Dim fis() As FieldInfo
            fis = cls.GetType.GetFields()
            Dim dc1 As Dictionary(Of String, String)
            dc1 = New Dictionary(Of String, String)
            For i = 0 To fis.Length - 1
                If fis(i).Name <> "return" And fis(i).Name <> "anzahl" Then
                    If prsf_GetFieldValue(cls, fis(i).Name) Is Nothing Then

                    Else
                        dc1.Add(fis(i).Name, prsf_GetFieldValue(cls, fis(i).Name).ToString())
                    End If
                End If
            Next
            Return dc1
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads a public field by name through reflection. GetField gives Nothing for an unknown name,
    ''' which would throw on the next line. The only caller passes names taken from GetFields, so
    ''' the field exists.
    ''' </summary>
    Private Shared Function prsf_GetFieldValue(obj As Object, FieldName As String) As Object
        Dim fld As FieldInfo
        fld = obj.GetType.GetField(FieldName)
        Return fld.GetValue(obj)
    End Function

    ''' <summary>
    ''' Unpacks a compressed API reply. The reply encodes the NUL character and the ";" and ":"
    ''' characters of the key:=value; format as marker strings, and these are put back first. The
    ''' first four characters are then dropped, and the rest is written through the single-argument
    ''' ZOutputStream, which inflates it into the memory stream. Text and bytes are mapped with
    ''' Encoding.Default in both directions.
    ''' </summary>
    Public Shared Function prsf_apiUnzip(ByVal str_string As String) As String
        Try
            Dim compressed_str_stream As New MemoryStream
            Dim unzip As New ZOutputStream(compressed_str_stream)
            ' The markers are restored before Mid cuts the first four characters, so the cut
            ' counts characters of the restored text.
            str_string = Replace(str_string, "@@1@@", vbNullChar)
            str_string = Replace(str_string, "@@3@@", ";")
            str_string = Replace(str_string, "@@4@@", ":")
            ' Mid is 1-based, so start 5 keeps everything from the fifth character on.
            str_string = Mid(str_string, 5)
            Dim buf As Byte() = System.Text.Encoding.Default.GetBytes(str_string)
            unzip.Write(buf, 0, buf.Length)
            ' finish writes out the remaining inflated data into the memory stream before ToArray
            ' reads it.
            unzip.finish()
            unzip.Close()
            buf = compressed_str_stream.ToArray()
            prsf_apiUnzip = System.Text.Encoding.Default.GetString(buf)
        Catch ex As Exception
            ' On any failure the exception text itself becomes the return value instead of an
            ' exception, so callers receive it as if it were reply data.
            prsf_apiUnzip = ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Posts parameters as an application/x-www-form-urlencoded body and returns the reply text.
    ''' Every call resets three process-wide ServicePointManager settings: only TLS 1.2 is allowed,
    ''' Expect100Continue is on, and each host may hold up to 9999 connections. These settings
    ''' affect every later web request in the process, not just this one.
    ''' </summary>
    Public Shared Function prsf_GetData(ByVal _url As String, ByVal parameters As Dictionary(Of String, String)) As String
        Try
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            ServicePointManager.Expect100Continue = True
            ServicePointManager.DefaultConnectionLimit = 9999
            Dim request As WebRequest = WebRequest.Create(_url)
            ' 10 * 60 * 1000 = 600000 ms, ten minutes, used when getting the request stream and
            ' when waiting for the response.
            request.Timeout = 10 * 60 * 1000
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded; charset=UTF-8"

            Dim WebReq As StreamWriter
            ' UTF8Encoding(False) writes no byte-order mark, so the body starts directly with the
            ' first key.
            WebReq = New StreamWriter(request.GetRequestStream(), New System.Text.UTF8Encoding(False))
            ' Keys are written as given, and an empty dictionary sends an empty body.
            For Each pair As KeyValuePair(Of String, String) In parameters
                ' Each pair is written as "key=value&" with the value URL-encoded, leaving a
                ' trailing '&'. A value with '&', '=', '+' or '%' reaches the server unchanged.
                WebReq.Write(pair.Key + "=" + WebUtility.UrlEncode(pair.Value) + "&")
            Next


            ' The body must be complete and the request stream closed before GetResponse is
            ' called, so Close comes first.
            WebReq.Flush()
            WebReq.Close()


            WebReq.Dispose()


            Dim Response As WebResponse = request.GetResponse()


            ' The reply is decoded with Encoding.Default, the system ANSI code page, whatever
            ' charset the server declares. prsf_apiUnzip uses the same mapping when it turns that
            ' text back into bytes.
            Dim objReader = New StreamReader(Response.GetResponseStream(), System.Text.Encoding.Default)
            Dim responce = objReader.ReadToEnd()
            objReader.Close()
            Response.Close()
            objReader.Dispose()
            Return responce
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists files on the gateway for the whole account or for one device. With no _Send given, a
    ''' list request is built from the account, the optional device and the mode. A given _Send
    ''' replaces that request completely, so _device and _IsRead are then ignored. The text
    ''' "nothing" in _NFC_ignore means the account's IgnoreNfcData is used. Any exception returns
    ''' Nothing, including a NullReferenceException from a reply that fails to deserialise.
    ''' </summary>
    Public Shared Function pusf_get_filelist(ByVal _user As Account, Optional ByVal _device As String = Nothing, Optional ByVal _IsRead As String = "0", Optional ByVal _NFC_ignore As String = "nothing", Optional ByVal _URL As String = Nothing, Optional ByVal _Send As Send = Nothing) As List(Of Filelist_From_Gateway)
        Dim lst_Filelist_From_Gateway = New List(Of Filelist_From_Gateway)()
        Dim url = _user.url_www
        Try
            If _NFC_ignore = "nothing" Then
                _NFC_ignore = _user.IgnoreNfcData
            End If
            Dim Send As New Send
            If _Send Is Nothing Then
                With Send
                    .module = "talnotix"
                    .action = "list"
                    .user = _user.account
                    .pwd = _user.key
                    If Not _device Is Nothing Then
                        .deviceid = _device
                    End If
                    .nozlib = _user.zip
                    .mode = _IsRead
                    .format = "json"
                End With
            Else
                Send = _Send
            End If

            ' _URL = vbNullString is True for both Nothing and an empty string, because VB string
            ' comparison treats them as equal. Only a non-empty _URL replaces url_www.
            If _URL = vbNullString Then
            Else
                url = _URL
            End If

            Dim Result As String
            Result = pusf_send(url, Send)
            If Not Result Is Nothing Then
                Dim lst_JSON_Return_Filelist = New List(Of JSON_Return_Filelist)
                ' The reply is parsed as JSON only when it contains both "[" and "{". Any other
                ' reply leaves the list empty and ends in the placeholder entry below, for example
                ' a key:=value error text.
                If Result.IndexOf("[") > -1 AndAlso Result.IndexOf("{") > -1 Then
                    lst_JSON_Return_Filelist = JSONDeserialisieren(Of List(Of JSON_Return_Filelist))(Result, lst_JSON_Return_Filelist)
                Else
                End If

                If lst_JSON_Return_Filelist.Count > 0 Then
                    For Each item In lst_JSON_Return_Filelist
                        ' When NFC ignoring is "1", files whose names match the two NFC patterns
                        ' are dropped. The entries kept carry only id, inout, filename, writetime,
                        ' readtime and read. With any other setting, every entry is kept with all
                        ' twelve fields copied.
                        If _NFC_ignore = "1" Then
                            ' Both patterns are unanchored and their dots unescaped. So
                            ' "nfc_12.txt.user_raw" and "nfcjson_3.txt.user_raw" are dropped,
                            ' while "data.txt.user_raw" is kept.
                            If Not pusf_check_regex_on_string("nfcjson_.*.txt.user_raw", item.filename) AndAlso Not pusf_check_regex_on_string("nfc_.*.txt.user_raw", item.filename) Then
                                Dim Filelist_From_Gateway As New Filelist_From_Gateway
                                With Filelist_From_Gateway
                                    .id = item.id
                                    .inout = item.inout
                                    .filename = item.filename
                                    .writetime = item.writetime
                                    .readtime = item.readtime
                                    .read = item.read
                                End With
                                lst_Filelist_From_Gateway.Add(Filelist_From_Gateway)
                            End If
                        Else
                            Dim Filelist_From_Gateway As New Filelist_From_Gateway
                            With Filelist_From_Gateway
                                .id = item.id
                                .inout = item.inout
                                .filename = item.filename
                                .writetime = item.writetime
                                .readtime = item.readtime
                                .read = item.read
                                .data = item.data
                                .deviceid = item.deviceid
                                .filesize = item.filesize
                                .refid = item.refid
                                .service = item.service
                                .uniqueid = item.uniqueid
                            End With
                            lst_Filelist_From_Gateway.Add(Filelist_From_Gateway)
                        End If
                    Next
                Else
                    ' An empty result is not returned as an empty list. It gets one entry whose
                    ' filename is a fixed no-files message, so callers that loop over the list
                    ' meet that entry.
                    lst_Filelist_From_Gateway.Add(New Filelist_From_Gateway With {.filename = "Keine Dateien vorhanden."})
                End If
            End If
            Return lst_Filelist_From_Gateway
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Fetches the device categories and unpacks the reply when the account's zip setting is not
    ''' "1". The reply is then read as a JSON array with DataContractJsonSerializer. Each category
    ''' gets a catpath, a folder name built from its name and id, which pusf_DirectoryMakeStructure
    ''' uses under its group folder. Parse failures and transport errors are rethrown.
    ''' </summary>
    Public Shared Function pusf_get_devicecategory_list(ByVal _user As Account, Optional ByVal _catid As String = Nothing, Optional ByVal _format As String = "json") As List(Of DeviceCategoryList)
        Try
            Dim Send As New Send
            With Send
                .module = "devicecategory"
                .action = "list"
                .user = _user.account
                .pwd = _user.key
                .format = "json"
                .nozlib = _user.zip
            End With
            Dim Result As String
            Result = pusf_send(_user.url_www, Send)
            ' nozlib carries the account's zip flag. "1" means the reply is taken as plain text;
            ' any other value sends it through prsf_apiUnzip first.
            If Send.nozlib <> "1" Then
                Result = prsf_apiUnzip(Result)
            End If
            If Result Is Nothing Then
                Return Nothing
            End If

            Dim Daten As New List(Of DeviceCategoryList)

            If Send.format = "json" Then
                Dim MS As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Result))
                Dim JSON As New DataContractJsonSerializer(Daten.GetType)
                Daten = JSON.ReadObject(MS)
                MS.Close()
            Else

            End If
            For Each item In Daten
                ' catpath strips parentheses and the characters \ / : * ? " < > | from the name
                ' and appends the id in parentheses. For example, the name "Trucks (North)" with
                ' catid 5 gives "Trucks North (5)".
                item.catpath = String.Format("{0}", Regex.Replace(item.name, "[()\\/:*?""<>|]", String.Empty))
                item.catpath &= " (" & item.catid.ToString & ")"
            Next
            Return Daten
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fills catid and catname on the appliances from the server's category membership. One "get"
    ''' request is sent per category, and the reply is parsed as ";"-separated key:=value pairs. On
    ''' return -1, the deviceid value is a comma list of appliance ids. An appliance listed in
    ''' several categories ends up with the last category processed, and unlisted appliances keep
    ''' the values they had.
    ''' </summary>
    Public Shared Sub puss_get_devicecategory(ByVal _user As Account, ByRef _lst_appliance As List(Of Appliance), ByVal _lst_DeviceCategoryList As List(Of DeviceCategoryList))
        Try
            For Each itm In _lst_DeviceCategoryList
                Dim Send As New Send
                With Send
                    .module = "devicecategory"
                    .action = "get"
                    .user = _user.account
                    .pwd = _user.key
                    .catid = itm.catid.ToString
                    .nozlib = _user.zip
                End With
                Dim Result As String
                Result = pusf_send(_user.url_www, Send)
                If Send.nozlib <> "1" Then
                    Result = prsf_apiUnzip(Result)
                End If
                If Result Is Nothing Then
                    ' A Nothing reply stops the whole loop, so categories after it are not
                    ' queried.
                    Exit For
                End If
                ' RemoveEmptyEntries drops the empty piece after a trailing ";". Keys may arrive
                ' in double quotes, which Trim removes before the comparison, while values are
                ' kept as they are.
                Dim splitstring() As String = Result.Split(";".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                For i As Integer = 0 To splitstring.Count - 1
                    Dim strval() As String = Split(splitstring(i), ":=")
                    If strval(0).Trim(ControlChars.Quote) = "return" Then Send.return = strval(1)
                    If strval(0).Trim(ControlChars.Quote) = "reason" Then Send.reason = strval(1)
                    If strval(0).Trim(ControlChars.Quote) = "deviceid" Then Send.deviceid = strval(1)
                Next
                ' -1 is the return value that the methods here treat as success.
                If Send.return = -1 Then
                    Dim lst = Send.deviceid.Split(",").ToList()
                    If lst.Count > 0 Then
                        For Each itm1 In lst
                            For Each itm2 In _lst_appliance
                                If itm1 = itm2.id Then
                                    itm2.catid = itm.catid
                                    itm2.catname = itm.name
                                End If
                            Next
                        Next
                    End If
                End If
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Converts a position given as latitude "DDMM.ffff" and longitude "DDDMM.ffff" into the layout
    ''' chosen by vToFormat. Degrees, minutes and the four digits after the point are cut out at
    ''' fixed positions. The four-digit fraction becomes a seconds-like integer through fraction /
    ''' 100 * 60, rounded to Integer: "1234" gives 12.34 * 60 = 740.4, stored as 740. Any exception
    ''' returns the inputs unchanged in lat and lon.
    ''' </summary>
    Public Shared Function pusf_CoordinatesConverterFromGPSFormat(ByVal vLat As String, ByVal vLon As String, ByVal vToFormat As GlobalFunctions.CoordinateFormat, Optional ByVal vToDelimiter As String = Nothing) As Send
        Dim ret As New Send
        Try
            'Koordinatenwerte aufspalten
            Dim vLatSplit() As String = vLat.Split(".")
            Dim vLatD As Integer = CType(vLat.Substring(0, 2), Integer)
            Dim vLatM As Integer = CType(vLat.Substring(2, 2), Integer)
            Dim vLatS As Integer = (CType(vLat.Substring(5, 4), Integer) / 100) * 60
            Dim vLonSplit() As String = vLon.Split(".")
            Dim vLonD As Integer = CType(vLon.Substring(0, 3), Integer)
            Dim vLonM As Integer = CType(vLon.Substring(3, 2), Integer)
            Dim vLonS As Integer = (CType(vLon.Substring(6, 4), Integer) / 100) * 60
            If vToFormat = CoordinateFormat.GradDezimalminuten Then
                ' vToDelimiter = Nothing is also True for an empty string, because VB compares
                ' Nothing and "" as equal. An empty delimiter therefore behaves like none.
                If vToDelimiter = Nothing Then
                    'Nur Trennzeichen entfernen
                    ret.lat = vLat.Replace(".", "")
                    ' For example, lat "5130.1234" becomes "51301234". Lon "00712.3456" loses its
                    ' point and becomes "007123456", and Right keeps the last eight characters,
                    ' "07123456".
                    ret.lon = Right(vLon.Replace(".", ""), 8)
                Else
                    ' With delimiter ",", degrees 51 and minutes 30 are padded to two digits
                    ' through 100 + n and the original fraction is appended, giving "51,301234".
                    ' For the longitude, 1000 + 7 gives "1007" and Right(…, 2) keeps "07", so only
                    ' the last two degree digits are written.
                    ret.lat = Right((100 + vLatD).ToString, 2) & vToDelimiter & Right((100 + vLatM).ToString, 2) & vLatSplit(1)
                    ret.lon = Right((1000 + vLonD).ToString, 2) & vToDelimiter & Right((100 + vLonM).ToString, 2) & vLonSplit(1)
                End If
            ElseIf vToFormat = CoordinateFormat.Dezimalgrad Then
                ' Decimal degrees from the parsed parts: (740 / 100 / 60 + 30) / 60 + 51 =
                ' 51.502055…, rounded to five places as 51.50206. i.ToString follows the current
                ' culture, so the decimal separator is "," or "." depending on it.
                Dim i As Decimal = Math.Round(((CDec(vLatS / 100) / 60) + vLatM) / 60 + vLatD, 5)
                If vToDelimiter = Nothing Then
                    ' Only a "," separator is replaced. Without a delimiter, a comma culture gives
                    ' "5150206", while a "." culture keeps "51.50206" because there is no comma to
                    ' remove.
                    ret.lat = i.ToString.Replace(",", "")
                Else
                    ret.lat = i.ToString.Replace(",", vToDelimiter)
                End If
                i = Math.Round(((CDec(vLonS / 100) / 60) + vLonM) / 60 + vLonD, 5)
                If vToDelimiter = Nothing Then
                    ret.lon = i.ToString.Replace(",", "")
                Else
                    ret.lon = i.ToString.Replace(",", vToDelimiter)
                End If
            ElseIf vToFormat = CoordinateFormat.GradMinutenSekunden Then
                If vToDelimiter = Nothing Then
                    ' Degrees, minutes and the seconds-like value are padded to 2, 2 and 4 digits.
                    ' Lat parts 51, 30 and 740 give "51300740", or "51,300740" with delimiter ",".
                    ret.lat = Right((100 + vLatD).ToString, 2) & Right((100 + vLatM).ToString, 2) & Right((10000 + vLatS).ToString, 4)
                    ret.lon = Right((1000 + vLonD).ToString, 2) & Right((100 + vLonM).ToString, 2) & Right((10000 + vLonS).ToString, 4)
                Else
                    ret.lat = Right((100 + vLatD).ToString, 2) & vToDelimiter & Right((100 + vLatM).ToString, 2) & Right((10000 + vLatS).ToString, 4)
                    ret.lon = Right((1000 + vLonD).ToString, 2) & vToDelimiter & Right((100 + vLonM).ToString, 2) & Right((10000 + vLonS).ToString, 4)
                End If
            End If
            Return ret
        Catch ex As Exception
            ret.lat = vLat
            ret.lon = vLon
            Return ret
        End Try
    End Function

    ''' <summary>
    ''' Converts coordinates from the layout named by vFromFormat into latitude "DDMM.ffff" and
    ''' longitude "0DDMM.ffff". Commas, points and the given delimiter are removed first, so every
    ''' branch works on bare digit strings. Format value 0 returns the untouched originals. The
    ''' catch returns the already stripped strings, not the originals.
    ''' </summary>
    Public Shared Function pusf_CoordinatesConverterToGPSFormat(ByVal vLat As String, ByVal vLon As String, ByVal vFromFormat As GlobalFunctions.CoordinateFormat, Optional ByVal vFromDelimiter As String = Nothing) As Send
        Dim ret As New Send
        Try
            Dim vLatOrginal As String = vLat
            Dim vLonOrginal As String = vLon
            'ggf. Trennzeichen entfernen: 
            vLat = vLat.Replace(",", "").Replace(".", "")
            If Not vFromDelimiter = Nothing Then vLat = vLat.Replace(vFromDelimiter, "")
            vLon = vLon.Replace(",", "").Replace(".", "")
            If Not vFromDelimiter = Nothing Then vLon = vLon.Replace(vFromDelimiter, "")
            If vFromFormat = 0 Then
                ret.lat = vLatOrginal
                ret.lon = vLonOrginal
            ElseIf vFromFormat = CoordinateFormat.Dezimalgrad Then
                'hier nach ggf. auf 60stel Minuten umrechnen
                Dim tmpSec As Decimal = CType(("0," & Right(vLat, Len(vLat) - 2)), Decimal) * 60
                ' The fractional minutes are scaled to four digits: 0.1236 * 10000 = 1236. Adding
                ' 10000 before Right(…, 4) keeps leading zeros. With the whole minutes 30 padded
                ' to "30", lat becomes "5130.1236".
                Dim tmpSecStr As String = Right((10000 + Math.Round(((tmpSec - Math.Truncate(tmpSec)) * 10000), 0)).ToString, 4)
                ret.lat = Left(vLat, 2) & Right((100 + Math.Truncate(tmpSec)).ToString, 2) & "." & tmpSecStr
                tmpSec = CType(("0," & Right(vLon, Len(vLon) - 2)), Decimal) * 60
                ' The longitude goes through the same steps and must also carry two degree digits.
                ' "12.20575" gives 0.20575 * 60 = 12.345 minutes and fraction 3450. The result is
                ' "01212.3450", with a leading "0" filling the three-digit degree field.
                tmpSecStr = Right((100000 + Math.Round(((tmpSec - Math.Truncate(tmpSec)) * 10000), 0)).ToString, 4)
                ret.lon = "0" & Left(vLon, 2) & Right((100 + Math.Truncate(tmpSec)).ToString, 2) & "." & tmpSecStr
            ElseIf vFromFormat = CoordinateFormat.GradDezimalminuten Then
                ' Decimal-minute input only needs its point put back after four digits.
                ' "5130.1234" comes back as "5130.1234", and lon "0712.3456" becomes "00712.3456".
                ret.lat = Left(vLat, 4) & "." & Right(vLat, Len(vLat) - 4)
                ret.lon = "0" & Left(vLon, 4) & "." & Right(vLon, Len(vLon) - 4)
            ElseIf vFromFormat = CoordinateFormat.GradMinutenSekunden Then
                'hier nach ggf. auf 60stel Minuten umrechnen
                Dim tmpSecStr2 As String = (Left(Right(vLat, Len(vLat) - 4), 4))
                ret.lat = Left(vLat, 4) & "." & Right((10000 + System.Convert.ToInt32(Math.Round(CDec(tmpSecStr2) / 60 * 100, 0))).ToString, 4)
                tmpSecStr2 = (Left(Right(vLon, Len(vLon) - 4), 4))
                ret.lon = "0" & Left(vLon, 4) & "." & Right((10000 + System.Convert.ToInt32(Math.Round(CDec(tmpSecStr2) / 60 * 100, 0))).ToString, 4)
            ElseIf vFromFormat = CoordinateFormat.GradMinutenSekunden2 Then
                ' The last six digits are divided by 60 and multiplied by 100 as one number, then
                ' written after the degrees as six digits. For lat "51300740", degrees are 51 and
                ' 300740 / 60 * 100 = 501233.33, stored as 501233, giving "51.501233".
                Dim G As Integer = 0
                G = CType(Left(vLat, 2), Integer)
                Dim startval As Integer = (CType(Right(vLat, 6), Integer) / 60 * 100)
                ret.lat = G.ToString & "." & Right((1000000 + startval).ToString, 6)
                ' Longitude degrees are read as two digits for an eight-character string and three
                ' digits for nine; other lengths fall back to two.
                If Len(vLon) = 8 Then
                    G = CType(Left(vLon, 2), Integer)
                ElseIf Len(vLon) = 9 Then
                    G = CType(Left(vLon, 3), Integer)
                Else
                    G = CType(Left(vLon, 2), Integer)
                End If
                startval = (CType(Right(vLon, 6), Integer) / 60 * 100)
                ret.lon = G.ToString & "." & Right((1000000 + startval).ToString, 6)
            End If
            Return ret
        Catch ex As Exception
            ret.lat = vLat
            ret.lon = vLon
            Return ret
        End Try
    End Function

    ''' <summary>
    ''' Asks for one device's current position; the timestamp sent is local time in the culture's
    ''' short date and short time formats. The reply is parsed as key:=value pairs for return,
    ''' reason, lat and lon. These are stored on the same Send used for the request, so the returned
    ''' object also still carries the request fields.
    ''' </summary>
    Public Shared Function pusf_get_position(ByVal id_device As String, ByVal _user As Account, Optional ByVal _json As Boolean = False) As Send
        Try
            Dim Send As New Send

            With Send
                .module = "devices"
                .action = "getonepos"
                .user = _user.account
                .pwd = _user.key
                .deviceid = id_device
                .ts = DateTime.Now.ToShortDateString & " " & DateTime.Now.ToShortTimeString
                .nozlib = _user.zip
                If _json = True Then
                    .format = "json"
                End If
            End With
            Dim Result As String
            Result = pusf_send(_user.url_www, Send)
            If Result Is Nothing Then
                Return Nothing
            End If
            Dim splitstring() As String = Result.Split(";".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            For i As Integer = 0 To splitstring.Count - 1
                Dim strval() As String = Split(splitstring(i), ":=")
                If strval(0).Trim(ControlChars.Quote) = "return" Then Send.return = strval(1)
                If strval(0).Trim(ControlChars.Quote) = "reason" Then Send.reason = strval(1)
                If strval(0).Trim(ControlChars.Quote) = "lat" Then Send.lat = strval(1)
                If strval(0).Trim(ControlChars.Quote) = "lon" Then Send.lon = strval(1)
            Next
            Return Send

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Maps a device id from the GPS side to the emulation side by linear search; the first entry
    ''' whose GPS-side member equals deviceID wins. An unknown id comes back unchanged. Unlike the
    ''' other translations, this one also returns the input instead of throwing when the search
    ''' itself fails, for example on a Nothing list.
    ''' </summary>
    Public Shared Function pusf_Translate_VehicleID_GPS_to_EMU(ByVal deviceID As String, ByVal lst_vehicles As List(Of Vehicle)) As String
        Try
            For i As Integer = 0 To lst_vehicles.Count - 1
                If lst_vehicles(i).TaltaBex = deviceID Then
                    Return lst_vehicles(i).Emulation
                End If
            Next
            Return deviceID
        Catch ex As Exception
            Return deviceID
        End Try
    End Function
    ''' <summary>
    ''' Maps an FMS status to the emulation's Integer code through the first matching entry. When
    ''' nothing matches, Return Nothing in an Integer function yields 0, so an unknown status and
    ''' one mapped to 0 give the same result. A non-numeric Emulation value throws on conversion.
    ''' </summary>
    Public Shared Function pusf_Translate_FMSStatus_to_EMU(ByVal _FMSStatus As String, ByVal lst_FMSStatus As List(Of FMSStatus)) As Integer
        Try
            For i As Integer = 0 To lst_FMSStatus.Count - 1
                If lst_FMSStatus(i).TaltaBex = _FMSStatus Then
                    Return lst_FMSStatus(i).Emulation
                End If
            Next
            Return Nothing
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Maps a station id, preferring entries of a given type when typ is set. The first entry
    ''' matching both id and type wins; if none matches, the first entry with the id alone is used,
    ''' and unknown ids come back unchanged. For example, with entries (A, X → 10) and (A, Y → 20),
    ''' typ "Y" gives 20, typ "Z" falls back to 10, and no typ gives 10.
    ''' </summary>
    Public Shared Function pusf_Translate_StationID_GPS_to_EMU(ByVal StationID As String, ByVal lst_stations As List(Of Stations), Optional ByVal typ As String = Nothing) As String
        Try
            Dim Found As Boolean = False
            If typ Is Nothing Then
                For i As Integer = 0 To lst_stations.Count - 1
                    If lst_stations(i).TaltaBex = StationID Then
                        Found = True
                        Return lst_stations(i).Emulation
                    End If
                Next
            Else
                For i As Integer = 0 To lst_stations.Count - 1
                    If lst_stations(i).TaltaBex = StationID And lst_stations(i).Typ = typ Then
                        Found = True
                        Return lst_stations(i).Emulation
                    End If
                Next
                If Found = False Then
                    For i As Integer = 0 To lst_stations.Count - 1
                        If lst_stations(i).TaltaBex = StationID Then
                            Return lst_stations(i).Emulation
                        End If
                    Next
                End If
            End If
            Return StationID
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Maps an order state id through the first matching entry. An unknown id is passed through
    ''' when the account's deleteInvalidOrderState is "0". For any other setting, such as "1",
    ''' Nothing is returned.
    ''' </summary>
    Public Shared Function pusf_Translate_OrderState_GPS_to_EMU(ByVal OrderID As String, ByVal lst_orders As List(Of Orders), ByVal user As Account) As String
        Try
            For i As Integer = 0 To lst_orders.Count - 1
                If lst_orders(i).TaltaBex = OrderID Then
                    Return lst_orders(i).Emulation
                End If
            Next
            If user.deleteInvalidOrderState = "0" Then
                Return OrderID
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Tour id lookup in which the first match wins and unknown ids are returned unchanged.
    ''' </summary>
    Public Shared Function pusf_Translate_TourID_GPS_to_EMU(ByVal TourID As String, ByVal lst_tours As List(Of Tours)) As String
        Try
            For i As Integer = 0 To lst_tours.Count - 1
                If lst_tours(i).TaltaBex = TourID Then
                    Return lst_tours(i).Emulation
                End If
            Next
            Return TourID
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reverse of the vehicle lookup: the first entry whose Emulation member equals deviceID
    ''' supplies its GPS-side member. If two entries share an emulation value, the earlier one wins,
    ''' so the mapping only works both ways when the values on each side are unique.
    ''' </summary>
    Public Shared Function pusf_Translate_VehicleID_EMU_to_GPS(ByVal deviceID As String, ByVal lst_vehicles As List(Of Vehicle)) As String
        Try
            For i As Integer = 0 To lst_vehicles.Count - 1
                If lst_vehicles(i).Emulation = deviceID Then
                    Return lst_vehicles(i).TaltaBex
                End If
            Next
            Return deviceID
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reverse station lookup, without the type preference of the GPS-to-emulation version; the
    ''' first entry with a matching Emulation value wins.
    ''' </summary>
    Public Shared Function pusf_Translate_StationID_EMU_to_GPS(ByVal StationID As String, ByVal lst_stations As List(Of Stations)) As String
        Try
            For i As Integer = 0 To lst_stations.Count - 1
                If lst_stations(i).Emulation = StationID Then
                    Return lst_stations(i).TaltaBex
                End If
            Next
            Return StationID
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reverse order-state lookup with the same deleteInvalidOrderState rule: unknown ids pass
    ''' through only when the setting is "0".
    ''' </summary>
    Public Shared Function pusf_Translate_OrderState_EMU_to_GPS(ByVal OrderID As String, ByVal lst_orders As List(Of Orders), ByVal user As Account) As String
        Try
            For i As Integer = 0 To lst_orders.Count - 1
                If lst_orders(i).Emulation = OrderID Then
                    Return lst_orders(i).TaltaBex
                End If
            Next
            If user.deleteInvalidOrderState = "0" Then
                Return OrderID
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Reverse tour lookup in which unknown ids come back unchanged.
    ''' </summary>
    Public Shared Function pusf_Translate_TourID_EMU_to_GPS(ByVal TourID As String, ByVal lst_tours As List(Of Tours)) As String
        Try
            For i As Integer = 0 To lst_tours.Count - 1
                If lst_tours(i).Emulation = TourID Then
                    Return lst_tours(i).TaltaBex
                End If
            Next
            Return TourID
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' DayOfWeek counts Sunday as 0. This maps it to a Monday-first scale from Monday 1 to Sunday
    ''' 7, which is why Sunday is the Else branch.
    ''' </summary>
    Private Shared Function GetDayCountFromMonday(ByVal dow As System.DayOfWeek) As Integer
        Select Case dow
            Case DayOfWeek.Monday
                Return 1
            Case DayOfWeek.Tuesday
                Return 2
            Case DayOfWeek.Wednesday
                Return 3
            Case DayOfWeek.Thursday
                Return 4
            Case DayOfWeek.Friday
                Return 5
            Case DayOfWeek.Saturday
                Return 6
            Case Else 'DayOfWeek.Sunday
                Return 7
        End Select
    End Function

    ''' <summary>
    ''' Requests timesheet data for a date range. When _from is empty, the range becomes this week's
    ''' Monday through today, and any _to passed in is overwritten. Dates are sent as
    ''' culture-formatted short dates. The reply is unpacked when zip is not "1" and mapped by
    ''' JSONDeserialisierenFMS; an empty reply or a failed mapping gives Nothing.
    ''' </summary>
    Public Shared Function pusf_get_timesheet(ByVal _user As Account, Optional ByVal _from As String = Nothing, Optional ByVal _to As String = Nothing, Optional ByVal _deviceid As String = Nothing, Optional ByVal _QueryType As String = "gps") As JsonGpsReturnClass.JSON_Return.Timesheet
        Try
            If _from = vbNullString Then
                ' On a Thursday countDay is 4, so 3 days are subtracted to reach Monday. On a
                ' Monday countDay is 1, and today is used directly.
                Dim countDay = GetDayCountFromMonday(Now.DayOfWeek)
                If countDay = 1 Then
                    _from = CStr(Now.ToShortDateString)
                Else
                    _from = CStr(DateAdd(DateInterval.Day, (0 - (countDay - 1)), Now).ToShortDateString)
                End If

                _to = CStr(Now.ToShortDateString)
            End If
            Dim Send As New Send
            With Send
                .module = "timesheet"
                .action = "get"
                .user = _user.account
                .pwd = _user.key
                .from = _from
                .to = _to
                If Not _deviceid = vbNullString Then
                    .deviceid = _deviceid
                End If
                .mode = _QueryType
                ' drivernr is always sent as "1".
                .drivernr = "1"
                .nozlib = _user.zip
            End With
            Dim result As String
            result = pusf_send(_user.url_www, Send)
            If Send.nozlib <> "1" Then
                result = prsf_apiUnzip(result)
            End If
            If Not result Is Nothing AndAlso Not result Is "" Then
                Dim value As New JsonGpsReturnClass.JSON_Return.Timesheet
                'Kontrolle auf Wiederholungswert und zerlegen. 
                value = JSONDeserialisierenFMS(result, value)
                If Not value Is Nothing Then
                    Return value
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fetches remote data for one device. The reply, unpacked when the zip flag is not "1", is
    ''' mapped to a Timesheet with JSONDeserialisieren, which turns any parse failure into Nothing.
    ''' </summary>
    Public Shared Function pusf_get_remote_get(ByVal _user As Account, ByVal _deviceid As String) As JsonGpsReturnClass.JSON_Return.Timesheet
        Try
            Dim Send As New Send
            With Send
                .module = "remote"
                .action = "get"
                .user = _user.account
                .pwd = _user.key
                .deviceid = _deviceid
                .nozlib = _user.zip
            End With
            Dim result As String
            result = pusf_send(_user.url_www, Send)
            If Send.nozlib <> "1" Then
                result = prsf_apiUnzip(result)
            End If
            If Not result Is Nothing AndAlso Not result Is "" Then
                Dim value As New JsonGpsReturnClass.JSON_Return.Timesheet
                value = JSONDeserialisieren(Of JsonGpsReturnClass.JSON_Return.Timesheet)(result, value)
                If Not value Is Nothing Then
                    Return value
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same steps as pusf_get_remote_get, but with action "list" and no device, so it covers the
    ''' whole account.
    ''' </summary>
    Public Shared Function pusf_get_remote_list(ByVal _user As Account) As JsonGpsReturnClass.JSON_Return.Timesheet
        Try
            Dim Send As New Send
            With Send
                .module = "remote"
                .action = "list"
                .user = _user.account
                .pwd = _user.key
                .nozlib = _user.zip
            End With
            Dim result As String
            result = pusf_send(_user.url_www, Send)
            If Send.nozlib <> "1" Then
                result = prsf_apiUnzip(result)
            End If
            If Not result Is Nothing AndAlso Not result Is "" Then
                Dim value As New JsonGpsReturnClass.JSON_Return.Timesheet
                value = JSONDeserialisieren(Of JsonGpsReturnClass.JSON_Return.Timesheet)(result, value)
                If Not value Is Nothing Then
                    Return value
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Marks one message as read on the server. The reply text is not examined, and the returned
    ''' Send carries only the request fields.
    ''' </summary>
    Public Shared Function pusf_message_set_read(ByVal _MessageID As String, ByVal _user As Account) As Send
        Try
            Dim Send As New Send
            With Send
                .module = "message"
                .action = "read"
                .user = _user.account
                .pwd = _user.key
                .messageid = _MessageID
                .nozlib = _user.zip
            End With
            Dim result As String
            result = pusf_send(_user.url_www, Send)
            Return Send
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads a device's live data from url_live and returns speed and direction. The reply's pos1
    ''' value is a comma list, in which element 6 becomes speed and element 7 direction. Return
    ''' value 0 yields Nothing, and any other value yields the dictionary. A reply without pos1, or
    ''' with fewer than eight elements, throws before that test, and the exception is rethrown.
    ''' </summary>
    Public Shared Function pusf_info_from_device(ByVal id_device As String, ByVal _user As Account, ByVal _json As Boolean) As Dictionary(Of String, String)
        Try
            Dim Send As New Send
            With Send
                .module = "devices"
                .action = "get"
                .mode = "contacts"
                .user = _user.account
                .pwd = _user.key
                .deviceid = id_device
                .nameonly = "0"
                .nozlib = _user.zip
                If _json = True Then
                    .format = "json"
                End If
            End With
            Dim result As String
            result = pusf_send(_user.url_live, Send)
            Dim splitstring() As String = result.Split(";".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            Dim i As Integer
            For i = 0 To splitstring.Count - 1
                Dim strval() As String = Split(splitstring(i), ":=")
                With Send
                    If strval(0) = "return" Then .return = strval(1)
                    If strval(0) = "pos1" Then .pos = strval(1)
                End With
            Next
            Dim returndic As New Dictionary(Of String, String)
            Dim ar_string() As String = Send.pos.Split(",")
            With returndic
                ' Points become commas before CDec, which parses correctly only where "," is the
                ' decimal separator. Element 6 "10.5" gives 10.5 * 1.852 = 19.446, and CInt makes
                ' it 19; CInt rounds halves to the even number.
                .Add("speed", CInt(System.Convert.ToDouble(CDec(ar_string(6).Replace(".", ","))) * 1.852).ToString)
                ' Direction "90" becomes the Integer 90 and is stored as the text "90".
                .Add("direction", CInt(ar_string(7).Replace(".", ",")).ToString)
            End With
            If Send.return = 0 Then
                Return Nothing
            Else
                Return returndic
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '##############################################################PRIVATE

    Public Shared Function pusf_default_Deserialisieren(Of T)(ByVal pfad As String, ByVal objekt As T) As T
        Dim strm As FileStream = Nothing
        Try
            Dim objt As Type = objekt.GetType
            Dim xs As XmlSerializer = New XmlSerializer(objt)
            strm = New FileStream(pfad, FileMode.Open)
            Dim xr As XmlReader = XmlReader.Create(strm)
            Dim ret As T = CType(xs.Deserialize(xr), T)
            Return ret
        Catch ex As Exception
            Throw ex
        Finally
            If strm IsNot Nothing Then strm.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same steps as pusf_default_Deserialisieren, but the XML comes from a string, which is turned
    ''' into bytes with Encoding.Default before the XmlReader reads them.
    ''' </summary>
    Public Shared Function pusf_xmlstring_Deserialisieren(Of T)(ByVal xmlstring As String, ByVal objekt As T) As T
        Dim str As MemoryStream = Nothing
        Try
            Dim objt As Type = objekt.GetType
            Dim xs As XmlSerializer = New XmlSerializer(objt)
            str = New MemoryStream(System.Text.Encoding.Default.GetBytes(xmlstring))
            Dim xr As XmlReader = XmlReader.Create(str)
            Dim ret As T = CType(xs.Deserialize(xr), T)
            str.Dispose()
            Return ret
        Catch ex As Exception
            Throw ex
        Finally
            str.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Writes objekt as XML to pfad, replacing any existing file. Mapping the empty prefix to the
    ''' empty namespace keeps the xmlns:xsi and xmlns:xsd attributes off the root element. Any
    ''' failure returns False instead of throwing, and the pusf_get_* loaders below do not look at
    ''' this result.
    ''' </summary>
    Public Shared Function pusf_default_Serialisieren(ByVal pfad As String, ByVal objekt As Object) As Boolean
        Try
            Dim Namespaces As XmlSerializerNamespaces = New XmlSerializerNamespaces()
            Namespaces.Add(String.Empty, String.Empty)
            Dim sw As StreamWriter = New StreamWriter(pfad)
            Dim xs As XmlSerializer = New XmlSerializer(objekt.GetType)
            xs.Serialize(sw, objekt, Namespaces)
            sw.Flush()
            sw.Dispose()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Serialises objekt to an XML string without a declaration and without namespace attributes.
    ''' The type comes from the generic argument T, not from the runtime type as in the file
    ''' overload. Position is reset to 0 so the reader starts at the beginning of what the
    ''' serializer wrote.
    ''' </summary>
    Public Shared Function pusf_default_Serialisieren(Of T)(ByVal objekt As T) As String
        Try
            Dim xs As XmlSerializer = New XmlSerializer(GetType(T))
            Dim Namespaces As New XmlSerializerNamespaces()
            Namespaces.Add("", "")
            Dim XMLSet As XmlWriterSettings = New XmlWriterSettings()
            XMLSet.OmitXmlDeclaration = True
            Dim str As MemoryStream = New MemoryStream
            Dim w As XmlWriter = XmlWriter.Create(str, XMLSet)
            Dim s As StreamReader = New StreamReader(str)
            xs.Serialize(w, objekt, Namespaces)
            str.Position = 0
            Return s.ReadToEnd()
        Catch ex As Exception

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes one job and copies the reply's return and reason onto the request Send, which is
    ''' returned. Keys are compared exactly, without the quote trimming used in
    ''' puss_get_devicecategory.
    ''' </summary>
    Public Shared Function pusf_Job_delete(ByVal _JobID As String, ByVal _user As Account) As Send
        Try
            Dim Send As New Send
            With Send
                .module = "job"
                .action = "delete"
                .user = _user.account
                .pwd = _user.key
                .nozlib = _user.zip
                .jobid = _JobID
            End With
            Dim result As String
            result = pusf_send(_user.url_www, Send)
            Dim splitstring() As String = result.Split(";".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            Dim i As Integer
            For i = 0 To splitstring.Count - 1
                Dim strval() As String = Split(splitstring(i), ":=")
                If strval(0) = "return" Then Send.return = strval(1)
                If strval(0) = "reason" Then Send.reason = strval(1)
            Next
            Return Send
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes every job of the given devices by sending jobid "all" together with deviceid; the
    ''' reply is handled as in pusf_Job_delete.
    ''' </summary>
    Public Shared Function pusf_Job_delete_all(ByVal _user As Account, ByVal _devices As String) As Send
        Try
            Dim Send As New Send
            With Send
                .module = "job"
                .action = "delete"
                .user = _user.account
                .pwd = _user.key
                .nozlib = _user.zip
                .jobid = "all"
                .deviceid = _devices
            End With
            Dim result As String
            result = pusf_send(_user.url_www, Send)
            Dim splitstring() As String = result.Split(";".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            Dim i As Integer
            For i = 0 To splitstring.Count - 1
                Dim strval() As String = Split(splitstring(i), ":=")
                If strval(0) = "return" Then Send.return = strval(1)
                If strval(0) = "reason" Then Send.reason = strval(1)
            Next
            Return Send
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes all task geo-objects in two requests. The first lists them; when its count is
    ''' non-zero and return is -1, StringDeserialisieren turns the numbered reply into objects, and
    ''' their geoobjectid values are joined with commas. The same Send is then switched to action
    ''' "delete" and sends that list. Any exception becomes a Result with return 0 and the message
    ''' as reason, instead of being thrown.
    ''' </summary>
    Public Shared Function pusf_Task_delete_all(ByVal _user As Account) As Result
        Dim Result_ As New Result
        Dim Send As New Send
        Try
            With Send
                .module = "geoobject"
                .action = "list"
                .type = "task"
                .user = _user.account
                .pwd = _user.key
                .nozlib = _user.zip
            End With
            Result_.result = pusf_send(_user.url_www, Send)
            Result_.SetResult()
            If Result_.anzahl <> 0 AndAlso Result_.return = -1 Then
                Dim cnt = Result_.anzahl
                Dim lstresult As New List(Of ResultObjects)
                lstresult = StringDeserialisieren(Result_)
                Dim geoobjectid = ""
                For i As Integer = 0 To lstresult.Count - 1
                    ' The last id gets no trailing comma, so ids 4, 9 and 12 give "4,9,12".
                    If i = lstresult.Count - 1 Then
                        geoobjectid &= lstresult(i).geoobjectid
                    Else
                        geoobjectid &= lstresult(i).geoobjectid & ","
                    End If
                Next
                With Send
                    .action = "delete"
                    .geoobjectid = geoobjectid
                End With
                Result_ = New Result
                Result_.result = pusf_send(_user.url_www, Send)
                Result_.SetResult()
                ' The delete reply gets the count from the list step, so the caller sees how many
                ' tasks the delete covered.
                Result_.anzahl = cnt
                Return Result_
            Else
                Return Result_
            End If
        Catch ex As Exception
            With Result_
                .reason = ex.Message
                .return = 0
            End With
            Return Result_
        End Try
    End Function

    ''' <summary>
    ''' Looks up a job by its uniqueid with count 1 and returns the Send with jobid taken from the
    ''' reply key "jobid1". If that key is missing, or its value is empty, an exception with a fixed
    ''' message is thrown; VB treats an empty string as equal to Nothing.
    ''' </summary>
    Public Shared Function pusf_get_JobID(ByVal _JobID As String, ByVal _user As Account) As Send
        Try
            Dim Send As New Send
            With Send
                .module = "job"
                .action = "list"
                .user = _user.account
                .pwd = _user.key
                .nozlib = _user.zip
                .count = "1"
                .uniqueid = _JobID
            End With
            Dim result As String
            result = pusf_send(_user.url_www, Send)
            Dim RetArray() As String = result.Split(";")
            Dim Ret() As String = Nothing
            If Not RetArray Is Nothing Then
                Dim i As Integer
                For i = 0 To RetArray.Count - 1
                    Ret = Split(RetArray(i), ":=")
                    If Not Ret Is Nothing Then
                        If Ret(0) = "jobid1" Then Send.jobid = Ret(1)
                    End If
                Next
                If Send.jobid = Nothing Then
                    Throw New Exception("Get_JobID - Die Tour-ID wurde nicht gefunden.")
                Else
                    Return Send
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads archived FMS values for one field and device as JSON. from and to are sent only when
    ''' both are given, so a single bound is dropped. An empty reply or a failed mapping returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function pusf_get_fms_archive(ByVal _FMSField As String, ByVal _DeviceID As String, ByVal _user As Account, Optional ByVal _from As String = Nothing, Optional ByVal _to As String = Nothing) As JsonGpsReturnClass.JSON_Return.FMS
        Try
            Dim Send As New Send
            With Send
                .module = "fms"
                .action = "getvalue"
                .user = _user.account
                .pwd = _user.key
                .nozlib = _user.zip
                .deviceid = _DeviceID
                .fmsfield = _FMSField
                .format = "json"
                If Not _from Is Nothing AndAlso Not _to Is Nothing Then
                    .from = _from
                    .to = _to
                End If
            End With
            Dim result As String
            result = pusf_send(_user.url_www, Send)
            If Not result Is Nothing AndAlso Not result Is "" Then
                Dim value As New JsonGpsReturnClass.JSON_Return.FMS
                value = JSONDeserialisieren(Of JsonGpsReturnClass.JSON_Return.FMS)(result, value)
                If Not value Is Nothing Then
                    Return value
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Erhält die aktuellen FMS-Daten von einem Fahrzeug
    ''' </summary>
    ''' <param name="_FMSFields">FMS-Einträge, welche man haben möchte. Vorgabe: ODOMETER_MAX|TRIP_PTO|TRIP_DRIVE|TRIP_IDLE (mit | "oder" verbunden.)</param>
    ''' <param name="_DeviceID">DeviceID von TaltaBex, welche ausgewertet werden soll.</param>
    ''' <param name="_user">TaltaBex-Account</param>
    ''' <returns>Rückgabe mit einem Dictionary Liste der FMS-Daten. Wenn FMS nicht vorhanden oder nicht existent ist, wird es gar nicht mal angezeigt im Dictionary.</returns>
    ''' <remarks></remarks>
    Public Shared Function pusf_get_fms_live(ByVal _FMSFields As String, ByVal _DeviceID As String, ByVal _user As Account) As Dictionary(Of String, Decimal)
        Try
            Dim Send As New Send
            With Send
                .module = "fms"
                .action = "getlive"
                .user = _user.account
                .pwd = _user.key
                .nozlib = _user.zip
                .deviceid = _DeviceID
                .fields = _FMSFields
                .format = "json"
            End With
            Dim result As String
            result = pusf_send(_user.url_www, Send)
            If Not result Is Nothing AndAlso Not result Is "" Then
                ' The reply has to be a JSON object whose first value is itself an object of field
                ' names and values; only that first value is used.
                Dim obj_return As Object = New JavaScriptSerializer().Deserialize(Of Object)(result)
                Dim dic_result As Dictionary(Of String, Object) = New JavaScriptSerializer().Deserialize(Of Dictionary(Of String, Object))(result)
                Dim tok As Dictionary(Of String, Object).ValueCollection = dic_result.Values
                Dim dic_value As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                dic_value = dic_result.Values(0)
                Dim dic_return As Dictionary(Of String, Decimal) = New Dictionary(Of String, Decimal)
                For Each key_value In dic_value
                    Try
                        ' Each value goes through its text form, with points turned into commas,
                        ' before CDec, which suits a culture with "," decimals. A value that will
                        ' not convert is skipped silently, so a missing field and a bad value both
                        ' leave the key out.
                        dic_return.Add(key_value.Key, CDec(key_value.Value.ToString.Replace(".", ",")))
                    Catch ex As Exception
                    End Try
                Next
                Return dic_return
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counts failed attempts in the file name. A plain name is renamed to "GPS_1_name", then
    ''' "GPS_2_name", then "GPS_3_name". On the next failure the marker is cut off, and the file is
    ''' copied to dir_archiv_error as "_name", keeping the underscore that followed the marker, then
    ''' deleted. When active_archiv_error_bool is not True, a GPS_3 file stays where it is.
    ''' </summary>
    Public Shared Sub puss_fail_file(ByVal _fi As FileInfo, ByVal _user As Account, ByVal cls_Emu As Emulation)
        Try
            Dim filename = _fi.Name
            Dim spl_file() As String = Nothing
            Dim renamed As String = Nothing
            ' The markers are searched for anywhere in the name, not only at the start, and only
            ' the text after the first occurrence is kept.
            If filename.IndexOf("GPS_1") > -1 Then
                spl_file = Split(filename, "GPS_1")
                renamed = "GPS_2" & spl_file(1)
                Rename(_fi.FullName, System.IO.Path.Combine(_fi.DirectoryName, renamed))
            ElseIf filename.IndexOf("GPS_2") > -1 Then
                spl_file = Split(filename, "GPS_2")
                renamed = "GPS_3" & spl_file(1)
                Rename(_fi.FullName, System.IO.Path.Combine(_fi.DirectoryName, renamed))
            ElseIf filename.IndexOf("GPS_3") > -1 Then
                spl_file = Split(filename, "GPS_3")
                renamed = spl_file(1)
                If cls_Emu.active_archiv_error_bool = True Then
                    FileCopy(_fi.FullName, System.IO.Path.Combine(cls_Emu.dir_archiv_error, renamed))
                    Kill(_fi.FullName)
                ElseIf cls_Emu.active_archiv_error_bool = True Then
                    FileCopy(_fi.FullName, System.IO.Path.Combine(cls_Emu.dir_archiv_error, renamed))
                    Kill(_fi.FullName)
                End If
            Else
                renamed = "GPS_1_" & _fi.Name
                Rename(_fi.FullName, System.IO.Path.Combine(_fi.DirectoryName, renamed))
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Path of _name in the success archive of the emulation. When a file of that name is already
    ''' archived, the name gets a prefix of the current short date and long time, with dots and
    ''' colons stripped, joined to it by "_", so the earlier file is kept. The exact text depends on
    ''' the current culture.
    ''' </summary>
    Public Shared Function pusf_archive_success_path(ByVal cls_Emu As Emulation, ByVal _name As String) As String
        Dim target As String = System.IO.Path.Combine(cls_Emu.dir_archiv_success, _name)
        If System.IO.File.Exists(target) Then
            target = System.IO.Path.Combine(cls_Emu.dir_archiv_success, Now.ToShortDateString.Replace(".", "") & "_" & Now.ToLongTimeString.Replace(":", "") & "_" & _name)
        End If
        Return target
    End Function

    ''' <summary>
    ''' _path as it is while no file of that name exists; else the same name with "_" and _id
    ''' before the extension, so the earlier file is kept. "Freitext_12_0101.imp" with id 7 becomes
    ''' "Freitext_12_0101_7.imp".
    ''' </summary>
    Public Shared Function pusf_path_with_id_if_taken(ByVal _path As String, ByVal _id As String) As String
        If Not System.IO.File.Exists(_path) Then Return _path
        Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(_path), System.IO.Path.GetFileNameWithoutExtension(_path) & "_" & _id & System.IO.Path.GetExtension(_path))
    End Function

    ''' <summary>
    ''' A value with "<" or ">" goes into a CDATA section, others stay as they are, instead of an
    ''' entity such as "&lt;".
    ''' </summary>
    Public Shared Function pusf_xml_cdata(ByVal _value As String) As String
        ' Nothing and text without angle brackets are returned unchanged; "&" alone does not lead
        ' to a CDATA section.
        If _value Is Nothing OrElse _value.IndexOfAny("<>".ToCharArray) = -1 Then Return _value
        Return "<![CDATA[" & _value & "]]>"
    End Function

    ''' <summary>
    ''' Returns the UTC form of _date as culture-formatted text. The default Date value is treated
    ''' as "no date" and gives Nothing. TimeZone.CurrentTimeZone treats a date of Unspecified kind
    ''' as local time and returns a date of Utc kind unchanged.
    ''' </summary>
    Public Shared Function pusf_Date_to_UTC(ByVal _date As DateTime) As String
        Try
            If Not _date = New Date Then
                Return TimeZone.CurrentTimeZone.ToUniversalTime(_date).ToString
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Marks a job status as read and copies return and reason from the reply onto the returned
    ''' Send.
    ''' </summary>
    Public Shared Function pusf_mark_order_as_read(ByVal _jobstatusid As String, ByVal _user As Account) As Send
        Dim Send As New Send
        Try
            With Send
                .module = "job"
                .action = "readstatus"
                .user = _user.account
                .pwd = _user.key
                .jobstatusid = _jobstatusid
                .nozlib = _user.zip
            End With
            Dim result As String
            result = pusf_send(_user.url_www, Send)

            Dim splitstring() As String = result.Split(";".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            Dim i As Integer
            For i = 0 To splitstring.Count - 1
                Dim strval() As String = Split(splitstring(i), ":=")
                If strval(0) = "return" Then Send.return = strval(1)
                If strval(0) = "reason" Then Send.reason = strval(1)
            Next
            Return Send
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Requests a job's extensions as JSON and returns the raw reply text, which
    ''' pusf_get_orderstate maps.
    ''' </summary>
    Public Shared Function pusf_get_order_extensions(ByVal _jobid As String, ByVal _user As Account) As String
        Try
            Dim Send As New Send
            With Send
                .module = "job"
                .action = "get"
                .user = _user.account
                .pwd = _user.key
                .nozlib = _user.zip
                .mode = "extensions"
                .jobid = _jobid
                .format = "json"
            End With
            Dim result As String
            result = pusf_send(_user.url_www, Send)
            Return result
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Rewrites a file in place, with umlauts, "ß" and "&amp;" replaced through pusf_Regex_Replace.
    ''' It is read and written with Encoding.Default, so the file keeps its ANSI encoding. The whole
    ''' text is held in memory. The reader is disposed before the writer opens the same path, which
    ''' the writer needs in order to get write access.
    ''' </summary>
    Public Shared Sub pusf_replace_invalid_data(ByVal fi As FileInfo)
        Dim str As String
        Try
            Dim sr As System.IO.StreamReader = New System.IO.StreamReader(fi.FullName, System.Text.Encoding.Default)
            str = sr.ReadToEnd()
            sr.Dispose()
            pusf_Regex_Replace(str)
            Dim sr_o As New System.IO.StreamWriter(fi.FullName, False, System.Text.Encoding.Default)
            sr_o.Write(str)
            sr_o.Dispose()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same rewrite, but the text is written back in enc, so a file read as ANSI can be converted;
    ''' pusf_fill_columnlist_from_csv passes UTF-8 here.
    ''' </summary>
    Public Shared Sub pusf_replace_invalid_data(ByVal fi As FileInfo, ByVal enc As System.Text.Encoding)
        Dim str As String
        Try
            Dim sr As System.IO.StreamReader = New System.IO.StreamReader(fi.FullName, System.Text.Encoding.Default)
            str = sr.ReadToEnd()
            sr.Dispose()
            pusf_Regex_Replace(str)
            Dim sr_o As New System.IO.StreamWriter(fi.FullName, False, enc)
            sr_o.Write(str)
            sr_o.Dispose()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same rewrite for a file that is UTF-8 both when read and when written.
    ''' </summary>
    Public Shared Sub pusf_replace_invalid_data_utf_8(ByVal fi As FileInfo)
        Dim str As String
        Try
            Dim sr As System.IO.StreamReader = New System.IO.StreamReader(fi.FullName, System.Text.Encoding.UTF8)
            str = sr.ReadToEnd()
            sr.Dispose()
            pusf_Regex_Replace(str)
            Dim sr_o As New System.IO.StreamWriter(fi.FullName, False, System.Text.Encoding.UTF8)
            sr_o.Write(str)
            sr_o.Dispose()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Transliterates German umlauts and "ß" to two-letter forms and replaces "&amp;" with " und ".
    ''' It changes str through ByRef and also returns it. The patterns hold no regex metacharacters,
    ''' so each works as a plain text replace: "Grün &amp; Weiß" becomes "Gruen  und  Weiss".
    ''' </summary>
    Public Shared Function pusf_Regex_Replace(ByRef str As String) As String
        Try
            ' str <> Nothing is also False for an empty string, so "" returns Nothing while str
            ' stays "".
            If str <> Nothing Then
                str = Regex.Replace(str, "ß", "ss")
                str = Regex.Replace(str, "ü", "ue")
                str = Regex.Replace(str, "Ü", "Ue")
                str = Regex.Replace(str, "ä", "ae")
                str = Regex.Replace(str, "Ä", "Ae")
                str = Regex.Replace(str, "ö", "oe")
                str = Regex.Replace(str, "Ö", "Oe")
                str = Regex.Replace(str, "&", " und ")
                Return str
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Maps JSON text to a new object of objekt's runtime type with DataContractJsonSerializer,
    ''' after turning the text into bytes with Encoding.Default. Any failure yields Nothing, a
    ''' Nothing objekt included; Nothing is the default value when T is a value type.
    ''' </summary>
    Public Shared Function JSONDeserialisieren(Of T)(ByVal jsonString As String, ByVal objekt As T) As T
        Dim str As MemoryStream = Nothing
        Try
            Dim objt As Type = objekt.GetType
            Dim xs As Runtime.Serialization.Json.DataContractJsonSerializer = New Runtime.Serialization.Json.DataContractJsonSerializer(objt)
            str = New MemoryStream(System.Text.Encoding.Default.GetBytes(jsonString))
            Dim ret As T = CType(xs.ReadObject(str), T)
            Return ret
        Catch ex As Exception
            Return Nothing
        Finally
            If Not str Is Nothing Then
                str.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Maps a timesheet reply. The top-level object is converted to a Timesheet, and then count + 1
    ''' detail entries are added from its children. Any failure, including too few children, returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function JSONDeserialisierenFMS(ByVal jsonString As String, ByVal objekt As JsonGpsReturnClass.JSON_Return.Timesheet) As JsonGpsReturnClass.JSON_Return.Timesheet
        Dim str As MemoryStream = Nothing
        Try
            Dim objt As Type = objekt.GetType
            Dim value As New JsonGpsReturnClass.JSON_Return.Timesheet
            Dim o As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(jsonString)
            Dim lst_children = o.Children.ToList
            value = o.ToObject(objt)
            For intDaten As Integer = 1 To CType(value.count, Integer) + 1
                ' lst_children is a List, so the string index is converted back to an Integer and
                ' picks children by position, 1 through count + 1, rather than properties by name;
                ' position 0 is never read. Each child is a property whose first child, its value,
                ' is converted to TimesheetDetail. With count 2, positions 1, 2 and 3 are read.
                Dim res = lst_children(intDaten.ToString).Children.ToList
                Dim res0 As New JsonGpsReturnClass.JSON_Return.TimesheetDetail
                Dim objt1 As Type = res0.GetType
                res0 = res(0).ToObject(objt1)
                value.TimesheetDetail.Add(res0)
            Next
            Return value
        Catch ex As Exception
            Return Nothing
        Finally
            If Not str Is Nothing Then
                str.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Turns a numbered key:=value reply into objects. For each item i from 1 to anzahl, every
    ''' public property of ResultObjects takes the value whose key equals the property name followed
    ''' by i. Keys are compared exactly, so "geoobjectid1" never matches "geoobjectid12". String
    ''' properties take the text, Integer properties its CInt value and others the raw text, and a
    ''' value that does not fit is skipped. Any other failure returns Nothing.
    ''' </summary>
    Public Shared Function StringDeserialisieren(ByVal ValObject As Result) As List(Of ResultObjects)
        Dim lst = New List(Of ResultObjects)
        Dim Split() As String
        Try
            Split = ValObject.result.Split(";")
            For i As Integer = 1 To ValObject.anzahl
                Dim ZielObjekt As New ResultObjects
                For Each pinfo In ZielObjekt.GetType.GetProperties
                    For Each value In Split
                        ' ":=" becomes ";" so a single Split yields key and value. A value that
                        ' itself contained ":=" is cut at that point, and only its first part is
                        ' used.
                        Dim spl() As String = value.Replace(":=", ";").Split(";")
                        If pinfo.Name & i.ToString = spl(0).ToString Then
                            Dim split1 As Object = spl(1)
                            Try
                                If pinfo.PropertyType.Name = "String" Then
                                    pinfo.SetValue(ZielObjekt, (split1.ToString))
                                ElseIf pinfo.PropertyType.Name = "Integer" OrElse pinfo.PropertyType.Name = "Int32" Then
                                    pinfo.SetValue(ZielObjekt, CInt(split1))
                                Else
                                    pinfo.SetValue(ZielObjekt, split1)
                                End If
                            Catch ex As Exception
                                Dim message = ex.Message & pinfo.Name
                            End Try
                        End If
                    Next
                Next
                lst.Add(ZielObjekt)
            Next
            Return lst
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists one device's messages from a ";"-separated reply. The first pass reads return and
    ''' anzahl and takes the message count from the "anz2" key. The second pass starts after that
    ''' key and collects id, daten, ts and gel for each numbered message. The "gel" key closes a
    ''' message and advances the number, so each message needs its gel entry, and collection stops
    ''' once the announced count is reached.
    ''' </summary>
    Public Shared Function pusf_Message_From_Device(ByVal user As Account, ByVal device As String, ByVal mode As String, Optional ByVal newOnly As String = "1", Optional ByVal maxCount As String = "1000") As List(Of Send)
        Try
            Dim Send As New Send
            With Send
                .module = "message"
                .action = "list"
                .user = user.account
                .pwd = user.key
                .deviceid = device
                .nozlib = user.zip
                .mode = mode
                .maxcount = maxCount
                .newonly = newOnly
            End With
            Dim result As String
            result = pusf_send(user.url_www, Send)
            Dim value As New List(Of Send)
            Dim Values As New List(Of String)
            Dim return_ As Integer = 0
            Dim anzahl_ As Integer = 1
            Dim valupos_ As Integer = 0
            Dim utf8_ As Integer = 0
            Dim myVar As String = Nothing
            If Not result Is Nothing Then
                Dim myArray = result.Split(";")
                For i As Integer = 0 To myArray.Count - 1
                    ' Keys are found by substring, not exact comparison, so the first segment
                    ' whose key or value contains "return" is taken.
                    If myArray(i).IndexOf("return") > -1 Then
                        Send.return = Split(myArray(i), ":=")(1)
                    ElseIf myArray(i).IndexOf("anzahl") > -1 Then
                        Send.anzahl = Split(myArray(i), ":=")(1)
                    ElseIf myArray(i).IndexOf("anz2") > -1 Then
                        return_ = Split(myArray(i), ":=")(1)
                        valupos_ = i + 1
                        ' When "anz2" never appears, the count stays 0 and the second pass starts
                        ' at segment 0. It then stops after the first completed message, because 2
                        ' > 0.
                        Exit For
                    End If
                Next
                Dim Send_ = New Send
                For i As Integer = valupos_ To myArray.Count - 1
                    If myArray(i).IndexOf("id" & anzahl_) > -1 Then
                        Send_.messageid = Split(myArray(i), ":=")(1)
                    ElseIf myArray(i).IndexOf("daten" & anzahl_) > -1 Then
                        Send_.data = Split(myArray(i), ":=")(1)
                    ElseIf myArray(i).IndexOf("ts" & anzahl_) > -1 Then
                        Send_.ts = Split(myArray(i), ":=")(1)
                    ElseIf myArray(i).IndexOf("gel" & anzahl_) > -1 Then
                        Send_.isread = Split(myArray(i), ":=")(1)
                        value.Add(Send_)
                        anzahl_ += 1
                        If anzahl_ > return_ Then Exit For
                        Send_ = New Send
                    End If
                Next

                For Each Send1 In value
                    Send1.data = Send1.data.Replace("@@4@@", ":")
                    ' Everything up to and including the first "utf8", in any letter case, is cut
                    ' off: "xxutf8Hello" gives index 2 + 4 = 6 and keeps "Hello". Without that
                    ' marker IndexOf is -1, so the first three characters are dropped instead and
                    ' "abcdef" becomes "def".
                    utf8_ = Send1.data.ToLower.IndexOf("utf8") + 4
                    myVar = Send1.data.Substring(utf8_)
                    Send1.data = myVar
                Next

                Return value
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Requests job status changes as JSON, with the format overridable, and maps the reply to
    ''' JSON_Return; a reply that fails to map returns Nothing. The device id goes in the device
    ''' field, not in deviceid as in the other requests here.
    ''' </summary>
    Public Shared Function pusf_get_orderstate_jsonObject(ByVal user As Account, ByVal _mode As String, Optional ByVal _jobId As String = Nothing, Optional ByVal _device_id As String = Nothing, Optional ByVal _format As String = Nothing, Optional ByVal _from As String = Nothing) As JsonGpsReturnClass.JSON_Return
        Try
            Dim Send As New Send
            With Send
                .module = "job"
                .action = "getstatus"
                .user = user.account
                .pwd = user.key
                .nozlib = user.zip
                .mode = _mode
                .format = "json"
                If Not _jobId Is Nothing Then .jobid = _jobId
                If Not _device_id Is Nothing Then .device = _device_id
                If Not _format Is Nothing Then .format = _format
                If Not _from Is Nothing Then .from = _from
            End With
            Dim result As String
            result = pusf_send(user.url_www, Send)
            Dim value As New JsonGpsReturnClass.JSON_Return
            value = JSONDeserialisieren(Of JsonGpsReturnClass.JSON_Return)(result, value)
            Return value
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Writes an entry to the Windows event log under the application's title as source,
    ''' registering that source in LogName first when it is missing. SourceExists and
    ''' CreateEventSource may need administrative rights while the source is not yet registered, and
    ''' their failures are rethrown. Returns True after writing.
    ''' </summary>
    Public Shared Function pusf_WriteToEventLog(ByVal Entry As String, Optional ByVal EventType As EventLogEntryType = EventLogEntryType.Information, Optional ByVal LogName As String = "Application") As Boolean
        Dim appName As String
        appName = My.Application.Info.Title
        Dim objEventLog As New EventLog()

        Try
            'Register the App as an Event Source
            If Not EventLog.SourceExists(appName) Then

                EventLog.CreateEventSource(appName, LogName)

            End If

            objEventLog.Source = appName

            'WriteEntry is overloaded; this is one
            'of the simpler versions

            objEventLog.WriteEntry(Entry, EventType)

            Return True

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Copies an object graph by serialising it with BinaryFormatter into memory and reading it
    ''' back. Every type in the graph must therefore be marked serializable, and the result shares
    ''' no references with orig. A Nothing input returns Nothing without serialising. orig is passed
    ''' ByRef but not changed.
    ''' </summary>
    Public Shared Function pusf_DeepClone(Of T)(ByRef orig As T) As T
        Try
            If ReferenceEquals(orig, Nothing) Then
                Return Nothing
            End If
            Dim binFmt As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            Dim mStream As New System.IO.MemoryStream()
            binFmt.Serialize(mStream, orig)
            mStream.Seek(0, System.IO.SeekOrigin.Begin)
            Return CType(binFmt.Deserialize(mStream), T)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Creates dir_talnotix with ALLOUT, LOG, LOG\ToGPS and ARCHIVES. For each appliance it creates the
    ''' appliance folder with IN, OUT and IN\TEMPIN. Returns True or throws.
    ''' </summary>
    Public Shared Function pusf_DirectoryMakeStructure(ByVal cls_GPS As TaltaBex) As Boolean
        Try
            If Not IO.Directory.Exists(cls_GPS.User.dir_talnotix) Then
                IO.Directory.CreateDirectory(cls_GPS.User.dir_talnotix)
            End If
            If Not IO.Directory.Exists(System.IO.Path.Combine(cls_GPS.User.dir_talnotix, "ALLOUT")) Then
                IO.Directory.CreateDirectory(System.IO.Path.Combine(cls_GPS.User.dir_talnotix, "ALLOUT"))
            End If
            If Not IO.Directory.Exists(System.IO.Path.Combine(cls_GPS.User.dir_talnotix, "LOG")) Then
                IO.Directory.CreateDirectory(System.IO.Path.Combine(cls_GPS.User.dir_talnotix, "LOG"))
            End If
            If Not IO.Directory.Exists(System.IO.Path.Combine(cls_GPS.User.dir_talnotix, "LOG\ToGPS")) Then
                IO.Directory.CreateDirectory(System.IO.Path.Combine(cls_GPS.User.dir_talnotix, "LOG\ToGPS"))
            End If
            If Not IO.Directory.Exists(System.IO.Path.Combine(cls_GPS.User.dir_talnotix, "ARCHIVES")) Then
                IO.Directory.CreateDirectory(System.IO.Path.Combine(cls_GPS.User.dir_talnotix, "ARCHIVES"))
            End If
            ' Each appliance path is created as given, even when it lies outside dir_talnotix,
            ' together with IN, OUT and IN\TEMPIN.
            For i As Integer = 0 To cls_GPS.ApplianceList.Count - 1
                With cls_GPS.ApplianceList(i)
                    If Not IO.Directory.Exists(.path) Then
                        IO.Directory.CreateDirectory(.path)
                    End If
                    If Not IO.Directory.Exists(System.IO.Path.Combine(.path, "IN")) Then
                        IO.Directory.CreateDirectory(System.IO.Path.Combine(.path, "IN"))
                    End If
                    If Not IO.Directory.Exists(System.IO.Path.Combine(.path, "OUT")) Then
                        IO.Directory.CreateDirectory(System.IO.Path.Combine(.path, "OUT"))
                    End If
                    If Not IO.Directory.Exists(System.IO.Path.Combine(.path, "IN", "TEMPIN")) Then
                        IO.Directory.CreateDirectory(System.IO.Path.Combine(.path, "IN", "TEMPIN"))
                    End If
                End With
            Next
            '###### gelöschte Fahrzeuge archivieren
            Dim isValue As Integer = 0
            ' Any folder directly under dir_talnotix that is not an appliance path, ALLOUT, LOG,
            ' ARCHIVES or " GROUPOUT" is taken for a removed vehicle and moved to ARCHIVES under its
            ' own name.
            ' The comparison is exact and case-sensitive. A new top-level folder must be added to
            ' this check, or it is moved away on the next run.
            For Each SourceDir In IO.Directory.GetDirectories(cls_GPS.User.dir_talnotix)
                ' isValue counts matches for the current folder. It is reset for each folder, and
                ' any non-zero value keeps the folder in place.
                isValue = 0
                For i = 0 To cls_GPS.ApplianceList.Count - 1
                    ' The comparison is plain string equality. An appliance path only matches when
                    ' it was built from the same dir_talnotix text, as pusf_get_ApplianceList
                    ' builds it.
                    If cls_GPS.ApplianceList(i).path = SourceDir Then
                        isValue += 1
                    End If
                Next
                If SourceDir = System.IO.Path.Combine(cls_GPS.User.dir_talnotix, "ALLOUT") Or SourceDir = System.IO.Path.Combine(cls_GPS.User.dir_talnotix, "LOG") Or SourceDir = System.IO.Path.Combine(cls_GPS.User.dir_talnotix, "ARCHIVES") Or SourceDir = System.IO.Path.Combine(cls_GPS.User.dir_talnotix, " GROUPOUT") Then
                    isValue = 1
                End If
                ' An error while archiving one folder is swallowed, so the remaining folders are
                ' still checked.
                Try
                    If isValue = 0 Then
                        Dim index = SourceDir.LastIndexOf(System.IO.Path.DirectorySeparatorChar)
                        Dim destinationDirectory = System.IO.Path.Combine(cls_GPS.User.dir_talnotix, "ARCHIVES", SourceDir.Substring(index + 1))
                        If IO.Directory.Exists(destinationDirectory) Then
                            Dim FilesArray As String()
                            FilesArray = IO.Directory.GetFiles(destinationDirectory)
                            For Each fPath As String In FilesArray
                                Dim fi1 = New FileInfo(System.IO.Path.Combine(destinationDirectory, fPath))
                                fi1.CopyTo(System.IO.Path.Combine(destinationDirectory, fPath))
                            Next
                        Else
                            ' Only when ARCHIVES has no folder of that name is the whole folder
                            ' moved there with its contents. Source and target share the same
                            ' drive, which Directory.Move requires.
                            IO.Directory.Move(SourceDir, destinationDirectory)
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next
            '-------------------------- Falls Gruppe gewählt wurde anlegen: 
            Try
                ' The group folder name begins with a space, and the exclusion above uses the same
                ' spelling, so the two must change together. Category folders are created one per
                ' catpath, only when DeviceGroups is "1", and failures here are ignored.
                Dim sourcedir = System.IO.Path.Combine(cls_GPS.User.dir_talnotix, " GROUPOUT")
                If cls_GPS.User.DeviceGroups = "1" Then
                    If Not IO.Directory.Exists(sourcedir) Then
                        IO.Directory.CreateDirectory(sourcedir)
                    End If
                    For Each itm In cls_GPS.DeviceCategoryList
                        If Not IO.Directory.Exists(System.IO.Path.Combine(sourcedir, itm.catpath)) Then
                            IO.Directory.CreateDirectory(System.IO.Path.Combine(sourcedir, itm.catpath))
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Decodes Base64 and maps the bytes with Encoding.Default. Invalid Base64 or Nothing throws,
    ''' and the exception is rethrown, unlike FromBase64 at the end of this class, which returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function pusf_FromBase64(ByVal sText As String) As String
        Try
            Dim bData() As Byte = Convert.FromBase64String(sText)
            Return System.Text.Encoding.Default.GetString(bData)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Extracts the text between the last "(" and the next ")" after it, so "C:\x\Truck (A) (4711)"
    ''' gives "4711". With no "(", LastIndexOf gives -1 and Substring(0) keeps the whole path. When
    ''' no ")" follows, Left gets -1 and throws, and the whole path is returned.
    ''' </summary>
    Public Shared Function pusf_device_from_path(ByVal _path As String) As String
        Try
            Dim strging As String = _path.Substring(_path.LastIndexOf("(") + 1)
            Return Left(strging, strging.IndexOf(")"))
        Catch ex As Exception
            Return _path
        End Try
    End Function

    ''' <summary>
    ''' Returns the MD5 of the text's Encoding.Default bytes as 32 uppercase hex digits, with the
    ''' dashes of BitConverter's output removed. Nothing or an empty string gives Nothing, not the
    ''' hash of zero bytes.
    ''' </summary>
    Public Shared Function pusf_Md5(ByVal TextToHash As String) As String
        Try
            If TextToHash Is Nothing OrElse TextToHash.Length = 0 Then Return Nothing

            Dim Md5Value As String = Nothing

            Dim Md5 As MD5 = New MD5CryptoServiceProvider

            Dim TextToHashBytes = System.Text.Encoding.Default.GetBytes(TextToHash)

            Dim ByteArr = Md5.ComputeHash(TextToHashBytes)

            Dim md5v = BitConverter.ToString(ByteArr)

            Md5Value = md5v.Replace("-", "")

            Return Md5Value
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks credentials with a single request. nozlib is fixed to "1" so the reply comes as plain
    ''' text. Only return is copied onto the returned Send, and the other methods here treat -1 as
    ''' success.
    ''' </summary>
    Public Shared Function pusf_account_test(ByVal _account As String, ByVal _key As String, ByVal url_www As String) As Send
        Try
            Dim Send As New Send
            With Send
                .module = "gpsaccounts"
                .action = "get"
                .user = _account
                .pwd = _key
                .nozlib = "1"
            End With
            Dim result As String
            result = pusf_send(url_www, Send)

            Dim splitstring() As String = result.Split(";")
            Dim strval() As String = Nothing

            For Each value In splitstring
                strval = Split(value, ":=")
                If strval(0) = "return" Then Send.return = strval(1)
            Next
            Return Send
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads or sets update information. Without _talnotix, an empty form is posted to url_version
    ''' plus a fixed read script. With it, its five fields are posted to a set script instead. The
    ''' JSON reply's version, art, url, username and password keys are copied into a new Updater;
    ''' missing keys stay unset and unknown keys are ignored.
    ''' </summary>
    Public Shared Function pusf_talnotix(ByVal user As Account, Optional ByVal _talnotix As Updater = Nothing) As Updater
        Dim Talnotix1 = New Updater
        Dim result As String
        Dim url As String = Nothing
        Dim webclient = New Dictionary(Of String, String)
        Try
            If _talnotix Is Nothing Then
                url = user.url_version & "currentversion.php"
            Else
                With _talnotix
                    webclient.Add("version", .ftp_version)
                    webclient.Add("art", .ftp_art)
                    webclient.Add("url", .ftp_url)
                    webclient.Add("username", .ftp_user)
                    webclient.Add("password", .ftp_key)
                    url = user.url_version & "currentversionset.php?"
                End With
            End If
            result = prsf_GetData(url, webclient)
            Dim o As Newtonsoft.Json.Linq.JObject
            If Not result Is Nothing Then
                o = Newtonsoft.Json.Linq.JObject.Parse(result)
                With Talnotix1
                    For Each val As KeyValuePair(Of String, Newtonsoft.Json.Linq.JToken) In o
                        If val.Key = "version" Then .ftp_version = val.Value
                        If val.Key = "art" Then .ftp_art = val.Value
                        If val.Key = "url" Then .ftp_url = val.Value
                        If val.Key = "username" Then .ftp_user = val.Value
                        If val.Key = "password" Then .ftp_key = val.Value
                    Next
                End With
                Return Talnotix1
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' ### get.Devicelist
    ''' Liste an alle Fahrzeuge, welche dem User freigegeben sind.
    ''' </summary>
    ''' <param name="user"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function pusf_get_ApplianceList(ByVal user As Account) As List(Of Appliance)
        Dim Send As New Send
        Try
            With Send
                .module = "devices"
                .action = "list"
                .mode = "cars"
                .user = user.account
                .pwd = user.key
                .product = ""
                .deviceid = ""
                .catid = ""
                .nozlib = user.zip
            End With
            Dim result As String
            result = pusf_send(user.url_www, Send)
            If result Is Nothing Then
                Return Nothing
            End If
            ' The reply is a ";"-separated list of key:=value pairs. return, reason and anzahl are
            ' read first, and the numbered name and id keys are read per item below.
            Dim splitstring() As String = result.Split(";")
            'Daten prüfen einschränken und in Befehlszeile speichern!
            For i As Integer = 0 To splitstring.Count - 1
                Dim strval() As String = Split(splitstring(i), ":=")
                If strval(0) = "return" Then Send.return = strval(1)
                If strval(0) = "reason" Then Send.reason = strval(1)
                If strval(0) = "anzahl" Then Send.anzahl = strval(1)
            Next
            '---> zurückzuschickende Werte returned: 0 wenn nicht erfolgreich, anzahl = Anzahl der zurückzuschickenden Objekte
            Dim Vehicle As Appliance
            Dim Ret_lst = New List(Of Appliance)
            ' Only return -1 with a positive anzahl is accepted. Anything else throws an exception
            ' carrying the server's reason, including an account with no vehicles.
            If Send.return = -1 And Send.anzahl > 0 Then
                For i As Integer = 1 To Send.anzahl
                    Vehicle = New Appliance
                    ' For each item number the whole reply is scanned again, so the work grows
                    ' with items times segments. "?" in a name becomes "_" before the folder name
                    ' is built.
                    For i1 As Integer = 0 To splitstring.Count - 1
                        Dim strval() As String = Split(splitstring(i1), ":=")
                        If strval(0) = "name" & i.ToString Then Vehicle.name = strval(1).ToString.Replace("?", "_")
                        If strval(0) = "id" & i.ToString Then Vehicle.id = strval(1)
                    Next
                    ' The folder name is "name (id)" with path-invalid characters removed: name
                    ' "Truck 1" with id "4711" gives "<dir_talnotix>\Truck 1 (4711)". Parentheses
                    ' inside the name are kept, and pusf_device_from_path uses the last '('.
                    Dim path = String.Format("{0} ({1})", Regex.Replace(Vehicle.name, "[\\/:*?""<>|]", String.Empty), Regex.Replace(Vehicle.id, "[\\/:*?""<>|]", String.Empty))
                    Vehicle.path = System.IO.Path.Combine(user.dir_talnotix, path)
                    Ret_lst.Add(Vehicle)
                Next
            Else
                Throw New Exception(Send.reason)
            End If
            Return Ret_lst
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' ### get.vehiclelist
    ''' </summary>
    ''' <param name="user"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function pusf_get_VehicleList(ByVal user As Account, ByVal filename As String) As Vehiclelist
        Try
            Dim pfad As String = System.IO.Path.Combine(user.dir_config, filename)
            Dim Daten As New Vehiclelist
            If System.IO.File.Exists(pfad) Then
                ' A file with the older Devicelist root is rewritten to Vehiclelist before it is
                ' read. prsf_replace_vehiclelist either returns True or throws, so deserialisation
                ' runs for every existing file.
                If prsf_replace_vehiclelist(pfad) Then
                    Daten = pusf_default_Deserialisieren(pfad, Daten)
                End If
            Else
                ' A missing file is created holding an empty list, and that same empty list is
                ' returned.
                pusf_default_Serialisieren(pfad, Daten)
            End If
            Return Daten
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' ### get.unittranslationlist
    ''' </summary>
    ''' <param name="user"></param>
    ''' <param name="filename"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function pusf_get_UnitTranslationList(ByVal user As Account, ByVal filename As String) As UnitTranslationList
        Try
            Dim pfad As String = System.IO.Path.Combine(user.dir_config, filename)
            Dim Daten As New UnitTranslationList
            If System.IO.File.Exists(pfad) Then
                ' Same load-or-create pattern as the vehicle list, without the migration step; an
                ' existing file that fails to deserialise throws.
                Daten = pusf_default_Deserialisieren(pfad, Daten)
            Else
                pusf_default_Serialisieren(pfad, Daten)
            End If
            Return Daten
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' ### get.devicelist -> ersetze Devicelist mit Vehiclelist in der gespeicherten Konfig
    ''' </summary>
    ''' <param name="_path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function prsf_replace_vehiclelist(ByVal _path As String) As Boolean
        Try
            Dim readXML As String = Nothing
            Dim docxml = New XmlDocument()
            docxml.Load(_path)
            Dim root As XmlNode = docxml.DocumentElement
            ' Only a document whose root is Devicelist is changed. The rename is a plain text
            ' replace of the exact tags, so a root tag with attributes would not match. Files
            ' written by pusf_default_Serialisieren carry no namespace attributes on the root.
            If (root.SelectSingleNode("/Devicelist") IsNot Nothing) Then
                readXML = docxml.OuterXml.ToString
                readXML = readXML.Replace("<Devicelist>", "<Vehiclelist>")
                readXML = readXML.Replace("</Devicelist>", "</Vehiclelist>")
                readXML = readXML.Replace("<Devices>", "<Vehicles>")
                readXML = readXML.Replace("</Devices>", "</Vehicles>")
                Dim ms As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(readXML))
                docxml.Load(ms)
                ' Reloading parses the renamed text, and docxml.Save then overwrites the original
                ' file.
                docxml.Save(_path)
            End If
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' ### get.stationstatelist
    ''' Hier werden Adressen / Kundennummern-Liste gespeichert.
    ''' </summary>
    ''' <param name="user"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function pusf_get_StationStateList(ByVal user As Account, ByVal filename As String) As Stationlist
        Try
            Dim pfad As String = System.IO.Path.Combine(user.dir_config, filename)
            Dim Daten As New Stationlist
            If System.IO.File.Exists(pfad) Then
                Daten = pusf_default_Deserialisieren(pfad, Daten)
            Else
                pusf_default_Serialisieren(pfad, Daten)
            End If
            Return Daten
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' ### get FMSStatusList
    ''' </summary>
    ''' <param name="user"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function pusf_get_FMSStatusList(ByVal user As Account, ByVal filename As String) As FMSStatuslist
        Try
            Dim pfad As String = System.IO.Path.Combine(user.dir_config, filename)
            Dim Daten As New FMSStatuslist
            If System.IO.File.Exists(pfad) Then
                Daten = pusf_default_Deserialisieren(pfad, Daten)
            Else
                pusf_default_Serialisieren(pfad, Daten)
            End If
            Return Daten
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' ### get.status -> all vehicles/devices
    ''' </summary>
    ''' <param name="user"></param>
    ''' <param name="filename"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function pusf_get_Status(ByVal user As Account, ByVal filename As String) As VehiclelistWithExtensions
        Try
            Dim pfad As String = System.IO.Path.Combine(user.dir_config, filename)
            Dim Daten As New VehiclelistWithExtensions
            If System.IO.File.Exists(pfad) Then
                Daten = pusf_default_Deserialisieren(pfad, Daten)
            Else
                pusf_default_Serialisieren(pfad, Daten)
            End If
            Return Daten
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' ### Get.Tourstatelist
    ''' Hier kann man die TaltaBex TourID und die Emulation ID bestimmen.
    ''' </summary>
    ''' <param name="user"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function pusf_get_TourStateList(ByVal user As Account, ByVal filename As String) As Tourlist
        Try
            Dim pfad As String = System.IO.Path.Combine(user.dir_config, filename)
            Dim Daten As New Tourlist
            If System.IO.File.Exists(pfad) Then
                Daten = pusf_default_Deserialisieren(pfad, Daten)
            Else
                pusf_default_Serialisieren(pfad, Daten)
            End If
            Return Daten
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' ### Get.Orderstatelist
    ''' Hier kann man die TaltaBex AuftragsID und die Emulation ID bestimmen.
    ''' </summary>
    ''' <param name="user"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function pusf_get_OrderStateList(ByVal user As Account, ByVal filename As String) As Orderlist
        Try
            Dim pfad As String = System.IO.Path.Combine(user.dir_config, filename)
            Dim Daten As New Orderlist
            If System.IO.File.Exists(pfad) Then
                Daten = pusf_default_Deserialisieren(pfad, Daten)
            Else
                pusf_default_Serialisieren(pfad, Daten)
            End If
            Return Daten
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' ### Get.EmulationConfig
    ''' Eigenschaften der Emulation auslesen.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function pusf_get_EmulationConfig(ByVal user As Account, ByVal filename As String) As Emulation
        Try
            Dim pfad As String = System.IO.Path.Combine(user.dir_config, filename)
            Dim Daten As New Emulation
            If System.IO.File.Exists(pfad) Then
                Daten = pusf_default_Deserialisieren(pfad, Daten)
            Else
                ' The defaults are filled from the account and written to the file, so later loads
                ' read the file instead.
                puss_fill_emulation_default(Daten, user)
                pusf_default_Serialisieren(pfad, Daten)
            End If
            Return Daten
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' ### Get.EmulationTypeConfig
    ''' Emulationstypen auslesen.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function pusf_get_Emulation_Type_Config(ByVal user As Account, ByVal filename As String) As List(Of emulation_type)
        Try
            Dim pfad As String = System.IO.Path.Combine(user.dir_config, filename)
            Dim Daten As New List(Of emulation_type)
            If System.IO.File.Exists(pfad) Then
                ' With no file, an empty list is returned and nothing is written, unlike the other
                ' loaders.
                Daten = pusf_default_Deserialisieren(pfad, Daten)
            End If
            Return Daten
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds all emulation folders under "&lt;dir_talnotix&gt;\Emulation". A dir_talnotix containing "TALNOTIX"
    ''' after position 0 is used as is: "C:\TALNOTIX" gives "C:\TALNOTIX\Emulation\Archive\Error". Otherwise
    ''' "TALNOTIX" is appended, after adding a backslash when there is none, so "D:" becomes "D:\TALNOTIX".
    ''' </summary>
    Public Shared Sub puss_fill_emulation_default(ByRef emu As Emulation, ByVal User As Account)
        Try
            Dim strdbDir As String = Nothing
            ' The test is IndexOf > 0, not >= 0, so "TALNOTIX" at position 0 does not count.
            If User.dir_talnotix.IndexOf("TALNOTIX") > 0 Then
                ' A backslash is appended here, and Path.Combine below adds no second one. So
                ' "C:\TALNOTIX" becomes "C:\TALNOTIX\" and then "C:\TALNOTIX\Emulation\DB".
                strdbDir = User.dir_talnotix & "\"
            Else
                If User.dir_talnotix.IndexOf("\") < 0 Then
                    With User
                        .dir_talnotix += "\"
                    End With
                End If
                strdbDir = IO.Path.Combine(User.dir_talnotix, "TALNOTIX")
            End If
            With emu
                .active_archiv_error = "ja"
                .active_archiv_error_bool = True
                .active_archiv_success = "ja"
                .active_archiv_success_bool = True
                .active_log = "ja"
                .active_log_bool = True
                .art_to_gps = "file"
                .dir_archiv_error = System.IO.Path.Combine(strdbDir, "Emulation\Archive\Error")
                .dir_archiv_success = System.IO.Path.Combine(strdbDir, "Emulation\Archive\Success")
                .dir_db = System.IO.Path.Combine(strdbDir, "Emulation\DB")
                .dir_log = System.IO.Path.Combine(strdbDir, "Emulation\Log")
                .dir_to_emu = System.IO.Path.Combine(strdbDir, "Emulation\ToEmu")
                .dir_to_gps = System.IO.Path.Combine(strdbDir, "Emulation\ToGPS")
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Only the exact single letter "D" is widened to "DE"; lower-case "d" and every other code
    ''' pass through unchanged.
    ''' </summary>
    Public Shared Function pusf_check_country(ByVal str As String) As String
        If str = "D" Then
            Return "DE"
        Else
            Return str
        End If
    End Function

    ''' <summary>
    ''' Adds one emulation, chosen by the account's emulation number, to the list. Numbers 1 to 12
    ''' and 99 each construct a different class; 0 and any other number add nothing and still return
    ''' True. A non-numeric value makes CInt throw and returns False. Unlike pusf_load_emulation,
    ''' the new instance's lists are not loaded here.
    ''' </summary>
    Public Shared Function pusf_fill_emulationlist(ByVal user As Account, ByVal fileexceptions As FileExceptionList, ByVal appliances As List(Of Appliance), ByRef emulationlist As List(Of IEmulation)) As Boolean
        Try
            Select Case CInt(user.emulation)
                Case 1
                    emulationlist.Add(New CLogistic.cls_CLogistic(user, fileexceptions, appliances))
                Case 2
                    emulationlist.Add(New NorviFen.cls_NorviFen(user, fileexceptions, appliances))
                Case 3
                    emulationlist.Add(New SAP.cls_SAP(user, fileexceptions, appliances))
                Case 4
                    emulationlist.Add(New Transdata.cls_Transdata(user, fileexceptions, appliances))
                Case 5
                    emulationlist.Add(New Winsped.cls_Winsped(user, fileexceptions, appliances))
                Case 6
                    emulationlist.Add(New Transporeon.cls_Transporeon(user, fileexceptions, appliances))
                Case 7
                    emulationlist.Add(New PTV.cls_PTV(user, fileexceptions, appliances))
                Case 8
                    emulationlist.Add(New TachoPlus.cls_TachoPlus(user, fileexceptions, appliances))
                Case 9
                    emulationlist.Add(New TelematikLite.cls_TelematikLite(user, fileexceptions, appliances))
                Case 10
                    emulationlist.Add(New Astrata.cls_Astrata(user, fileexceptions, appliances))
                Case 11
                    emulationlist.Add(New Dako.cls_Dako(user, fileexceptions, appliances))
                Case 12
                    emulationlist.Add(New BNS.cls_BNS(user, fileexceptions, appliances))
                Case 99
                    emulationlist.Add(New Individual.cls_Individual(user, fileexceptions, appliances))
            End Select
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Appends one line to a daily text log when the account's debug flag is "1". The file name is
    ''' the base name of _path, then "_", then year, month and day without zero padding, then
    ''' ".xml", although the content is plain text; month 3 and day 7 give
    ''' "&lt;base&gt;_&lt;year&gt;37.xml". The folder is created even when debug is off. Errors go
    ''' to the debug output only and are never thrown.
    ''' </summary>
    Public Shared Sub puss_log_data(ByVal user As Account, ByVal message As String, ByVal _path As String, Optional ByVal [error] As Boolean = False)
        Try
            If Not IO.Directory.Exists(IO.Path.GetDirectoryName(_path)) Then
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(_path))
            End If
            Dim sNewFileName = System.IO.Path.GetFileNameWithoutExtension(_path) & "_" & Year(Now).ToString & Month(Now).ToString & Day(Now).ToString & ".xml"
            Dim pfad As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(_path), sNewFileName)
            If user.debug = "1" Then
                Dim writetext As String = Now.ToShortDateString & vbTab & Now.ToShortTimeString() & "  "
                If [error] = False Then
                    writetext &= "Information: " & vbTab
                Else
                    writetext &= "Fehler: " & vbTab
                End If
                writetext &= message
                Using fs As StreamWriter = File.AppendText(pfad)
                    fs.WriteLine(writetext)
                End Using
                Debug.WriteLine(writetext)
            End If
        Catch ex As Exception
            Debug.WriteLine("Fehler: " & vbNewLine & ex.Message & vbNewLine & vbNewLine & "--------------------------" & vbNewLine & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Same behaviour as the Account overload of puss_log_data above.
    ''' </summary>
    Public Shared Sub LogData(ByVal user As Account, ByVal message As String, ByVal _path As String, Optional ByVal [error] As Boolean = False)
        Try
            If Not IO.Directory.Exists(IO.Path.GetDirectoryName(_path)) Then
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(_path))
            End If
            Dim sNewFileName = System.IO.Path.GetFileNameWithoutExtension(_path) & "_" & Year(Now).ToString & Month(Now).ToString & Day(Now).ToString & ".xml"
            Dim pfad As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(_path), sNewFileName)
            If user.debug = "1" Then
                Dim writetext As String = Now.ToShortDateString & vbTab & Now.ToShortTimeString() & "  "
                If [error] = False Then
                    writetext &= "Information: " & vbTab
                Else
                    writetext &= "Fehler: " & vbTab
                End If
                writetext &= message
                Using fs As StreamWriter = File.AppendText(pfad)
                    fs.WriteLine(writetext)
                End Using
                Debug.WriteLine(writetext)
            End If
        Catch ex As Exception
            Debug.WriteLine("Fehler: " & vbNewLine & ex.Message & vbNewLine & vbNewLine & "--------------------------" & vbNewLine & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Emulation variant of the message log. It writes only when active_log_bool is True, and the
    ''' file name is the original name prefixed with a zero-padded "yyyyMMdd_", in the same folder.
    ''' </summary>
    Public Shared Sub puss_log_data(ByVal emu As Emulation, ByVal message As String, ByVal _path As String, Optional ByVal [error] As Boolean = False)
        Try
            If Not IO.Directory.Exists(IO.Path.GetDirectoryName(_path)) Then
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(_path))
            End If
            Dim fi = New FileInfo(_path)
            Dim sNewFileName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(_path), Now.ToString("yyyyMMdd") & "_" & fi.Name)
            _path = sNewFileName
            If emu.active_log_bool = True Then
                Dim writetext As String = Now.ToShortDateString & vbTab & Now.ToShortTimeString() & "  "
                If [error] = False Then
                    writetext &= "Information: " & vbTab
                Else
                    writetext &= "Fehler: " & vbTab
                End If
                writetext &= message
                Using fs As StreamWriter = File.AppendText(_path)
                    fs.WriteLine(writetext)
                End Using
                Debug.WriteLine(writetext)
            End If
        Catch ex As Exception
            Debug.WriteLine("Fehler: " & vbNewLine & ex.Message & vbNewLine & vbNewLine & "--------------------------" & vbNewLine & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Logs an exception for the account when debug is "1". The file is _path itself, with no date
    ''' added. Only the message line goes into the file, and the stack trace is added only to the
    ''' debug output.
    ''' </summary>
    Public Shared Sub puss_log_data(ByVal user As Account, ByVal ex As Exception, ByVal _path As String)
        Try
            If Not IO.Directory.Exists(IO.Path.GetDirectoryName(_path)) Then
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(_path))
            End If
            If user.debug = "1" Then
                Dim writetext As String = Now.ToShortDateString & vbTab & Now.ToShortTimeString() & "  "
                writetext &= "Fehler: " & vbTab
                writetext &= ex.Message
                Using fs As StreamWriter = File.AppendText(_path)
                    fs.WriteLine(writetext)
                End Using
                writetext &= vbNewLine & vbNewLine & "========================================" & vbNewLine & "Stacktrace: " & vbNewLine & ex.StackTrace
                Debug.WriteLine(writetext)
            End If
        Catch ex2 As Exception
            ' The catch reports the original exception ex, not ex2 from the failed write.
            Debug.WriteLine("Fehler: " & vbNewLine & ex.Message & vbNewLine & vbNewLine & "--------------------------" & vbNewLine & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the Account overload, but gated by active_log_bool.
    ''' </summary>
    Public Shared Sub puss_log_data(ByVal emu As Emulation, ByVal ex As Exception, ByVal _path As String)
        Try
            If Not IO.Directory.Exists(IO.Path.GetDirectoryName(_path)) Then
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(_path))
            End If
            If emu.active_log_bool = True Then
                Dim writetext As String = Now.ToShortDateString & vbTab & Now.ToShortTimeString() & "  "
                writetext &= "Fehler: " & vbTab
                writetext &= ex.Message
                Using fs As StreamWriter = File.AppendText(_path)
                    fs.WriteLine(writetext)
                End Using
                writetext &= vbNewLine & vbNewLine & "========================================" & vbNewLine & "Stacktrace: " & vbNewLine & ex.StackTrace
                Debug.WriteLine(writetext)
            End If
        Catch ex2 As Exception
            Debug.WriteLine("Fehler: " & vbNewLine & ex.Message & vbNewLine & vbNewLine & "--------------------------" & vbNewLine & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the column names from the first line of a ";"-separated file. The file is first
    ''' rewritten on disk with umlauts and "&amp;" replaced and its encoding changed to UTF-8, which
    ''' the default StreamReader then reads. A header "Name;Straße;" gives "Name" and "Strasse", and
    ''' empty names are dropped.
    ''' </summary>
    Public Shared Function pusf_fill_columnlist_from_csv(ByVal path As String) As List(Of String)
        Try
            GlobalFunctions.pusf_replace_invalid_data(New FileInfo(path), System.Text.Encoding.UTF8)
            Dim readcsv As New System.IO.StreamReader(path)
            Dim readall As String = readcsv.ReadToEnd()
            Dim splitrows() As String = readall.Split(vbCr)
            Dim split_columns() As String = splitrows(0).Split(";")
            readcsv.Dispose()
            Dim lst_rows = New List(Of String)
            For Each itm In split_columns
                If itm <> "" AndAlso itm <> vbNewLine AndAlso itm <> vbCr AndAlso Not itm Is Nothing Then
                    lst_rows.Add(itm.Replace(vbNewLine, ""))
                End If
            Next
            Return lst_rows
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Loads the emulation type list shown for selection. In an existing file, entries carrying one
    ''' older name are renamed and described anew, and the file is saved again on every call. A
    ''' missing file is filled with a placeholder entry numbered 0 and one entry for each of the
    ''' numbers 1 to 12 and 99, matching the cases of pusf_load_emulation. Each entry gets an icon
    ''' path under dir_config\icon, and the list is saved.
    ''' </summary>
    Public Shared Function pusf_get_emulationtypelist(ByVal user As Account, ByVal filename As String) As List(Of Emulationtypelist.Emulationtype)
        Try
            Dim Daten = New List(Of Emulationtypelist.Emulationtype)
            Dim pfad As String = System.IO.Path.Combine(user.dir_config, filename)
            Dim picpath As String = System.IO.Path.Combine(user.dir_config, "icon")
            If System.IO.File.Exists(pfad) Then
                Daten = pusf_default_Deserialisieren(pfad, Daten)
                For Each val As Emulationtypelist.Emulationtype In Daten
                    With val
                        If .name = "Telematik Lite" Then
                            .name = "ErdProfi"
                            .description = "Die Emulation ErdProfi ist vom Softwarehersteller Katherl Software GmbH bietet die Möglichkeit erstellte Aufträge mit Notizen in die Aufgabeliste des GPS-Explorers web automatisiert zu exportieren/importieren. Ausschlaggebend ist hierbei der Einhalt des vorgegebenen Datenformates, sowie die Ablage in das dafür bestimmte Verzeichnis."
                            .picture_path = System.IO.Path.Combine(picpath, "ErdProfi.jpg")
                            .show_picture_in_list = True
                        End If
                    End With
                Next
                pusf_default_Serialisieren(pfad, Daten)
            Else
                With Daten
                    .Add(New Emulationtypelist.Emulationtype With {.number = "0", .name = "Emulation wählen", .picture_path = System.IO.Path.Combine(picpath, "TaltaBex.png"), .show_picture_in_list = False})
                    .Add(New Emulationtypelist.Emulationtype With {.number = "1", .name = "C-Logistic", .picture_path = System.IO.Path.Combine(picpath, "C_Logistic.png")})
                    .Add(New Emulationtypelist.Emulationtype With {.number = "2", .name = "Dr. Malek", .picture_path = System.IO.Path.Combine(picpath, "NorviFen.png")})
                    .Add(New Emulationtypelist.Emulationtype With {.number = "3", .name = "SAP", .picture_path = System.IO.Path.Combine(picpath, "SAP.png")})
                    .Add(New Emulationtypelist.Emulationtype With {.number = "4", .name = "Transdata", .picture_path = System.IO.Path.Combine(picpath, "Transdata.png")})
                    .Add(New Emulationtypelist.Emulationtype With {.number = "5", .name = "WinSped", .picture_path = System.IO.Path.Combine(picpath, "Winsped.png")})
                    .Add(New Emulationtypelist.Emulationtype With {.number = "6", .name = "Transporeon", .picture_path = System.IO.Path.Combine(picpath, "Transporeon.png")})
                    .Add(New Emulationtypelist.Emulationtype With {.number = "7", .name = "PTV", .picture_path = System.IO.Path.Combine(picpath, "PTVMapGuide.png")})
                    .Add(New Emulationtypelist.Emulationtype With {.number = "8", .name = "TachoPlus", .picture_path = System.IO.Path.Combine(picpath, "TachoPlus.jpg"), .description = "Die Emulation von Tachoplus bietet in der Basis als Hauptfunktion die Importmöglichkeit der erfassten Stechzeiten. Sie können beispielsweise direkt von einem GPSauge die Zeiten erfassen und über die Emulation in das Tachoplus-Format umwandeln. Wo die erzeugten CSV-Dateien hinterlegt werden, wird in der Konfigurationseinstellung der Emulation bestimmt."})
                    .Add(New Emulationtypelist.Emulationtype With {.number = "9", .name = "ErdProfi", .picture_path = System.IO.Path.Combine(picpath, "ErdProfi.jpg"), .description = "Die Emulation ErdProfi ist vom Softwarehersteller Katherl Software GmbH bietet die Möglichkeit erstellte Aufträge mit Notizen in die Aufgabeliste des GPS-Explorers web automatisiert zu exportieren/importieren. Ausschlaggebend ist hierbei der Einhalt des vorgegebenen Datenformates, sowie die Ablage in das dafür bestimmte Verzeichnis."})
                    .Add(New Emulationtypelist.Emulationtype With {.number = "10", .name = "Astrata", .picture_path = System.IO.Path.Combine(picpath, "Astrata.png")})
                    .Add(New Emulationtypelist.Emulationtype With {.number = "11", .name = "Dako", .picture_path = System.IO.Path.Combine(picpath, "Dako.png")})
                    .Add(New Emulationtypelist.Emulationtype With {.number = "12", .name = "BNS", .picture_path = System.IO.Path.Combine(picpath, "bns.png")})
                    .Add(New Emulationtypelist.Emulationtype With {.number = "99", .name = "Individuell", .picture_path = System.IO.Path.Combine(picpath, "TaltaBex.png"), .show_picture_in_list = True})
                End With
                pusf_default_Serialisieren(pfad, Daten)
            End If
            Return Daten
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Shared Function pusf_get_IndividualAssignList(ByVal user As Account, ByVal filename As String) As IndividualAssignTotal
        Try
            Dim pfad As String = System.IO.Path.Combine(user.dir_config, filename)
            Dim Daten As New IndividualAssignTotal
            If System.IO.File.Exists(pfad) Then
                Daten = pusf_default_Deserialisieren(pfad, Daten)
            Else
                pusf_default_Serialisieren(pfad, Daten)
            End If
            Return Daten
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fills the template once per inner list, replacing each "{name}" with its value, and joins
    ''' the results, each followed by two line breaks. Template "Hi {n}" with the lists n=A and n=B
    ''' gives "Hi A", CR LF CR LF, "Hi B", CR LF CR LF. Placeholders without a value stay in the
    ''' text.
    ''' </summary>
    Public Shared Function pusf_fill_text_with_value(ByVal templateText As String, ByVal list_name_values As List(Of List(Of cls_name_value))) As String
        Try
            Dim AllText As String = ""
            Dim text As String = ""
            For Each values In list_name_values
                text = String.Copy(templateText)
                For Each val As cls_name_value In values
                    text = text.Replace("{" & val.name & "}", val.value)
                Next
                AllText = AllText & text & vbNewLine & vbNewLine
            Next
            Return AllText
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fills one template and removes blank lines. Blank or whitespace values become a single CR,
    ''' line feeds become CR, and any placeholder left over becomes CR; the loop then removes spaces
    ''' after CR and collapses runs of CR until none remain. Template "A {x}" LF "{y} B" with x "1"
    ''' and y "" becomes "A 1" CR CR " B", then "A 1" CR "B". A value of Nothing throws on TrimEnd.
    ''' </summary>
    Public Shared Function pusf_fill_text_with_value(ByVal templateText As String, ByVal list_name_values As List(Of cls_name_value)) As String
        Try
            Dim AllText As String = ""
            Dim text As String = templateText
            For Each val As cls_name_value In list_name_values
                If val.value.TrimEnd = "" Then
                    Dim con = 0
                    val.value = vbCr
                    text = text.Replace("{" & val.name & "}", val.value)
                    con = 1
                Else
                    text = text.Replace("{" & val.name & "}", val.value)
                End If
            Next
            text = text.Replace(vbLf, vbCr)
            text = Regex.Replace(text, "\{(.*?)\}", vbCr)
            While text.IndexOf(vbCr & vbCr) > -1 OrElse text.IndexOf(vbCr & " ") > -1
                text = text.Replace(vbCr & " ", vbCr)
                text = text.Replace(vbCr & vbCr, vbCr)
            End While
            Return text
        Catch ex As Exception

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Reads a ";"-separated file into one name/value list per data row, with names taken from the
    ''' header. LF is removed, lines are split at CR, and blank lines are dropped. With no data row,
    ''' or when firstLineColumn is False, the result is an empty list.
    ''' </summary>
    Public Shared Function pusf_fill_list_name_value_from_csv(ByVal _path As String, ByVal firstLineColumn As Boolean) As List(Of List(Of cls_name_value))
        Try
            Dim lst_lst_cls_name_values = New List(Of List(Of cls_name_value))
            Dim datas As String
            Dim readcsv As New System.IO.StreamReader(_path)
            datas = readcsv.ReadToEnd()
            readcsv.Dispose()
            If Not datas Is Nothing Then
                datas = datas.Replace(vbLf, "")
                Dim rows = datas.Split(vbCr.ToCharArray, StringSplitOptions.RemoveEmptyEntries).ToList()
                Dim lst_columns As List(Of String)
                Dim lst_rows As List(Of String)
                If firstLineColumn AndAlso rows.Count > 1 Then
                    lst_columns = rows(0).Trim(";").Split(";").ToList
                    rows.RemoveAt(0)
                    For Each itm In rows
                        ' Quoting: the row "a";"b"; becomes the two values a and b. Every ";"
                        ' becomes Chr(255), quotes are removed and Chr(255) at both ends is
                        ' trimmed, so a ";" inside quotes also splits. A row with more fields than
                        ' the header throws on the missing column name.
                        itm = itm.Replace(""";""", """" & Chr(255) & """")
                        itm = itm.Replace(";", Chr(255))
                        itm = itm.Replace(ControlChars.Quote, "")
                        lst_rows = itm.Trim(Chr(255)).Split(Chr(255)).ToList
                        Dim lst_name_value = New List(Of cls_name_value)
                        For i As Integer = 0 To lst_rows.Count - 1
                            lst_name_value.Add(New cls_name_value With {.name = lst_columns(i), .value = lst_rows(i)})
                        Next
                        lst_lst_cls_name_values.Add(lst_name_value)
                    Next
                End If
            End If
            Return lst_lst_cls_name_values
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Marks a gateway file as read by its remote id and returns the raw reply; errors give
    ''' Nothing.
    ''' </summary>
    Public Shared Function pusf_SetReadFileFromGateway(ByVal _id As String, ByVal user As Account) As String
        Dim Send As New Send
        Try
            With Send
                .module = "talnotix"
                .action = "set_read"
                .user = user.account
                .pwd = user.key
                .nozlib = user.zip
                .remoteid = _id
            End With
            Dim result As String
            result = pusf_send(user.url_www, Send)
            Return result
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counterpart of pusf_SetReadFileFromGateway that marks the file as unread again.
    ''' </summary>
    Public Shared Function pusf_SetUnreadFileFromGateway(ByVal _id As String, ByVal user As Account) As String
        Dim Send As New Send
        Try
            With Send
                .module = "talnotix"
                .action = "set_unread"
                .user = user.account
                .pwd = user.key
                .nozlib = user.zip
                .remoteid = _id
            End With
            Dim result As String
            result = pusf_send(user.url_www, Send)
            Return result
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads a ";"-separated file without a header, naming field i after ListCsvSequence(i). There
    ''' is no quote handling, so quotes stay in the values. With ignoreFirstLine, an empty file
    ''' makes RemoveAt(0) throw, and a row with more fields than names throws too; both exceptions
    ''' are rethrown.
    ''' </summary>
    Public Shared Function pusf_fill_list_name_value_from_csv(ByVal path As String, ByVal ignoreFirstLine As Boolean, ByVal ListCsvSequence As List(Of String)) As List(Of List(Of cls_name_value))
        Try
            Dim lst_lst_cls_name_values = New List(Of List(Of cls_name_value))
            Dim line As String
            Dim readcsv As New System.IO.StreamReader(path)
            line = readcsv.ReadToEnd()
            readcsv.Dispose()
            If Not line Is Nothing Then
                line = line.Replace(vbLf, "")
                Dim rows = line.Split(vbCr.ToCharArray, StringSplitOptions.RemoveEmptyEntries).ToList()
                If ignoreFirstLine = True Then rows.RemoveAt(0)
                Dim lst_rows As List(Of String)
                For Each row In rows
                    lst_rows = row.Trim(";").Split(";").ToList
                    Dim lst_name_value = New List(Of cls_name_value)
                    For i As Integer = 0 To lst_rows.Count - 1
                        lst_name_value.Add(New cls_name_value With {.name = ListCsvSequence(i), .value = lst_rows(i)})
                    Next
                    lst_lst_cls_name_values.Add(lst_name_value)
                Next
            End If
            Return lst_lst_cls_name_values
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Collects job status changes. The main reply is mapped to JSON_Return, and for each change
    ''' with a jobid, a second request fetches its extensions to set tourID and StationID. At most
    ''' 50 changes are copied per call, and the result is sorted with the element type's default
    ''' comparison. Errors are logged into dir_debug, and the changes collected so far are returned.
    ''' </summary>
    Public Shared Function pusf_get_orderstate(ByVal _mode As String, ByVal user As Account, ByRef cls_emu As Emulation, ByRef dir_debug As String, Optional ByVal JobId As String = Nothing) As JsonGpsReturnClass.JSON_Return
        Dim value As New JsonGpsReturnClass.JSON_Return
        Dim ret As New JsonGpsReturnClass.JSON_Return
        Try
            Dim pfad = CStr(Nothing)
            Dim Send As New Send
            With Send
                .module = "job"
                .action = "getstatus"
                .user = user.account
                .pwd = user.key
                .nozlib = user.zip
                .mode = _mode
                .format = "json"
                If Not JobId = vbNullString Then
                    .jobid = JobId
                End If
            End With
            Dim result As String
            result = pusf_send(user.url_www, Send)
            value = JSONDeserialisieren(Of JsonGpsReturnClass.JSON_Return)(result, value)
            Dim i = 0
            If Not value Is Nothing Then
                ret.return = value.return
                For Each itm In value.statuschanges
                    If Not itm.jobid Is Nothing Then
                        Dim data = pusf_get_order_extensions(itm.jobid, user)
                        If Not data Is Nothing AndAlso Not data Is "" Then
                            Dim value_ext As New JsonGpsReturnClass.JSON_Return.JSON_Extension
                            value_ext = JSONDeserialisieren(Of JsonGpsReturnClass.JSON_Return.JSON_Extension)(data, value_ext)
                            If Not value_ext Is Nothing Then
                                If Not value_ext.extensions Is Nothing Then
                                    itm.tourID = value_ext.extensions.TourID
                                    itm.extensions.StationID = value_ext.extensions.StationID
                                End If
                            End If
                        End If
                    End If
                    ' The time is turned into UTC text by pusf_Date_to_UTC and parsed back with
                    ' CDate, and both steps use the current culture. A time equal to the default
                    ' date gives Nothing, which CDate turns back into the default date.
                    If Not itm.time Is Nothing Then itm.datetime = CDate(GlobalFunctions.pusf_Date_to_UTC(CDate(itm.time)))
                    ret.statuschanges.Add(itm)
                    i += 1
                    ' The count includes changes without a jobid, and the 51st change and later
                    ' ones are left out of ret.
                    If i >= 50 Then
                        Exit For
                    End If
                Next
                ret.statuschanges.Sort()
            End If
            Return ret
        Catch ex As Exception
            puss_log_data(cls_emu, ex, dir_debug)
            If Not ret Is Nothing Then
                Return ret
            Else
                Return Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' Fetches a job and returns its route as a gpx object. The job's gpx field holds Base64 text,
    ''' which is decoded with Encoding.Default into XML and deserialised. A job without gpx, or a
    ''' reply that does not map, returns an empty new gpx object rather than Nothing.
    ''' </summary>
    Public Shared Function pusf_get_gpx_from_tour(ByVal user As Account, ByVal jobid As String) As GpxPackage.gpx
        Try
            Dim Send As New Send
            With Send
                .user = user.account
                .pwd = user.key
                .module = "job"
                .action = "get"
                .nozlib = "1"
                .format = "json"
                .jobid = jobid
            End With
            Dim result As String
            result = pusf_send(user.url_www, Send)
            Dim orderjob As New JsonGpsReturnClass.JSON_Return.JSON_Return_Tour
            orderjob = JsonGpsReturnClass.pusf_JSONDeserialisieren(Of JsonGpsReturnClass.JSON_Return.JSON_Return_Tour)(result, orderjob)
            Dim gpx = New GpxPackage.gpx
            If Not orderjob Is Nothing AndAlso Not orderjob.gpx Is Nothing Then
                orderjob.gpx = pusf_FromBase64(orderjob.gpx)
                gpx = pusf_xmlstring_Deserialisieren(orderjob.gpx, gpx)
            End If
            Return gpx
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Creates the emulation for the given number and loads its configuration and lists, starting
    ''' with the emulation config and ending with the status list. 0 and unknown numbers return
    ''' Nothing without loading anything. Any constructor or load failure is rethrown.
    ''' </summary>
    Public Shared Function pusf_load_emulation(ByVal emulation_number As Integer, ByVal User As Account, ByVal FileExceptions As FileExceptionList, ByVal ApplianceList As List(Of Appliance)) As IEmulation
        Try
            Dim emu_module As IEmulation
            Select Case emulation_number
                Case 0
                    emu_module = Nothing
                Case 1
                    emu_module = New CLogistic.cls_CLogistic(User, FileExceptions, ApplianceList)
                Case 2
                    emu_module = New NorviFen.cls_NorviFen(User, FileExceptions, ApplianceList)
                Case 3
                    emu_module = New SAP.cls_SAP(User, FileExceptions, ApplianceList)
                Case 4
                    emu_module = New Transdata.cls_Transdata(User, FileExceptions, ApplianceList)
                Case 5
                    emu_module = New Winsped.cls_Winsped(User, FileExceptions, ApplianceList)
                Case 6
                    emu_module = New Transporeon.cls_Transporeon(User, FileExceptions, ApplianceList)
                Case 7
                    emu_module = New PTV.cls_PTV(User, FileExceptions, ApplianceList)
                Case 8
                    emu_module = New TachoPlus.cls_TachoPlus(User, FileExceptions, ApplianceList)
                Case 9
                    emu_module = New TelematikLite.cls_TelematikLite(User, FileExceptions, ApplianceList)
                Case 10
                    emu_module = New Astrata.cls_Astrata(User, FileExceptions, ApplianceList)
                Case 11
                    emu_module = New Dako.cls_Dako(User, FileExceptions, ApplianceList)
                Case 12
                    emu_module = New BNS.cls_BNS(User, FileExceptions, ApplianceList)
                Case 99
                    emu_module = New Individual.cls_Individual(User, FileExceptions, ApplianceList)
                Case Else
                    emu_module = Nothing
            End Select
            If Not emu_module Is Nothing Then
                With emu_module
                    .puf_Load_EmulationConfig()
                    .puf_Load_OrderStateList()
                    .puf_Load_StationStateList()
                    .puf_Load_TourStateList()
                    .puf_Load_VehicleList()
                    .puf_Load_IndividualAssignList()
                    .puf_Load_UnitTranslationList()
                    .puf_Load_FMSStatusList()
                    .puf_Load_Status()
                End With
            End If
            Return emu_module
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Gives the current short date and short time with "." and ":" removed. Other separators, such
    ''' as "/" in some cultures, remain, so the result depends on the culture.
    ''' </summary>
    Public Shared Function GetDateTimeAsStringWithoutCharacter() As String
        Dim ret = Replace(Now.ToShortDateString, ".", "")
        ret &= Replace(Now.ToShortTimeString, ":", "")
        Return ret
    End Function

    Public Shared Function GetDateTimeLongAsStringWithoutCharacter(Optional ByVal DateOrTimeOrAll As DateOrTime = DateOrTime.DateTime) As String
        Dim ret As String = ""
        ' Each part is padded by adding 100 and keeping the last two digits, so month 3 gives
        ' "103" and then "03". A full result has the form "yyyyMMdd_HHmmss", and OnlyTime at
        ' 9:05:07 gives "090507".
        If DateOrTimeOrAll = DateOrTime.OnlyDate Or DateOrTimeOrAll = DateOrTime.DateTime Then ret = Now.Year.ToString & Right((100 + Now.Month).ToString, 2) & Right((100 + Now.Day).ToString, 2)
        If DateOrTimeOrAll = DateOrTime.DateTime Then ret &= "_"
        If DateOrTimeOrAll = DateOrTime.OnlyTime Or DateOrTimeOrAll = DateOrTime.DateTime Then ret &= Right((100 + Now.Hour).ToString, 2) & Right((100 + Now.Minute).ToString, 2) & Right((100 + Now.Second).ToString, 2)
        Return ret
    End Function


    ''' <summary>
    ''' Encodes text as Base64 from its Encoding.Default bytes; a Nothing input throws inside the
    ''' method, which then returns Nothing.
    ''' </summary>
    Public Shared Function ToBase64(ByVal sText As String) As String
        Try
            Dim bData() As Byte = System.Text.Encoding.Default.GetBytes(sText)
            Return System.Convert.ToBase64String(bData)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Decodes like pusf_FromBase64, but returns Nothing for invalid Base64 instead of throwing.
    ''' </summary>
    Public Shared Function FromBase64(ByVal sText As String) As String
        Try
            Dim bData() As Byte = Convert.FromBase64String(sText)
            Return System.Text.Encoding.Default.GetString(bData)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
