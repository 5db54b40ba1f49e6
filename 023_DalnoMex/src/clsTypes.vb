Imports System.IO
Imports System.Xml.XPath
Imports System.Windows.Forms
Imports ADODB

#Region "Communication enums"

''' <summary>
''' Values are explicit and not in numeric order, so each member keeps its number when members are
''' added or moved. As Byte limits them to 0 to 255.
''' </summary>
Public Enum ControllerType As Byte
    NONE = &H0
    AC2000_BROILER = 2
    AC2000_BREEDER = 3
    AC2000_HP_BROILER = 8
    AC2000_PLUS_BROILER = 31
    AC2000_PLUS_BREEDER = 30
    PLATINUM_PLUS = 23
    PLATINUM_2_82 = 28
    RSW2 = 4
    SMART = 61
    RFS6 = 5
    COMMUNICATOR_TYPE = 127
    AC2000 = AC2000_BROILER
    BREEDING = AC2000_BREEDER
    ONLY_PUMPS = AC2000_HP_BROILER
    AC2000Plus = AC2000_PLUS_BROILER
    AC2000SE = AC2000_PLUS_BREEDER
    CUBEIII = PLATINUM_PLUS
    PLATINUM_BY_EGG = PLATINUM_2_82
    SMART_CONTROLLER = SMART
    ' Names of 014 clsControllerMenu: broiler and breeder models pick a menu mode; the two
    ' climate models with a vent mode pick it from the vent mode.
    BRiZA = AC2000_BROILER
    eBRiZA = AC2000_PLUS_BROILER
    BROEEprom = AC2000_HP_BROILER
    BREE = AC2000_BREEDER
    eBREE = AC2000_PLUS_BREEDER
    BROEEpromC = PLATINUM_PLUS
    BREEC = PLATINUM_2_82
End Enum

Public Structure DeviceProtocolPreferences
    Dim ProtocolVersion As Integer
    Dim IsBigEndian As Boolean
    Dim DeviceType As Integer
End Structure

#End Region

#Region "History and collect"

#Region "History Error Object"

Public Structure HistoryErrorObject
    Dim ErrorCode As Integer
    Dim ErrorDescription As String
    Dim Table As String
    Dim HouseID As Integer
    Dim HouseName As String
    Dim CollectState As String
End Structure

#End Region

#Region "HotKeys"

Public Enum HotKeysStatus As Integer
    IDLE
    READING
    READ_FAIL
    READ_DONE
    REFRESH_DONE
    REFRESH_FAIL
End Enum

#End Region

#Region "Collect"

''' <summary>
''' Members take implicit values 0 to 11 in listed order, so inserting one shifts every later value.
''' </summary>
Public Enum COLLECT_RESULOTION
    One_Minute
    Five_Minutes
    Ten_Minutes
    Fifteen_Minutes
    Thirty_Minutes
    One_Hour
    Two_Hours
    Four_Hours
    Eight_Hours
    Ten_Hours
    Twelve_Hours
    OnceADay
    _1_MINUTE = One_Minute
    _5_MINUTE = Five_Minutes
    _10_MINUTE = Ten_Minutes
    _15_MINUTE = Fifteen_Minutes
    _30_MINUTE = Thirty_Minutes
    _1_HOUR = One_Hour
    _2_HOUR = Two_Hours
    _4_HOUR = Four_Hours
    _8_HOUR = Eight_Hours
    _10_HOUR = Ten_Hours
    _12_HOUR = Twelve_Hours
    _24_HOUR = OnceADay
End Enum

Public Enum COLLECT_RESULOTION_TIME_FORMAT
    InMiliSecoconds
    InSecoconds
    InHour
    InTime
    SECONDS = InMiliSecoconds
    MINUTES = InSecoconds
    HOURS = InHour
    DATE_AND_TIME = InTime
End Enum

Public Enum CollectStatus
    Collect_Complete_OK = 0 'Collect finished as planned. (complete 100%). May be with er message.
    Collect_Aborted_By_User = 1  'Collect was ran but user Aborted the collection
    Collect_Complete_With_Error = 2 'Something went wrong in process (might cause collection to has error.)
    Collect_Faild_General = 3 'no cod access,..
    Collect_Failed_Network = 4
End Enum

#End Region

#Region "Data grid view events enum"
Public Enum DataGridViewEvents
    CellClick
    CellEnter
    CellEndEdit
    CellContentClick
    ' Names the Ralsator (019) tables use.
    CellMouseEnter
    CellValueChanged
    SelectionChanged
    DownGridSelectionChanged
    DownGridTextChanged
End Enum
#End Region

#End Region

#Region "Date and time"

Public Enum ActionToPerformInUpperLevel
    None
    ShowCalender
    UpdateGrid
    PerformActionOnGridUpperCell
    ' Names the Ralsator (019) tables use.
    [Nothing] = None
    SelectionChanged
    ValidateDownGrid
End Enum

#End Region

#Region "Webserver file transmission types"
Public Enum DataDirection
    DATA_TO_CONTROLLER
    DATA_TO_PC
    ' Names the table classes use (014). SendData and ReceiveData name what the controller does.
    ReceiveData = DATA_TO_CONTROLLER
    StructureToBuffer = DATA_TO_CONTROLLER
    write_to_plc = DATA_TO_CONTROLLER
    DataToTransmit = DATA_TO_CONTROLLER
    ViewToTransmit = DATA_TO_CONTROLLER
    Incoming = DATA_TO_PC
    Receive = DATA_TO_PC
    SendData = DATA_TO_PC
    FromBufferToMember = DATA_TO_PC
    FromBufferToStruct = DATA_TO_PC
    read_from_plc = DATA_TO_PC
    DataToView = DATA_TO_PC
    TransmitToView = DATA_TO_PC
    ' Names the Ralsator (019) tables use.
    Pack = DATA_TO_CONTROLLER
    FromLanguage_ToProperty = DATA_TO_CONTROLLER
    from_screen = DATA_TO_CONTROLLER
    FromDataTableToStruct = DATA_TO_CONTROLLER
    WriteToBuffer = DATA_TO_CONTROLLER
    WINDOW_TO_STRUCT = DATA_TO_CONTROLLER
    ToByteArray = DATA_TO_CONTROLLER
    TableToControllerAppl = DATA_TO_CONTROLLER
    TO_TABLE = DATA_TO_CONTROLLER
    StructToBuffer = DATA_TO_CONTROLLER
    FromObjectPropertiesToByteArray = DATA_TO_CONTROLLER
    FromGridToStruct = DATA_TO_CONTROLLER
    FROM_OBJECT_TO_PLC = DATA_TO_CONTROLLER
    WriteToStructure = DATA_TO_CONTROLLER
    ' Names the pig tables (007) use.
    FromStructToController = DATA_TO_CONTROLLER
    FromControllerToStruct = DATA_TO_PC
    Copy_From_Table_To_Struct = DATA_TO_CONTROLLER
    ClassToTable = DATA_TO_CONTROLLER
    ToDataTable = DATA_TO_CONTROLLER
    Conv_Buf_To_Mem = DATA_TO_PC
    Copy_From_Struct_To_Table = DATA_TO_PC
    FromProperty_ForView = DATA_TO_PC
    ToStructure = DATA_TO_PC
    to_screen = DATA_TO_PC
    ToDataStructure = DATA_TO_PC
    read_variable_from_buffer = DATA_TO_PC
    Load = DATA_TO_PC
    Read = DATA_TO_PC
    [Get] = DATA_TO_PC
    FromStructToGrid = DATA_TO_PC
    FromControler = DATA_TO_PC
    FromBufferToStructure = DATA_TO_PC
    FROM_PLC_TO_OBJECT = DATA_TO_PC
    BufferToStruct = DATA_TO_PC
    ' Names the Smart tables (028) use.
    Device_to_DataStructure = DATA_TO_PC
    RecToPC = DATA_TO_PC
    DataStructure_to_Device = DATA_TO_CONTROLLER
    ' Names the AC2000 tables (013) use.
    GridToBuffer = DATA_TO_CONTROLLER
    StructureToArray = DATA_TO_CONTROLLER
    ObjectToByteArray = DATA_TO_CONTROLLER
    SendToErrLog = DATA_TO_CONTROLLER
    FromBufferToData = DATA_TO_PC
    ConvReadFromBuffer = DATA_TO_PC
    ' Names the AC2000 breeder tables (016) use.
    WindowsToDevice = DATA_TO_CONTROLLER
    DeviceToWindows = DATA_TO_PC
    ' Names the 4.03/4.05 tables (001, 002) use.
    to_struct = DATA_TO_PC
    ControllerToWindows = DATA_TO_PC
    FromByteToData = DATA_TO_PC
    DataTableToStruct = DATA_TO_CONTROLLER
End Enum
#End Region

#Region "DOWNLOAD_UPLOAD_SETTING_MESSAGES"

''' <summary>
''' None is -1, so a zero-initialised variable of this type is Controller_Ver_Mismatch, not None.
''' ReadDataTagValue's default of None stands for no error.
''' </summary>
Public Enum DOWNLOAD_UPLOAD_SETTING_MESSAGES
    None = -1
    Controller_Ver_Mismatch
    Table_Ver_Mismatch
    TempDefinition_Table
    Failed_To_Read_Table_Settings
    Failed_To_Transmit_Table_Settings
    Uplaod_Failed
    Load_Controller_Setting
    File_Not_Found
    Create_Target_Tables_List
    Controller_Type_Mismatch
    General_Error
    Table_Not_Found
    Create_SettingFile
    Add_Data_To_SettingFile
    Failed_To_Copy_Table_Data
    Failed_To_Read_Table_Data
    Downloading
    Uploading
    Finish_Download
    Finish_Upload
    DownloadDataFromTable
    DownloadAbortByUser
    UploadAbortByUser
    ReadHouseSettingFromFile
    ReadTableDataFromSettingsFile
    Uplaod_Table
End Enum

''' <summary>
''' This enum has the same names as DOWNLOAD_UPLOAD_SETTING_MESSAGES but fewer members. From
''' File_Not_Found on the values differ (6 here, 7 there), so convert between them by name, not by
''' number.
''' </summary>
Public Enum DOWNLOAD_UPLOAD_ERRORS
    None = -1
    Controller_Ver_Mismatch
    Table_Ver_Mismatch
    TempDefinition_Table
    Failed_To_Read_Table_Settings
    Failed_To_Transmit_Table_Settings
    Uplaod_Failed
    File_Not_Found
    Controller_Type_Mismatch
    General_Error
    Table_Not_Found
    Failed_To_Copy_Table_Data
    Failed_To_Read_Table_Data
End Enum

#End Region

#Region "Enums for Grid creation"

''' <summary>
''' A structure with reference fields: copying it shares the same lists and DataTable. In a new
''' value, those fields are Nothing until assigned.
''' </summary>
Public Structure GridProperties
    Dim TotalRows As Integer
    Dim TotalColumns As Integer
    Dim ColumnsAlignment As List(Of DataGridViewContentAlignment)
    Dim GridCellsDefinition As List(Of GridCellDefinition)
    Dim Data As DataTable
    Dim IsReadOnly As Boolean
    Dim EditedCellRow As Integer
    Dim EditedCellColumn As Integer
    Dim ShowColumnsHeaders As Boolean
    Dim ShowCaption As Boolean
    Dim MoreGridData As List(Of GridProperties)
End Structure

Public Structure GridCellDefinition
    Dim CellRow As Integer
    Dim CellColumn As Integer
    Dim CellType As GridCellType
    Dim IsReadOnly As Boolean
End Structure

''' <summary>
''' Command IDs the tables name (019 FeedInventory, WeekOfFlock; the same numbers as 020's).
''' </summary>
Public Enum TableCommandID
    CMDweek_flock = 93
    CMDfeed_inventory = 98
End Enum

Public Enum GridCellType
    TextBox
    ComboBox
    CheckBox
    NoCellType = TextBox
    ' Names the Ralsator (019) tables use.
    CheckBoxCell = CheckBox
End Enum
#End Region

#Region "Enums"
''' <summary>
''' NOT_EXIST is 0, the value of a new variable.
''' </summary>
Public Enum EXIST_STATUS As Byte
    NOT_EXIST
    EXIST
End Enum

''' <summary>
''' ALL is 0, so F_BIN1 to F_BIN4 carry their bin number as their value.
''' </summary>
Public Enum ActiveFeedBin As Byte
    ALL
    F_BIN1
    F_BIN2
    F_BIN3
    F_BIN4
    ' Names the Ralsator (019) tables use.
    Feed_Bin_01 = F_BIN1
End Enum

Public Enum Alarm_Status As Byte
    OFF
    RESET
    _ON
    ''' <summary>
    ''' The alarm slot holds no alarm (014 alarm tables).
    ''' </summary>
    NoExist
    EMPTY = NoExist
    Undefined = NoExist
    Active = _ON
    ACTIV = _ON
    EXIST = _ON
    NoActive = OFF
    INACTIV = OFF
    GONE = OFF
    ' Names the Ralsator (019) tables use.
    ALL_ALARMS_ARE_OFF = OFF
    NO_ACTIVE_ALARM = OFF
    ATLEAST_ONE_ALARM_IS_ON = _ON
End Enum

Public Enum CONFIG_SET
    Save_And_Load
    Main_Screen
    Main_Screen_Field
    Tables_Colors
    Sms
    Control
    Collect
    Collect_Tables
    Font
    Globals
    Columns_width
End Enum

Public Enum CONTROLLERS_MAIN_SCREEN_TYPES
    AC2000
    COMM_N_SENS
    PLATINUM_2_21
    PLATINUM_2_23
    PLATINUM_2_32
    PLATINUM_2_82
    SMART
    RFS6
End Enum


Public Enum CapcityUnits
    M3H
    CFM
    Amp = M3H
    m_h3 = M3H
    ' Names the Ralsator (019) tables use.
    CBM_H = M3H
    Metric = M3H
    cubic_meter_per_hour = M3H
    ' Names of the pig setup (007).
    M3_PIG = M3H
    ft3_PIG = CFM
End Enum

Public Enum BelowMinOrOverMax
    InRange
    BelowMin
    OverMax
End Enum

#End Region

#Region "Controller loading"

Public Enum ControllerLoadingState
    IDLE
    LOADING
    DONE_OK
    DONE_ERROR
End Enum

#End Region


#Region "Communication"

''' <summary>
''' Members are grouped between ..._START and ..._END markers. Put a new member inside the right
''' pair so each group's values stay contiguous.
''' </summary>
Public Enum CommunicationStatus
    IDLE
    ABORT
    HISTORY_TABLES_READ_STATES_START
    START_READ_CONTROLLER_DB_PROPERTY
    READING_CONTROLLER_DB_PROPERTY
    READING_CONTROLLER_DB_PROPERTY_DONE
    START_READ_CONTROLLER_HISTORY_RELATED_TABLE
    READING_CONTROLLER_HISTORY_RELATED_TABLE
    READING_CONTROLLER_HISTORY_RELATED_TABLE_DONE
    START_READ_CONTROLLER_HISTORY_TABLE
    READING_CONTROLLER_HISTORY_TABLE
    READING_CONTROLLER_HISTORY_TABLE_DONE
    READING_CONTROLLER_HISTORY_TABLE_FAILED
    ABORT_HISTORY_READ_PROCESS
    HISTORY_TABLE_READ_STATES_END
    NONE_HISTORY_TABLES_READ_STATES_START
    READING_DATA
    READING_DATA_DONE
    READING_ALL_DATA_DONE
    READING_DATA_FAILED
    LOAD_CONTROLLER_DATA_TO_GRID_FAILED
    NONE_HISTORY_TABLES_READ_STATES_END
    NONE_SET_TABLES_TRANSMIT_STATES_START
    TRANSMITING_DATA
    TRANSMITING_DATA_DONE
    TRANSMITING_DATA_DONE_REFRESH
    TRANSMITING_DATA_DONE_MESSAGE
    TRANSMITING_DATA_DONE_REFRESH_MESSAGE
    TRANSMITING_DATA_FAILED
    NONE_SET_TABLES_TRANSMIT_STATES_END
    SET_TABLES_READ_STATES_START
    READING_SET_DATA
    READING_SET_DATA_DONE
    READING_SET_ALL_DATA_DONE
    READING_SET_DATA_FAILED
    LOAD_CONTROLLER_SET_DATA_TO_GRID_FAILED
    SET_TABLES_READ_STATES_END
    SET_TABLES_TRANSMIT_STATES_START
    TRANSMITING_SET_DATA
    TRANSMITING_SET_DATA_DONE
    TRANSMITING_SET_DATA_DONE_REFRESH
    TRANSMITING_SET_DATA_DONE_MESSAGE
    TRANSMITING_SET_DATA_DONE_REFRESH_MESSAGE
    TRANSMITING_SET_DATA_FAILED
    SET_TABLES_TRANSMIT_STATES_END
    SENDTO_INITIALIZE
    SENDTO_TRANSMIT_DATA
    SENDTO_TRANSMIT_TO_ALL
    SENDTO_TRANSMIT_OK
    SENDTO_TRANSMIT_FAILED
    SENDTO_REALYS_TABLE
    SENDTO_TRANSMIT_DONE
    SENDTO_FINISH_TRANSMIT
    SENDTO_TRANSMITING
    REQUEST_TO_DISCONNECT
    DISCONNECTED
    REDIAL
    NETWORK_ERROR
    COMMUNICATION_ERROR
    NETWORK_RECOVERED
    COMM_N_SENSE_CALIBRATION_PROCESS_START
    COMM_N_SENSE_CALIBRATION_PROCESS_DONE
    ABORT_BY_USER
    HANGUP_BY_USER
    ' Names cTable.ReadRelatedTables uses (014).
    ReceivedAll = READING_ALL_DATA_DONE
    ControllerNotInstalled = READING_DATA_FAILED
End Enum

''' <summary>
''' OFFLINE is 0 and NONE is 3, so a new variable starts as OFFLINE.
''' </summary>
Public Enum ConnectionStatus
    OFFLINE
    CONNECTED
    DISCONNECTED
    NONE
End Enum

#End Region

#Region "Lang type"
Public Enum Lang
    NONE
    ENGLISH
    DANISH
    SPANISH
    POLISH
    ITALIAN
    FRENCH
    CHINESE
    HEBREW
    GREEK
    RUSSIAN
    PORTUGUESE
    JAPANESE
    KEY = NONE
    ENG = ENGLISH
    HE = HEBREW
End Enum
#End Region

#Region "Column display"

Public Enum Column_Special_Presentation
    DateColumn
    TextColumn
    asdatetime_no_time = DateColumn
    remove_edit_meaning_combobox = TextColumn
    DashesForValueFour
    ' Names the Ralsator (019) tables use.
    Cal_D = DateColumn
    ShowDecimalZero
    Minus
    MaxMinInRangeTT
    ' Name the 4.05 tables (002) use.
    Merged
End Enum

#End Region

#Region "Data validation"

''' <summary>
''' IDLE is the last member, so the default value 0 is VALIDATE_DONE, not IDLE.
''' </summary>
Public Enum ControllersValidationStates
    VALIDATE_DONE
    VALIDATE_SUCCEEDED
    VALIDATE_FAILED
    VALIDATE_START
    VALIDATING
    IDLE
End Enum

''' <summary>
''' DB_IDLE is the last member, so the default value 0 is DB_VALIDATE_DONE.
''' </summary>
Public Enum DatabaseValidationStates
    DB_VALIDATE_DONE
    DB_VALIDATE_SUCCEEDED
    DB_VALIDATE_FAILED
    DB_VALIDATE_START
    DB_VALIDATING
    DB_IDLE
End Enum

Public Enum ControllerTableFunctionalityType
    Calibration_Table
    Setting_Table
    Calibration_And_Setting
    NONE
    ' Names the Ralsator (019) tables use.
    RO
End Enum

Public Enum ControllerInfoCheckLevel
    CheckAll
    CheckTypeOnly
    CheckIDOnly
    CheckMajorOnly
    CheckMajorAndMinor
    CheckMajorAndID
    CheckMajorAndMinorAndID
    CheckType = CheckTypeOnly
    CheckVersionMajorOnly = CheckMajorOnly
    CheckVersionMajorMinorOnly = CheckMajorAndMinor
    CheckIDAndVersionMajor = CheckMajorAndID
    CheckIDMajorAndMinor = CheckMajorAndMinorAndID
    ' Names the collect and save/load settings of 025 use.
    AllFields = CheckAll
    ID = CheckIDOnly
    TypeID = CheckIDOnly
    NameID = CheckIDOnly
    NoCheck = CheckType
End Enum

#End Region

#Region "Coutdown events"

Public Enum CountdownEventsID
    AutoCollectStart
    AutoCollectTurnOffFinishedMessage
    ApplicationShutdown
End Enum

#End Region
