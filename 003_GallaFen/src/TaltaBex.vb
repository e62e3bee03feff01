' Runs the service startup and stops the service when a step fails. First it loads the
' configuration into shared state: the account, then the appliances, optionally the device
' categories, then the file exceptions. Then it creates the directories and starts TALNOTIX worker
' threads according to the account flags. Last it loads the settings of each emulation and starts
' six background threads per emulation. Each progress message is written to the debug file at once
' and also queued in Eventlist. The queue is flushed to the Windows Application event log, as
' Information when startup succeeds and as Error when it stops the service.
Imports System.IO

Public Class TaltaBex

    ''' <summary>
    ''' Code below reads and writes _User, _FileExceptions, _ApplianceList and _EmulationList
    ''' directly; these are the backing fields that Visual Basic creates for the auto-implemented
    ''' properties, so they are the same storage as User, FileExceptions, ApplianceList and
    ''' EmulationList.
    ''' </summary>
    Property User As Account = New Account
    Property FileExceptions As FileExceptionList = New FileExceptionList
    ''' <summary>
    ''' Replaced as a whole by puf_load_appliancelist; worker objects created later get the list
    ''' that is current at the time they are built.
    ''' </summary>
    Property ApplianceList As List(Of Appliance) = New List(Of Appliance)
    ''' <summary>
    ''' Filled only when User.DeviceGroups is "1"; otherwise it stays this empty list, and that
    ''' empty list is what the watcher TALNOTIX instances receive.
    ''' </summary>
    Property DeviceCategoryList As List(Of DeviceCategoryList) = New List(Of DeviceCategoryList)
    ''' <summary>
    ''' Each entry is passed through the loaders in puf_load_emulation_list, then serves as the
    ''' template that puf_load_threads clones once per thread.
    ''' </summary>
    Property EmulationList As List(Of IEmulation) = New List(Of IEmulation)
    Property TALNOTIXUpdater As Updater = New Updater

    Private _cls_TALNOTIX As TALNOTIX
    Private _lst_TALNOTIX As List(Of System.Threading.Thread) = New List(Of System.Threading.Thread)
    Private _lst_Emulation As List(Of IEmulation) = New List(Of IEmulation)

    ' DatenPfade
    Dim dir_config As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TaltaBex GmbH\TALNOTIX.Service.NET")

    Private Const filename_account As String = "TALNOTIX_account.xml"
    ''' <summary>
    ''' Combined with dir_config, not with any folder from the account, so every account on the
    ''' machine reads the same exception file.
    ''' </summary>
    Private Const filename_fileexceptionlist As String = "TALNOTIX_file_exceptions.xml"

    'LogFiles
    Dim debug_path As String
    ''' <summary>
    ''' Combined with User.dir_debug only after the account is loaded, so until then debug_path is
    ''' Nothing.
    ''' </summary>
    Const filename_debug As String = "TALNOTIX_Debug.xml"

    ''' <summary>
    ''' Both controllers stay Nothing unless the two-argument constructor gets a value;
    ''' prs_service_stop checks for Nothing before calling Stop.
    ''' </summary>
    Private sc_Service As ServiceProcess.ServiceController
    Private sc_Monitor As ServiceProcess.ServiceController
    ''' <summary>
    ''' Message queue: each entry ends with two CRLF pairs and stays here until
    ''' prs_write_to_eventlog joins and clears it.
    ''' </summary>
    Dim Eventlist As List(Of String) = New List(Of String)


    ''' <summary>
    ''' Raised after the queue has been flushed as an error and before the service controllers are
    ''' stopped.
    ''' </summary>
    Public Event service_stop()
    Public Event service_load_success()

    ''' <summary>
    ''' With this constructor neither controller exists, so a failure only flushes the queue and
    ''' raises service_stop.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' A controller is created only when the matching argument is not Nothing; the controllers
    ''' always target the fixed names TALNOTIX.Service.NET and TALNOTIX.ServiceMonitor.NET.
    ''' </summary>
    Public Sub New(Optional servicename As String = Nothing, Optional servicemonitor As String = Nothing)
        If Not servicename Is Nothing Then
            ' ServiceController für den TALNOTIX-Dienst
            sc_Service = New ServiceProcess.ServiceController("TALNOTIX.Service.NET")
        End If

        If Not servicemonitor Is Nothing Then
            sc_Monitor = New ServiceProcess.ServiceController("TALNOTIX.ServiceMonitor.NET")
        End If
    End Sub

    ''' <summary>
    ''' Order matters: the account must load first because it fills User and sets debug_path, which
    ''' all later steps use. Failures of the account, appliance list or exception list flush the
    ''' queue, stop the service and return False. A failed category load only skips its success
    ''' message, and loading continues.
    ''' </summary>
    Public Function puf_load_default(_cls_gps As TaltaBex, Optional debugMode As Boolean = False) As Boolean
        Try
            With _cls_gps
                If .puf_load_account() Then
                    Call prs_write_to_eventlist("Der Account wurde erfolgreich geladen.")
                    If .puf_load_appliancelist() Then
                        Call prs_write_to_eventlist("Die Geräteliste wurde erfolgreich geladen.")


                        ' DeviceGroups is compared with the string "1"; any other value, including
                        ' Nothing, skips the category list.
                        If User.DeviceGroups = "1" Then
                            If _cls_gps.puf_load_devicecategory_list() Then
                                Call prs_write_to_eventlist("Die Kategorieliste wurde erfolgreich geladen.")

                            End If
                        End If

                        If .puf_load_fileexceptionlist Then
                            Call prs_write_to_eventlist("Die Fileexceptionliste wurde erfolgreich geladen.")
                        Else
                            Call prs_write_to_eventlist("Die Fileexceptionliste konnte nicht erfolgreich geladen werden.")
                            Call prs_service_stop()
                            Return False
                        End If
                    Else
                        Call prs_write_to_eventlist("Die Geräteliste konnte nicht erfolgreich geladen werden.")
                        Call prs_service_stop()
                        Return False
                    End If
                Else
                    Call prs_write_to_eventlist("Der Account konnte nicht erfolgreich geladen werden.")
                    Call prs_service_stop()
                    Return False
                End If
            End With


            Return True
        Catch ex As Exception
            Call puss_log_data(User, ex, debug_path)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Startup runs in a fixed order: configuration, directory structure, TALNOTIX watcher threads,
    ''' emulation list, emulation settings, then emulation threads. Every failed step flushes the
    ''' queued messages to the event log as an error and stops the service.
    ''' </summary>
    Public Sub pus_start()
        Try
            ' Passes Me, so the loaders fill this instance's own properties.
            If puf_load_default(Me) Then
                If pusf_DirectoryMakeStructure(Me) Then
                    Call prs_write_to_eventlist("Der DirectoryMakeStructure wurde erfolgreich geladen.")
                    ' Runs only after the file exceptions and appliances are loaded, because every
                    ' TALNOTIX instance is built from them.
                    If puf_load_talnotix() Then
                        ' TALNOTIX erfolgreich geladen => Start des Emulation Services ...
                        Call prs_write_to_eventlist("Der TALNOTIX load wurde erfolgreich geladen.")
                        ' Receives the EmulationList instance itself, which the next two steps
                        ' iterate.
                        If pusf_fill_emulationlist(User, FileExceptions, ApplianceList, EmulationList) Then
                            Call prs_write_to_eventlist("Die Emulationsliste wurde erfolgreich geladen.")
                            ' When this fails it has already flushed the queue and stopped the
                            ' service, so the branch below flushes again with only its own message
                            ' and raises service_stop a second time; the same happens after a
                            ' failed puf_load_default.
                            If puf_load_emulation_list() Then
                                If puf_load_threads() Then
                                    Call prs_write_to_eventlist("Die Emulationsdienste wurden erfolgreich gestartet.")
                                    ' The class handles its own event in prs_service_load_success,
                                    ' so raising it flushes the queue as Information before any
                                    ' outside handler runs.
                                    RaiseEvent service_load_success()
                                Else
                                    Call prs_write_to_eventlist("Die Emulationsdienste konnten nicht gestartet werden.")
                                    Call prs_service_stop()
                                End If
                            Else
                                Call prs_write_to_eventlist("Die Emulationen konnten nicht geladen werden.")
                                Call prs_service_stop()
                            End If
                        Else
                            Call prs_write_to_eventlist("Die Emulationsliste konnte nicht geladen.")
                            Call prs_service_stop()
                        End If
                    Else
                        Call prs_write_to_eventlist("Die TALNOTIX-Dienste konnten nicht gestartet werden.")
                        Call prs_service_stop()
                    End If
                Else
                    Call prs_write_to_eventlist("Die Verzeichnisstruktur konnte nicht angelegt werden.")
                    Call prs_service_stop()
                End If
            Else
                Call prs_write_to_eventlist("Die Konfigurationsdateien konnten nicht geladen werden.")
                Call prs_service_stop()
            End If

        Catch ex As Exception
            Call puss_log_data(User, ex, debug_path)
        End Try
    End Sub

    ''' <summary>
    ''' Each emulation runs a fixed chain of nine loaders, from settings to directories. The first
    ''' failure, in any emulation, flushes the queue as an error, stops the service and returns
    ''' False, and later emulations are not loaded. An empty list, or one that is Nothing, returns
    ''' True without doing any work.
    ''' </summary>
    Public Function puf_load_emulation_list() As Boolean
        Try
            ' The property starts as a new list, so Nothing occurs only if something assigns
            ' Nothing to it.
            If Not _EmulationList Is Nothing Then
                For Each emulation As IEmulation In _EmulationList
                    If emulation.puf_Load_EmulationConfig() Then
                        Call prs_write_to_eventlist("Die Emulationseinstellungen wurden erfolgreich geladen. (" & emulation.name & ")")

                        If emulation.puf_Load_VehicleList() Then
                            Call prs_write_to_eventlist("Die Fahrzeugliste wurde erfolgreich geladen. (" & emulation.name & ")")

                            If emulation.puf_Load_OrderStateList() Then
                                Call prs_write_to_eventlist("Die Auftragsliste wurde erfolgreich geladen. (" & emulation.name & ")")

                                If emulation.puf_Load_StationStateList() Then
                                    Call prs_write_to_eventlist("Die Stationsliste wurde erfolgreich geladen. (" & emulation.name & ")")

                                    If emulation.puf_Load_TourStateList() Then
                                        Call prs_write_to_eventlist("Die Tourliste wurde erfolgreich geladen. (" & emulation.name & ")")

                                        If emulation.puf_Load_IndividualAssignList() Then
                                            Call prs_write_to_eventlist("Die Einstellungen für die individuelle Emulation wurden erfolgreich erstellt.")

                                            If emulation.puf_Load_UnitTranslationList() Then
                                                Call prs_write_to_eventlist("Die Übersetzungsliste (Einheiten) wurden erfolgreich erstellt. (" & emulation.name & ")")

                                                If emulation.puf_Load_FMSStatusList() Then
                                                    Call prs_write_to_eventlist("Die Übersetzungsliste (Einheiten) wurden erfolgreich erstellt. (" & emulation.name & ")")

                                                    If emulation.puf_Load_EmulationDirectory() Then
                                                        Call prs_write_to_eventlist("Die Emulationsverzeichnisse wurden erfolgreich erstellt. (" & emulation.name & ")")
                                                    Else
                                                        Call prs_write_to_eventlist("Die Emulationsverzeichnisse konnten nicht geladen werden. (" & emulation.name & ")")
                                                        Call prs_service_stop()
                                                        Return False
                                                    End If
                                                Else
                                                    Call prs_write_to_eventlist("Die FMS-Statusliste konnte nicht geladen werden. (" & emulation.name & ")")
                                                    Call prs_service_stop()
                                                    Return False
                                                End If
                                            Else
                                                Call prs_write_to_eventlist("Die Übersetzungsliste (Einheiten) konnten nicht geladen werden. (" & emulation.name & ")")
                                                Call prs_service_stop()
                                                Return False
                                            End If
                                        Else
                                            Call prs_write_to_eventlist("Die Einstellungen für die individuelle Emulation konnten nicht geladen werden.")
                                            Call prs_service_stop()
                                            Return False
                                        End If
                                    Else
                                        Call prs_write_to_eventlist("Die Tourliste konnte nicht geladen werden. (" & emulation.name & ")")
                                        Call prs_service_stop()
                                        Return False
                                    End If
                                Else
                                    Call prs_write_to_eventlist("Die Stationsliste konnte nicht geladen werden. (" & emulation.name & ")")
                                    Call prs_service_stop()
                                    Return False
                                End If
                            Else
                                Call prs_write_to_eventlist("Die Auftragsliste konnte nicht geladen werden. (" & emulation.name & ")")
                                Call prs_service_stop()
                                Return False
                            End If
                        Else
                            Call prs_write_to_eventlist("Die Fahrzeugliste konnte nicht geladen werden. (" & emulation.name & ")")
                            Call prs_service_stop()
                            Return False
                        End If
                    Else
                        Call prs_write_to_eventlist("Die Emulationseinstellungen konnten nicht geladen werden. (" & emulation.name & ")")
                        Call prs_service_stop()
                        Return False
                    End If
                Next
            End If
            ' Reached only when every emulation passed all nine loaders, or when there were none.
            Return True
        Catch ex As Exception
            Call puss_log_data(User, ex, debug_path)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' For each emulation it starts six background threads: file watcher, position, order state,
    ''' data from device, FMS status and general status. Each thread is bound to the object from its
    ''' own pusf_DeepClone call. There is no Nothing check here, so a list that is Nothing throws,
    ''' the exception is caught, and the function returns False. Threads that have already started
    ''' keep running when a later iteration throws.
    ''' </summary>
    Public Function puf_load_threads() As Boolean
        Try

            For Each emulation As IEmulation In _EmulationList
                Dim _cls_emulation As IEmulation

                ' AddressOf captures the object held in _cls_emulation when the delegate is
                ' created, so reassigning the variable for the next thread does not retarget
                ' threads already started.
                _cls_emulation = pusf_DeepClone(emulation)

                ' Neue Thread erstellen, indem man die Methode des Objekts übergibt
                Dim emulation_thread_Filewatcher As Threading.Thread = New Threading.Thread(AddressOf _cls_emulation.pus_Filewatcher)

                With emulation_thread_Filewatcher
                    ' Background threads do not keep the process alive; they end when the
                    ' foreground threads end.
                    .IsBackground = True
                    ' The thread names do not include the emulation name, so threads of different
                    ' emulations carry the same names.
                    .Name = "TALNOTIX.Service.NET - Emulation Filewatcher"
                    .Start()
                End With

                _cls_emulation = pusf_DeepClone(emulation)
                Dim emulation_thread_Position As Threading.Thread = New Threading.Thread(AddressOf _cls_emulation.pus_Position)

                With emulation_thread_Position
                    .IsBackground = True
                    .Name = "TALNOTIX.Service.NET - Emulation Position"
                    .Start()
                End With

                _cls_emulation = pusf_DeepClone(emulation)
                Dim emulation_thread_Status As Threading.Thread = New Threading.Thread(AddressOf _cls_emulation.pus_Order_State)

                With emulation_thread_Status
                    .IsBackground = True
                    .Name = "TALNOTIX.Service.NET - Emulation Status"
                    .Start()
                End With

                _cls_emulation = pusf_DeepClone(emulation)
                Dim emulation_thread_From_Device As Threading.Thread = New Threading.Thread(AddressOf _cls_emulation.pus_From_Device)

                With emulation_thread_From_Device
                    .IsBackground = True
                    .Name = "TALNOTIX.Service.NET - Emulation vom Device"
                    .Start()
                End With

                _cls_emulation = pusf_DeepClone(emulation)
                Dim emulation_thread_FMSStatus As Threading.Thread = New Threading.Thread(AddressOf _cls_emulation.pus_FMSStatus)

                With emulation_thread_FMSStatus
                    .IsBackground = True
                    .Name = "TALNOTIX.Service.NET - FMSStatus vom Device"
                    .Start()
                End With

                _cls_emulation = pusf_DeepClone(emulation)
                Dim emulation_thread_Status_Device As Threading.Thread = New Threading.Thread(AddressOf _cls_emulation.pus_Status)

                With emulation_thread_Status_Device
                    .IsBackground = True
                    .Name = "TALNOTIX.Service.NET - Status allegmein vom Device"
                    .Start()
                End With

                ' Written directly to the debug file, not queued, so this line never reaches the
                ' event log.
                puss_log_data(User, "Die Emulation " & emulation.name & " wurde erfolgreich geladen.", debug_path, False)


            Next


            Return True
        Catch ex As Exception
            Call puss_log_data(User, ex, debug_path)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Joins all queued messages into one entry in the Application log. Example: queued "A" and "B"
    ''' give "A", CRLF, CRLF, "B", CRLF, CRLF. An empty queue writes an empty entry.
    ''' </summary>
    Private Sub prs_write_to_eventlog([error] As Boolean)
        Try
            Dim errortext As String = ""
            For Each str As String In Eventlist
                errortext &= str
            Next

            If [error] = False Then
                'Nachricht aufzeichnen
                Call pusf_WriteToEventLog(errortext, Diagnostics.EventLogEntryType.Information, "Application")
            Else
                'Fehler aufzeichnen
                Call pusf_WriteToEventLog(errortext, Diagnostics.EventLogEntryType.Error, "Application")
            End If

            ' Clears only after the write; if pusf_WriteToEventLog throws, the messages stay
            ' queued and reappear in the next flush.
            Eventlist.Clear()
        Catch ex As Exception
            Call puss_log_data(User, ex, debug_path)
        End Try
    End Sub

    ''' <summary>
    ''' Handles Me.service_load_success, so it runs synchronously inside RaiseEvent in pus_start.
    ''' </summary>
    Private Sub prs_service_load_success() Handles Me.service_load_success
        Try

            Call prs_write_to_eventlog(False)

        Catch ex As Exception
            Call puss_log_data(User, ex, debug_path)
        End Try
    End Sub

    ''' <summary>
    ''' Order is flush, then event, then service, then monitor. All four steps share one Try, so if
    ''' sc_Service.Stop throws, the monitor is not stopped and the exception is only logged.
    ''' </summary>
    Private Sub prs_service_stop()
        Try
            Call prs_write_to_eventlog(True)
            RaiseEvent service_stop()
            If Not sc_Service Is Nothing Then sc_Service.Stop()
            If Not sc_Monitor Is Nothing Then sc_Monitor.Stop()
        Catch ex As Exception
            Call puss_log_data(User, ex, debug_path)
        End Try

    End Sub

    Private Sub prs_write_to_eventlist(str As String)
        Try
            ' The two CRLF pairs give a blank line between messages when prs_write_to_eventlog
            ' joins them.
            Eventlist.Add(str & vbCrLf & vbCrLf)
            ' Logs at once as well, so messages reach the debug file even when the queue is never
            ' flushed.
            Call puss_log_data(User, str, debug_path, False)

        Catch ex As Exception
            Call puss_log_data(User, ex, debug_path)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user and then sets dir_config and zip, so these two values come from here whatever
    ''' the account data held. An account of "0000" is rejected as a wrong configuration.
    ''' </summary>
    Public Function puf_load_account() As Boolean
        Try
            '-------------------------------------------------------------------------------------
            ' aktuellen User mit den Daten aus dem Accountfile füllen
            '-------------------------------------------------------------------------------------
            Call puss_load_user(_User)
            _User.dir_config = dir_config
            _User.zip = "1"

            ' Pfad der Servicedebug.xml vom User festlegen
            debug_path = Path.Combine(_User.dir_debug, filename_debug)
            If _User.account = "0000" Then
                Call puss_log_data(_User, "Falsche Konfiguration des Benutzers. Bitte überprüfen Sie ihre Einstellungen.", debug_path, True)
                Return False
            End If
            Return True
        Catch ex As Exception
            Call puss_log_data(User, ex, debug_path)
            Return False
        End Try
    End Function

    Public Function puf_load_appliancelist() As Boolean
        Try
            ' Replaces the list instead of filling it, so other code still holding the old list
            ' does not see the new entries.
            ApplianceList = pusf_get_ApplianceList(_User)
            Return True
        Catch ex As Exception
            Call puss_log_data(User, ex, debug_path)
            Return False
        End Try
    End Function

    Public Function puf_load_devicecategory_list() As Boolean
        Try

            ' Must run after puf_load_appliancelist, because puss_get_devicecategory is passed
            ' ApplianceList together with the newly fetched categories.
            Me.DeviceCategoryList = pusf_get_devicecategory_list(_User, Nothing, "json")
            Call puss_get_devicecategory(_User, ApplianceList, Me.DeviceCategoryList)

            Return True
        Catch ex As Exception
            Call puss_log_data(User, ex, debug_path)
            Return False
        End Try
    End Function

    Public Function puf_load_fileexceptionlist() As Boolean
        Try
            Dim fileexceptionlist_path As String = Path.Combine(dir_config, filename_fileexceptionlist)
            ' A missing file returns False, which makes puf_load_default stop the service; an
            ' existing but unreadable file throws and also returns False.
            If File.Exists(fileexceptionlist_path) Then
                ' The current instance is passed along, and the result replaces _FileExceptions.
                _FileExceptions = pusf_default_Deserialisieren(fileexceptionlist_path, _FileExceptions)
            Else
                Call puss_log_data(User, "Keine FileExceptionList gefunden.", debug_path, True)
                Return False
            End If
            Return True
        Catch ex As Exception
            Call puss_log_data(User, ex, debug_path)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each worker flag is compared with the string "1". The function returns True once the threads
    ''' are started, whatever their bodies later do. Example: Filewatcher "1", Devicewatcher "0",
    ''' DriverCardGatewayActive "1" and EDKActive "0" start two threads, TALNOTIX-Filewatcher and
    ''' TALNOTIX-DriverCard.
    ''' </summary>
    Public Function puf_load_talnotix() As Boolean
        Try
            ' Only a master TALNOTIX can run in debug mode. Otherwise DebugFlag stays False whatever
            ' User.debug is.
            Dim DebugFlag As Boolean = False
            If _User.MasterTALNOTIX = "1" Then ' Wenn das Device als Master konfiguriert ist.
                If User.debug = "0" Then
                    DebugFlag = False  ' Kein Debugmodus (Informationen werden ins Event-Log geschrieben)
                Else
                    DebugFlag = True   ' Debugmodus (Informationen werden in die Debug-Datei geschrieben)
                End If
            End If

            ' Each watcher thread below gets its own TALNOTIX instance, not this one.
            _cls_TALNOTIX = New TALNOTIX(_User, _FileExceptions, _ApplianceList, DebugFlag)

            If _User.Filewatcher = "1" Then
                Dim neuesTALNOTIX As TALNOTIX = New TALNOTIX(_User, _FileExceptions, _ApplianceList, DebugFlag)
                ' Only the file watcher and device watcher instances get the category list; the
                ' card reader and EDK instances are built without it.
                neuesTALNOTIX.DeviceCategoryList = DeviceCategoryList
                Dim neueDirectory As Threading.Thread = New Threading.Thread(AddressOf neuesTALNOTIX.pus_TALNOTIX_Filewatcher)
                With neueDirectory
                    .IsBackground = True
                    .Name = "TALNOTIX-Filewatcher"
                    .Start()
                End With
                Call puss_log_data(User, "TALNOTIX-Filewatcher wurde geladen.", debug_path, False)
            End If


            If _User.Devicewatcher = "1" Then
                Dim neuesTALNOTIX As TALNOTIX = New TALNOTIX(_User, _FileExceptions, _ApplianceList, DebugFlag)
                neuesTALNOTIX.DeviceCategoryList = DeviceCategoryList
                ' A lambda is used because prs_FilelistFromGateway takes an argument; the thread
                ' calls it with Nothing.
                Dim neueDirectory As Threading.Thread = New Threading.Thread(Sub() neuesTALNOTIX.prs_FilelistFromGateway(Nothing))
                With neueDirectory
                    .IsBackground = True
                    .Name = "TALNOTIX-Devicewatcher"
                    .Start()
                End With
                Call puss_log_data(User, "TALNOTIX-Devicewatcher wurde geladen.", debug_path, False)
            End If
            ' The driver card and EDK starts each have their own Try. An exception in either is
            ' logged but does not make puf_load_talnotix return False.
            Try
                ' Or evaluates both comparisons; either flag, or both, starts a single card reader
                ' thread.
                If _User.DriverCardActive = "1" Or _User.DriverCardGatewayActive = "1" Then
                    Dim neuesTALNOTIX As TALNOTIX = New TALNOTIX(_User, _FileExceptions, _ApplianceList, DebugFlag)
                    Dim neueCardreader As Threading.Thread = New Threading.Thread(AddressOf neuesTALNOTIX.prs_CardReader)
                    With neueCardreader
                        .IsBackground = True
                        .Name = "TALNOTIX-DriverCard"
                        .Start()
                    End With
                    Call puss_log_data(User, "TALNOTIX-DriverCard wurde geladen.", debug_path, False)
                End If
            Catch ex As Exception
                puss_log_data(User, ex, debug_path)
            End Try
            Try

                If _User.EDKActive = "1" Then
                    Dim neuesTALNOTIX As TALNOTIX = New TALNOTIX(_User, _FileExceptions, _ApplianceList, DebugFlag)
                    Dim neueEDK As Threading.Thread = New Threading.Thread(AddressOf neuesTALNOTIX.prs_EDK)
                    With neueEDK
                        .IsBackground = True
                        .Name = "TALNOTIX-EDK"
                        .Start()
                    End With
                    Call puss_log_data(User, "TALNOTIX-EDK wurde geladen.", debug_path, False)
                End If
            Catch ex As Exception
                puss_log_data(User, ex, debug_path)
            End Try
            ' Returned even when the card reader or EDK start threw, because those exceptions are
            ' caught in their own Try blocks.
            Return True
        Catch ex As Exception
            Call puss_log_data(User, ex, debug_path)
            Return False
        End Try
    End Function

End Class
