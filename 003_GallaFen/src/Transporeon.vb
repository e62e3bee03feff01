' Watches an input folder for XML tour files, turns each tour into a GPX route document, sends it
' to a gateway, then deletes or archives the file on success or sets it aside on failure.
' pus_Filewatcher loops without end over prs_Add_Files, which loads each top-level file as XML and
' hands those with a /tisys/tour node to pf_Transporeon_Tour_Create. That method reads the file
' into the Export model, builds the GPX text and passes it to prf_Transporeon_Tour_Send, which
' posts it with the account credentials and parses the reply. The field cls_Export carries the
' current tour from the create step into the send step. puf_Load_EmulationConfig has to run first
' because it fills cls_EMU and the log path every step writes to, and puf_Load_VehicleList
' supplies the list used to translate the vehicle id.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Newtonsoft
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.ServiceModel
Imports System.Web

<Serializable>
Public Class Transporeon

<Serializable>
Public Class cls_Transporeon
    Implements IEmulation

    ''' <summary>
    ''' A fresh Export is made for each tour in pf_Transporeon_Tour_Create and read again by
    ''' prf_Transporeon_Tour_Send, so the send step sees the tour that was just built.
    ''' </summary>
    Public cls_Export As New Export
    Public cls_Import As New Import
    ''' <summary>
    ''' Full path of the debug log, built in puf_Load_EmulationConfig from cls_EMU.dir_log and
    ''' filename_debug; it stays Nothing until that method has run.
    ''' </summary>
    Private dir_debug As String

#Region "Properties"
#Region "Emulation Locations"
    Property cls_Status As VehiclelistWithExtensions Implements IEmulation.cls_Status
    Property filename_status As String Implements IEmulation.filename_status
    Property Appliancelist As List(Of Appliance) = New List(Of Appliance) Implements IEmulation.Appliancelist
    ''' <summary>
    ''' Replaced by the loaded settings in puf_Load_EmulationConfig; the watcher reads dir_to_gps
    ''' and Filewatcher_interval from it, and the archive step reads active_archiv_success.
    ''' </summary>
    Property cls_EMU As New Emulation Implements IEmulation.cls_EMU
    Property filename_emulation_type As String Implements IEmulation.filename_emulation_type
    Property cls_emulation_type As emulation_type Implements IEmulation.cls_emulation_type
    Property lst_emulation_type As List(Of emulation_type) Implements IEmulation.lst_emulation_type
    Property cls_Orderlist As New Orderlist Implements IEmulation.cls_Orderlist
    Property cls_Stationlist As New Stationlist Implements IEmulation.cls_Stationlist
    Property cls_Tourlist As New Tourlist Implements IEmulation.cls_Tourlist
    ''' <summary>
    ''' Filled by puf_Load_VehicleList; prf_Transporeon_Tour_Send looks up the tour's vehicle id in
    ''' its List to get the device id.
    ''' </summary>
    Property cls_Vehiclelist As New Vehiclelist Implements IEmulation.cls_Vehiclelist
    Property delayTime As Integer Implements IEmulation.delayTime
    Property fileexception As New FileExceptionList Implements IEmulation.fileexception
    Property filename_emulation As String Implements IEmulation.filename_emulation
    Property filename_orderstate As String Implements IEmulation.filename_orderstate
    Property filename_stationstate As String Implements IEmulation.filename_stationstate
    Property filename_tourstate As String Implements IEmulation.filename_tourstate
    Property filename_vehicle As String Implements IEmulation.filename_vehicle
    Property filename_fmsstatus As String Implements IEmulation.filename_fmsstatus
    Property filename_fmsbereichstatus As String Implements IEmulation.filename_fmsbereichstatus
    Property filename_ereignis As String Implements IEmulation.filename_ereignis
    Property filename_fahrerstatuswechsel As String Implements IEmulation.filename_fahrerstatuswechsel
    Property filename_fahrerzeitkonto As String Implements IEmulation.filename_fahrerzeitkonto
    Property name As String Implements IEmulation.name
    Property user As New Account Implements IEmulation.user
    Property filename_debug As String Implements IEmulation.filename_debug
    Property cls_FileEnableList As New FileEnable Implements IEmulation.cls_FileEnableList
    Property cls_IndividualAssignTour As New IndividualAssignTotal Implements IEmulation.cls_IndividualAssignTour
    Property cls_IndividualAssignStation As IndividualAssignTotal Implements IEmulation.cls_IndividualAssignStation
    Property cls_IndividualAssignTask As IndividualAssignTotal Implements IEmulation.cls_IndividualAssignTask
    Property filename_individualAssignListTour As String Implements IEmulation.filename_individualAssignListTour
    Property filename_individualAssignListStation As String Implements IEmulation.filename_individualAssignListStation
    Property filename_individualAssignListTask As String Implements IEmulation.filename_individualAssignListTask
    Property filename_unitTranslation As String Implements IEmulation.filename_unitTranslation
    Property cls_UnitTranslationList As New UnitTranslationList Implements IEmulation.cls_UnitTranslationList
    Property cls_FMSStatuslist As New FMSStatuslist Implements IEmulation.cls_FMSStatuslist
    Property Coordinate_format As String Implements IEmulation.Coordinate_format
    Property Coordinate_delimiter As String Implements IEmulation.Coordinate_delimiter
    Property FTP_Server As String Implements IEmulation.FTP_Server
    Property FTP_User As String Implements IEmulation.FTP_User
    Property FTP_Password As String Implements IEmulation.FTP_Password
    Property FTP_Port As String Implements IEmulation.FTP_Port
    Property FTP_Version As String Implements IEmulation.FTP_Version
#End Region
#End Region
    ''' <summary>
    ''' Stores account, exceptions and appliances through pus_New, then sets the fixed file names
    ''' for this emulation, leaving filename_orderstate as Nothing. Any exception goes to the debug
    ''' output and is swallowed, so construction does not fail but later assignments are skipped.
    ''' </summary>
    Sub New(user As Account, fileexceptions As FileExceptionList, applianceList As List(Of Appliance))
        Try
            pus_New(user, fileexceptions, applianceList)

            filename_vehicle = "TALNOTIX_EMU_Transporeon_Devices.xml"
            filename_stationstate = "TALNOTIX_EMU_Transporeon_Stationsstatus.xml"
            filename_tourstate = "TALNOTIX_EMU_Transporeon_Tourstatus.xml"
            filename_emulation = "TALNOTIX_EMU_Transporeon.xml"
            filename_orderstate = Nothing
            filename_debug = "TALNOTIX_EMU_Transporeon_Debug.txt"
            name = "Transporeon"
            delayTime = 100
        Catch ex As Exception
            Debug.Write(ex.Message & vbNewLine & vbNewLine & "================================" & vbNewLine & "Stacktrace: " & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Public Sub pus_Status() Implements IEmulation.pus_Status

    End Sub

    ''' <summary>
    ''' Nothing is loaded here; returning True lets a caller that checks each load step carry on,
    ''' and the other load functions that only return True behave the same way.
    ''' </summary>
    Public Function puf_Load_Status() As Boolean Implements IEmulation.puf_Load_Status
        Return True
    End Function

    ''' <summary>
    ''' The loop has no exit, so a caller that invokes this blocks for good. On Error Resume Next
    ''' skips a failing statement and the loop keeps running.
    ''' </summary>
    Sub pus_Filewatcher() Implements IEmulation.pus_Filewatcher
        On Error Resume Next
        Do
            ' Each pass handles the files present when it starts; the interval then spaces out the
            ' next pass.
            prs_Add_Files(cls_EMU.dir_to_gps)
            Threading.Thread.Sleep(cls_EMU.Filewatcher_interval)
        Loop
    End Sub

    Public Sub pus_From_Device() Implements IEmulation.pus_From_Device


    End Sub

    ''' <summary>
    ''' An exception here is rethrown and ends up in the constructor's Catch.
    ''' </summary>
    Public Sub pus_New(user As Account, fileexceptions As FileExceptionList, ApplianceList As List(Of Appliance)) Implements IEmulation.pus_New
        Try

            Me.user = user
            Me.fileexception = fileexceptions
            Me.Appliancelist = ApplianceList

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Sub pus_Order_State() Implements IEmulation.pus_Order_State

    End Sub

    Sub pus_Position() Implements IEmulation.pus_Position

    End Sub

    Public Function puf_Load_EmulationConfig() As Boolean Implements IEmulation.puf_Load_EmulationConfig
        Try
            cls_EMU = pusf_get_EmulationConfig(user, filename_emulation)
            ' Without a configured log folder, the account's debug folder is used as the place for
            ' the debug log.
            If cls_EMU.dir_log Is Nothing Then
                cls_EMU.dir_log = user.dir_debug
            End If
            dir_debug = IO.Path.Combine(cls_EMU.dir_log, filename_debug)
            puss_log_data(cls_EMU, "Emulationseinstellungen geladen.", dir_debug, False)
            Return True
        Catch ex As Exception
            puss_log_data(cls_EMU, ex, dir_debug)
            Return False
        End Try
    End Function

    Public Function puf_Load_EmulationDirectory() As Boolean Implements IEmulation.puf_Load_EmulationDirectory
        Return True
    End Function

    Public Function puf_Load_OrderStateList() As Boolean Implements IEmulation.puf_Load_OrderStateList
        Return True
    End Function

    Public Function puf_Load_StationStateList() As Boolean Implements IEmulation.puf_Load_StationStateList
        Return True
    End Function

    Public Function puf_Load_TourStateList() As Boolean Implements IEmulation.puf_Load_TourStateList
        Return True
    End Function

    Function puf_Load_FMSStatusList() As Boolean Implements IEmulation.puf_Load_FMSStatusList
        Return True
    End Function

    Sub pus_FMSStatus() Implements IEmulation.pus_FMSStatus
        On Error Resume Next
        ' A zero interval returns at once; otherwise the loop only sleeps and does not return.
        If Me.cls_EMU.Fmswatcher_interval = 0 Then
            Exit Sub
        End If
        Do


            Threading.Thread.Sleep(Me.cls_EMU.Fmswatcher_interval)
        Loop
    End Sub

    Public Function puf_Load_VehicleList() As Boolean Implements IEmulation.puf_Load_VehicleList
        Try
            ' If loading throws, the assignment is skipped, the earlier list stays in place and
            ' False is returned.
            cls_Vehiclelist = pusf_get_VehicleList(user, filename_vehicle)
            puss_log_data(cls_EMU, "Fahrzeugliste geladen.", dir_debug, False)
            Return True
        Catch ex As Exception
            puss_log_data(cls_EMU, ex, dir_debug)
            Return False
        End Try
    End Function

    Public Function puf_Load_UnitTranslationList() As Boolean Implements IEmulation.puf_Load_UnitTranslationList
        Return True
    End Function

    Private Sub prs_Add_Files(_dir As String)
        Try

            'ERSTEN SORTIERT IN EINE LISTE LADEN
            Dim fileinfos As New Dictionary(Of String, String)
            ' Only top-level files are listed, so subfolders are ignored. The whole listing is
            ' taken before any file is handled, so files that arrive during a pass wait for the
            ' next one.
            For Each FoundFile In My.Computer.FileSystem.GetFiles(_dir, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly)
                Dim fileinfo = New IO.FileInfo(FoundFile)
                fileinfos.Add(fileinfo.FullName, fileinfo.Extension)
            Next
            For Each file In fileinfos
                ' The pause comes before every file, so a pass over n files takes at least n times
                ' user.waitingTime.
                Threading.Thread.Sleep(user.waitingTime)

                Dim _fileinfo = New IO.FileInfo(file.Key)


                Dim datasetXMLQuery As New System.Xml.XmlDocument
                ' A file that is not loadable XML is logged and set aside here, and the pass goes
                ' on with the next file.
                Try
                    datasetXMLQuery.Load(_fileinfo.FullName)
                Catch ex As Exception
                    puss_log_data(cls_EMU, ex, dir_debug)
                    puss_fail_file(_fileinfo, user, cls_EMU)
                    Continue For
                End Try
                ' The document is re-encoded as utf-8 before its root is inspected.
                datasetXMLQuery = pusf_ChangeXmlEncoding(datasetXMLQuery, "utf-8")
                Dim root As System.Xml.XmlNode = datasetXMLQuery.DocumentElement
                ' Files whose XML has no /tisys/tour node are neither sent nor moved, so they stay
                ' in the folder and are loaded again on every pass.
                If Not root.SelectSingleNode("/tisys/tour") Is Nothing Then
                    pf_Transporeon_Tour_Create(_fileinfo.FullName, _fileinfo)
                End If

            Next
        Catch ex As Exception
            ' An error outside the per-file handling, such as listing the folder, ends this pass;
            ' the watcher tries again after its interval.
            puss_log_data(cls_EMU, ex, dir_debug)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the gateway reply carries return -1. The Finally block uses Result to
    ''' decide what happens to the file: on False it goes to puss_fail_file; on True it is copied to
    ''' the archive if active_archiv_success is "1" and then deleted. _fileinfos supplies the
    ''' archive file name, and prs_Add_Files passes it.
    ''' </summary>
    Public Function pf_Transporeon_Tour_Create(_pfad As String, Optional _fileinfos As IO.FileInfo = Nothing) As Boolean
        Dim Result As Boolean = True
        Try

            'ERGEBNISSE
            Dim Count As Integer = 0
            Dim xml_head As String = Nothing
            Dim xml_tour As String = Nothing
            Dim xml_station As String = Nothing
            Dim xml_task As String = Nothing
            Dim xml_foot As String = Nothing
            Dim tour_id As String = Nothing
            cls_Export = New Export
            cls_Export.data = New Export.tisys
            ' Only the tour id, start date and time, vehicle id, and each station's city, address,
            ' zip and country are read from this model below.
            cls_Export.data = pusf_default_Deserialisieren(Of Export.tisys)(_pfad, cls_Export.data)
            tour_id = cls_Export.data.tour.id
            With cls_Export.data.tour
                ' The due time joins start_date and start_time with a single space; the GPX footer
                ' and the send request both use this form.
                Dim departure_date_time = .start_date & " " & .start_time
                Dim vehicleID = .vehicle_id
                puss_log_data(cls_EMU, "Tour mit der Nummer " & tour_id & " im Fileverzeichnis erkannt.", dir_debug, False)

                Dim tour = cls_Export.data.tour
                ' The head opens the gpx and route elements with the tour id as the name, and
                ' opens a cmt element with one line of text; xml_tour closes that cmt.
                xml_head = "<gpx><name>" & prf_Xml_Text(tour.id) & "</name><desc>TOUR</desc><author><name>TaltaBex GmbH</name><email>support@taltabex.example</email><link>www.taltabex.example</link></author><copyright>TaltaBex GmbH</copyright><rte><name>" & prf_Xml_Text(tour.id) & "</name><cmt>===Neue Tour mit Nummer: " & prf_Xml_Text(tour.id) & vbCrLf
                ' src carries the account name, and the route number is fixed at 1.
                xml_tour = "</cmt><src>" & prf_Xml_Text(user.account) & "</src><number>1</number><type>tour</type>"
                ' One rtept is written per station across all shipments, in document order. Nummer
                ' is the 0-based shipment index, so shipments with 2 and 1 stations give three
                ' points numbered 0, 0 and 1.
                For shp = 0 To tour.shipments.shipment.Count - 1
                    For stat = 0 To tour.shipments.shipment(shp).station.Count - 1
                        Dim staff = tour.shipments.shipment(shp).station(stat)
                        xml_task &= "<rtept><description>" & prf_Xml_Text(staff.city) & " / " & prf_Xml_Text(staff.address) & "</description><extensions>"
                        xml_task &= "<TourID>" & prf_Xml_Text(cls_Export.data.tour.id) & "</TourID><Nummer>" & shp.ToString & "</Nummer><country>" & prf_Xml_Text(staff.country_id) & "</country><code>" & prf_Xml_Text(staff.zip) & "</code><street>" & prf_Xml_Text(staff.address) & "</street></extensions></rtept>"
                        staff = Nothing
                    Next


                Next

                ' DeviceID here is the raw vehicle_id from the file, while the send request's
                ' deviceid is translated through the vehicle list.
                xml_foot = "</rte><extensions><duetime>" & prf_Xml_Text(departure_date_time) & "</duetime><TourID>" & prf_Xml_Text(tour.id) & "</TourID><DeviceID>" & prf_Xml_Text(vehicleID) & "</DeviceID></extensions></gpx>"
                tour = Nothing

                Dim completed_xml = xml_head & xml_tour & xml_task & xml_foot
                Dim sendResult = prf_Transporeon_Tour_Send(completed_xml, Nothing)
                ' Send returns Nothing when it fails inside. Reading .return then throws, and the
                ' Catch turns that into a failed file.
                If sendResult.return = -1 Then
                    puss_log_data(cls_EMU, "Die Tour mit der Nummer " & tour_id & " wurde erfolgreich an das Gateway gesendet.", dir_debug, False)
                    Result = True
                Else
                    puss_log_data(cls_EMU, "Die Tour mit der Nummer " & tour_id & " konnte nicht an das Gateway gesendet werden. Grund: " & sendResult.reason, dir_debug, True)
                    Result = False
                End If
            End With

            ' With debug set to "1", the whole instance is written as XML to the debug folder. The
            ' name is precise to the second, so two tours in the same second share a file name.
            If user.debug = "1" Then
                pusf_default_Serialisieren(IO.Path.Combine(user.dir_debug, "Debug_Tour_Create_" & Date.Now.ToString("dd_MM_yy_HH_mm_ss") & ".xml"), Me)
            End If
            Return Result
        Catch ex As Exception
            puss_log_data(cls_EMU, ex, dir_debug)
            Result = False
            Return False
        Finally
            ' Finally runs after either Return, so the file is handled whichever path left the
            ' Try. Errors here are only logged; if the archive copy throws, Kill is skipped and
            ' the file is picked up again on the next pass.
            If Not Result Then
                Try
                    Dim fi As New IO.FileInfo(_pfad)
                    puss_fail_file(fi, user, cls_EMU)
                Catch ex As Exception
                    puss_log_data(cls_EMU, ex, dir_debug)
                End Try

            Else
                Try
                    If cls_EMU.active_archiv_success = "1" Then
                        FileCopy(_pfad, pusf_archive_success_path(cls_EMU, _fileinfos.Name))
                    End If
                    Kill(_pfad)
                Catch ex As Exception
                    puss_log_data(cls_EMU, ex, dir_debug)
                End Try
            End If


        End Try

    End Function
    Private Shared Function prf_Xml_Text(_value As String) As String
        ' Any "&" becomes " und " before escaping, so escaping never produces "&amp;" and only <,
        ' >, quotes and apostrophes turn into entities. For example "A&B<1" becomes "A und
        ' B&lt;1". A Nothing value is written as empty text.
        Return System.Security.SecurityElement.Escape(Regex.Replace(If(_value, ""), "&", " und "))
    End Function
    ''' <summary>
    ''' Fills a Send request from the account and from cls_Export, posts it, and copies return,
    ''' reason and job id from the reply. Any exception is logged and Nothing is returned.
    ''' </summary>
    Private Function prf_Transporeon_Tour_Send(_xmlText As String, _datumBis As String) As Send
        Dim sendData As New Send
        Try
            Dim xmlDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument()
            ' Parsing the built text throws on malformed markup, so a broken package never reaches
            ' pusf_send; prf_Xml_Text escaping keeps the inserted values from breaking it.
            xmlDoc.Load(New StringReader(_xmlText))

            With sendData
                .module = "tour"
                .action = "send"
                .mode = "manual"
                .user = user.account
                .pwd = user.key
                ' uniqueid is the tour id, and duetime matches the GPX duetime.
                .deviceid = pusf_Translate_VehicleID_EMU_to_GPS(cls_Export.data.tour.vehicle_id, cls_Vehiclelist.List)
                .uniqueid = cls_Export.data.tour.id
                .gpxpackage = xmlDoc.OuterXml
                .duetime = cls_Export.data.tour.start_date & " " & cls_Export.data.tour.start_time
                .nozlib = user.zip
            End With

            Dim returnstring As String = pusf_send(user.url_www, sendData)

            ' The reply is read as semicolon-separated key:=value pairs. For example,
            ' "return:=-1;reason:=x;jobid1:=7" sets return "-1", reason "x" and job1 "7"; other
            ' keys are ignored, and a repeated key keeps its last value.
            Dim c() As String = returnstring.Split(CChar(";"))
            For i = 0 To c.Count - 1
                Dim dst() As String = Split(c(i), ":=")
                If dst(0) = "return" Then
                    sendData.return = dst(1)
                End If
                If dst(0) = "reason" Then
                    sendData.reason = dst(1)
                End If
                If dst(0) = "jobid1" Then
                    sendData.job1 = dst(1)
                End If
            Next


            Return sendData

        Catch ex As Exception
            puss_log_data(cls_EMU, ex, dir_debug)
            Return Nothing
        End Try
    End Function
    Public Function puf_Load_IndividualAssignList() As Boolean Implements IEmulation.puf_Load_IndividualAssignList
        Return True
    End Function
End Class

<Serializable>
Public Class Export

    Public data As New tisys

    <Serializable>
    Public Class tisys

        Public tour As New tour

        Public Sub New()

        End Sub


    End Class
    <Serializable>
    Public Class tour
        <XmlAttribute("id")> Public id As String
        Public timestamp As String
        Public changed As String
        Public number As String
        Public external_transport_number As String
        Public status As String
        Public qualifier As String
        Public company_id As String
        Public company_name As String
        Public company_address As String
        Public company_zip_address As String
        Public company_city As String
        Public company_region As String
        Public company_country_id As String
        Public disponent_firstname As String
        Public disponent_lastname As String
        Public disponent_phone As String
        Public disponent_id As String
        Public carrier_disponent_name As String
        Public vehicle_id As String
        Public vehicle_name As String
        Public start_date As String
        Public start_time As String
        Public end_date As String
        Public end_time As String
        Public owner As String
        Public start_country_id As String
        Public start_zip As String
        Public start_city As String
        Public start_region As String
        Public end_country_id As String
        Public end_zip As String
        Public end_city As String
        Public end_region As String
        Public price_additional1 As String
        Public price_additional2 As String
        Public price_additional3 As String
        Public price_additional1_desc As String
        Public price_additional2_desc As String
        Public price_additional3_desc As String
        Public currency_id As String
        Public assigned_carrier_id As String
        Public assigned_carrier_name As String
        Public assigned_creditor_number As String
        Public carrier_number As String
        Public weight As String
        Public weight_unit As String
        Public length As String
        Public length_unit As String
        Public volume As String
        Public volume_unit As String
        Public route As String
        Public route_unit As String
        Public zone As String
        Public auction_start_string As String
        Public auction_start_time As String
        Public auction_comment As String
        Public auction_comment_plain_text As String
        Public plant As String
        Public delivery_group_number As String
        Public tkn_loading_station As String
        Public tkn_weight As String
        Public storage_position_count As String
        Public pin As String
        Public tsm_light_login_link As String
        Public comment As String
        Public comment_plain_text As String
        Public internal_comment As String
        Public parameters As String
        Public shipments As New cls_shipments
        Public bookings As String
        <XmlElement(Type:=GetType(cls_offer))> Public offer() As cls_offer
    End Class
    <Serializable>
    Public Class cls_shipments
        ''' <summary>
        ''' Wrapper for the &lt;shipments&gt; element; its repeated &lt;shipment&gt; children fill
        ''' this array in document order.
        ''' </summary>
        <XmlElement(Type:=GetType(cls_shipment))> Public shipment() As cls_shipment
    End Class
    <Serializable>
    Public Class cls_shipment
        <XmlAttribute("id")> Public id As String
        Public index As String
        Public tour_id As String
        Public owner As String
        Public number As String
        Public customer_name As String
        Public customer_number As String
        Public faktura As String
        Public vehicle_id As String
        Public vehicle_name As String
        Public weight As String
        Public weight_unit As String
        Public length As String
        Public length_unit As String
        Public volume As String
        Public volume_unit As String
        Public route As String
        Public route_unit As String
        Public dlclass As String
        Public dlnumber As String
        Public storage_position_count As String
        Public comment As String
        Public comment_plain_text As String
        Public items As New cls_items
        ''' <summary>
        ''' Stations are repeated &lt;station&gt; elements directly inside a shipment; the tour loop
        ''' walks them in this order.
        ''' </summary>
        <XmlElement(Type:=GetType(cls_station))> Public station() As cls_station
        Public parameters As String

    End Class
    <Serializable>
    Public Class cls_items
        <XmlElement(Type:=GetType(cls_item))> Public item() As cls_item
    End Class
    <Serializable>
    Public Class cls_item
        <XmlAttribute("id")> Public id As String = ""
        Public pos_number As String
        Public pos_index As String
        Public description As String
        Public short_description As String
        Public material_number As String
        Public quantities As String
        Public parameters As cls_parameters
    End Class
    <Serializable>
    Public Class cls_parameters
        <XmlElement(Type:=GetType(cls_parameter))> Public parameter() As cls_parameter
    End Class
    <Serializable>
    Public Class cls_parameter
        Public qualifier As String = ""
        Public value As String = ""
        Public description As String = ""

        Sub New()

        End Sub
    End Class

    <Serializable>
    Public Class cls_station
        <XmlAttribute("id")> Public id As String
        <XmlAttribute("type")> Public type As String
        Public shipment_id As String
        Public avis As String
        Public description As String
        Public company_name As String
        Public shipper_location_number As String
        Public address As String
        Public zip As String
        Public city As String
        Public region As String
        Public country_id As String
        Public loading_name As String
        Public loadingramp As String
        Public from_string As String
        Public from_time As String
        Public until_string As String
        Public until_time As String
        Public fixed_string_loading As String = Nothing
        Public fixed_string_unloading As String = Nothing
        Public transportunit_name As String
        Public transportunit_count As String
        Public transportunit_pileable As String
        Public comment As String
        Public comment_plain_text As String
    End Class

    <Serializable>
    Public Class cls_offer
        <XmlAttribute("id")> Public id As String = ""
        Public tour_id As String
        Public timestamp As String
        Public disponent_name As String
        Public creditor_number As String
        Public price As String
        Public currency_id As String
        Public qualifier As String
        Public comment As String
        Public comment_plain_text As String
        Public binding_until_date As String
        Public binding_until_time As String
        Public additional_expenses_included As String
    End Class
End Class

<Serializable>
Public Class Import


End Class
End Class
