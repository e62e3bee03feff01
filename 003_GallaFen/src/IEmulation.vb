''' <summary>
''' Sets out the surface any emulation implementation must expose: settable properties for the
''' shared account, exception, vehicle, station, tour, order and status objects, a group of string
''' file names, coordinate settings and FTP settings, plus parameterless pus_ subs and
''' Boolean-returning puf_Load_ functions. The interface fixes no call order, so any required
''' sequencing lies with the implementer.
''' </summary>
Public Interface IEmulation

    Property delayTime As Integer
    Property user As Account
    Property fileexception As FileExceptionList
    Property cls_Vehiclelist As Vehiclelist
    Property cls_Stationlist As Stationlist
    Property cls_Tourlist As Tourlist
    Property cls_Orderlist As Orderlist
    Property cls_FileEnableList As FileEnable
    Property cls_EMU As Emulation
    Property cls_emulation_type As emulation_type
    Property lst_emulation_type As List(Of emulation_type)
    Property Appliancelist As List(Of Appliance)
    Property filename_vehicle As String
    Property filename_orderstate As String
    Property filename_stationstate As String
    Property filename_tourstate As String
    Property filename_fmsstatus As String
    Property filename_fmsbereichstatus As String
    Property filename_ereignis As String
    Property filename_fahrerstatuswechsel As String
    Property filename_fahrerzeitkonto As String
    Property filename_emulation As String
    Property filename_emulation_type As String
    Property filename_debug As String
    Property filename_individualAssignListTour As String
    Property filename_individualAssignListStation As String
    Property filename_individualAssignListTask As String
    Property filename_status As String
    Property filename_unitTranslation As String
    Property name As String
    ''' <summary>
    ''' The three IndividualAssign properties share one type, IndividualAssignTotal, so nothing in
    ''' the type separates tour, station and task data.
    ''' </summary>
    Property cls_IndividualAssignTour As IndividualAssignTotal
    Property cls_IndividualAssignStation As IndividualAssignTotal
    Property cls_IndividualAssignTask As IndividualAssignTotal
    Property cls_UnitTranslationList As UnitTranslationList
    Property cls_FMSStatuslist As FMSStatuslist
    Property cls_Status As VehiclelistWithExtensions
    Property Coordinate_format As String
    Property Coordinate_delimiter As String
    ''' <summary>
    ''' Every FTP setting, including FTP_Port, is a String, so any parsing or validation is left to
    ''' the implementer.
    ''' </summary>
    Property FTP_Server As String
    Property FTP_User As String
    Property FTP_Password As String
    Property FTP_Port As String
    Property FTP_Version As String

    ''' <summary>
    ''' The three parameters have the same types as the user, fileexception and Appliancelist
    ''' properties.
    ''' </summary>
    Sub pus_New(ByVal user As Account, ByVal fileexceptions As FileExceptionList, ByVal ApplianceList As List(Of Appliance))
    Sub pus_Filewatcher()
    Sub pus_From_Device()
    Sub pus_Position()
    Sub pus_Order_State()
    Sub pus_FMSStatus()
    Sub pus_Status()
    ''' <summary>
    ''' Every puf_Load_ function takes no arguments and reports only a Boolean, so any input it
    ''' reads must already be held by the implementer.
    ''' </summary>
    Function puf_Load_OrderStateList() As Boolean
    Function puf_Load_StationStateList() As Boolean
    Function puf_Load_TourStateList() As Boolean
    Function puf_Load_VehicleList() As Boolean
    Function puf_Load_EmulationConfig() As Boolean
    Function puf_Load_EmulationDirectory() As Boolean
    Function puf_Load_IndividualAssignList() As Boolean
    Function puf_Load_UnitTranslationList() As Boolean
    Function puf_Load_FMSStatusList() As Boolean
    Function puf_Load_Status() As Boolean

End Interface
