' Shared enums and structures for controller types, collection, grids, data direction, alarms,
' settings transfer and communication states. Most enums pile aliases onto a few base values, so
' several names mean the same number, and only that number reaches any comparison, cast or stored
' field. A member without an explicit value takes the previous member's value plus one, even when
' that previous member is an alias, so some later names coincide with unrelated earlier ones. The
' structures are plain value types whose string, list and table fields start as Nothing.
Imports System.IO
Imports System.Xml.XPath
Imports System.Windows.Forms
Imports ADODB

#Region "Communication enums"

''' <summary>
''' Values are explicit on a Short base, so members can be added anywhere without renumbering, and
''' the largest value, 1119, fits. Where several names share a value, Enum.ToString and Enum.GetName
''' return only one of them, and which one is not guaranteed, so text built from a member's name can
''' change when an alias is added.
''' </summary>
Public Enum ControllerType As Short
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
    ''' <summary>
    ''' From here on, any name assigned another member shares its number; in a Select Case, a later
    ''' Case naming an alias of an earlier one never runs.
    ''' </summary>
    AC2000 = AC2000_BROILER
    BREEDING = AC2000_BREEDER
    ONLY_PUMPS = AC2000_HP_BROILER
    AC2000Plus = AC2000_PLUS_BROILER
    AC2000SE = AC2000_PLUS_BREEDER
    CUBEIII = PLATINUM_PLUS
    PLATINUM_BY_EGG = PLATINUM_2_82
    SMART_CONTROLLER = SMART
    ' Names of SolnoLio clsControllerMenu: broiler and breeder models pick a menu mode; the two
    ' climate models with a vent mode pick it from the vent mode.
    BRiZA = AC2000_BROILER
    eBRiZA = AC2000_PLUS_BROILER
    BROEEprom = AC2000_HP_BROILER
    BREE = AC2000_BREEDER
    eBREE = AC2000_PLUS_BREEDER
    BROEEpromC = PLATINUM_PLUS
    BREEC = PLATINUM_2_82
    ' The RSC2 scales report the numbers of RSC2_TYPES as their type.
    RSC2B = RSC2_TYPES.BROILER
    ''' <summary>
    ''' The RSC2 names take their numbers from RSC2_TYPES, not from this list, so their values
    ''' follow that enum.
    ''' </summary>
    RSC2BRE = RSC2_TYPES.BREEDER
    RSC2T = RSC2_TYPES.TURKEY
    ' Platinum models of PlatinumPro (PlatinumProTableFactory and its tables). Models known by their
    ' code carry it; names that only add a prefix to a code stand for that code.
    _16_DI_16_PIG_NOZZLE_ = 256
    ''' <summary>
    ''' From 256 upward the values no longer fit in a byte; CByte of any of them throws
    ''' OverflowException.
    ''' </summary>
    PRO_B = 257
    icc2_pig = 258
    Platinum_AN_Pig = 259
    _16Blowers_4TMP_CO2_Pigs = 260
    k70_16Blowers_4TMP_CO2_PigsBoom = 261
    Margalit = 262
    BeerSheva = 263
    R1115 = 1115
    Platinum_Intech_t = 264
    Platinum_PkPlus = 265
    PT_IP = 266
    PlatinumProCONU = 267
    PlatinumProCONW = 268
    PlatinumProCONUPlus = 269
    PlatinumProCONWPlus = 270
    DALVIRIX_MVXL = 271
    DALVIRIX_MVXES_TA = 272
    IND85C_New = 273
    IND85C_Old = 274
    Industrial_New = 275
    Industrial_Old = 276
    DIXELL_16R = 277
    DIXELL_18R = 278
    Platinum = 279
    Platinum_Q = 280
    HCFC_PlatinumExpress = 281
    Platinum_Maxi_World = 282
    Platinum_Midi_World_C = 283
    Pigs = 284
    PigsPro = 285
    COMBOX_BN = 286
    Platinum_B_Pro = 287
    CX_Pro = 288
    HydraulicSystem = 289
    CLT_Litening = 290
    ComboxS = 291
    COMBOX_BNA = 292
    COMBOX_IO16 = 293
    STG_3C = 294
    STG_MC = 295
    Platinum_pig_no_AL = 296
    Platinum_pig = 297
    PP_Platinum = 298
    W_Platinum_Compact = 299
    AP01 = 300
    AP08 = 301
    Platinum_Pro = 302
    Platinum_ProPLUS = 303
    Platinum_PROFESSIONAL = 304
    PlatinumPLUS = 305
    Platinum_Pro_Touch = 306
    Platinum_ProPLUS_Touch = 307
    Platinum_PROFESSIONAL_Touch = 308
    PlatinumPLUS_Touch = 309
    Platinum_Touch = 310
    CWT_1101 = 1101
    CWT_1102 = 1102
    CWT_1103 = 1103
    CWT_1107 = 1107
    CWT_1108 = 1108
    CWT_1109 = 1109
    CWT_1118 = 1118
    cMini = 311
    cFans = 312
    CWT_1113 = 1113
    ''' <summary>
    ''' CWT_1115, Platinum_1115_Plus_V1_01 and _1115 all equal R1115 (1115), so the four names are
    ''' one controller type to every comparison.
    ''' </summary>
    CWT_1115 = R1115
    CWT_1116 = 1116
    CWT_1119 = 1119
    GPM_750_FF = 313
    GPM_1000_FF = 314
    GPM_1008 = 315
    GPM_1016 = 316
    PLATINUM_PIG_HACCP = 317
    Hk_HouseAir = 318
    TwoWire_HouseAir = 319
    Platinum_Connect = 320
    AMT_PLUS = 321
    AMT_PLUS_2 = 322
    AB6 = 323
    AB3 = 324
    AB6_PLUS = 325
    IMXCS10 = 326
    IMXCS20 = 327
    ABS = 328
    AFS = 329
    AGS1000 = 330
    PP12_AM04 = 331
    PP30 = 332
    PP36_AM04 = 333
    PP30_AM04 = 334
    PP_30M = 335
    PP12 = 336
    PP_30MA = 337
    Platinum_AC2000 = 338
    Platinum_AC2000_Plus = 339
    Platinum_Broiler_STD = 340
    Platinum_Breeders_STD = 341
    Platinum_Pro_STD = 342
    Platinum_Pro_Breeders_STD = 343
    Platinum_Broiler = 344
    Platinum_Breeders = 345
    Platinum_Turkey = 346
    Platinum_Hatchery = 347
    Platinum_Layers = 348
    Platinum_Legend = 349
    Platinum_Legend_STD = 350
    Platinum_Layers_STD = 351
    Platinum_Pro_Layers_STD = 352
    Platinum_Pro_Legend_STD = 353
    Platinum_Pro_Layers = 354
    Platinum_Pro_Breeders = 355
    Platinum_Pro_Hatchery = 356
    PRO_IND = 357
    PRO_DIR = 358
    PRO_DIR_C = 359
    PRO_RTD = 360
    PRO_PWM = 361
    PRO_PWM_RT = 362
    PRO_DIR_C24 = 363
    PRO_DIR_C6 = 364
    DIR = 365
    IND_SCALE = 366
    CP = 367
    Platinum3B_TLC = 368
    Platinum4B_TLC = 369
    Platinum3B = 370
    Platinum4B = 371
    Platinum2B = 372
    Platinum1B = 373
    PRO_2B = 374
    PRO_3B = 375
    HCS_II_Lighting = 376
    HCS_PCS_Lighting_v2_SimplePid = 377
    HCS_PCS_Lighting_v4 = 378
    HCS_PCS_Lighting_v4_5 = 379
    Greenhouse_PCS_Lighting = 380
    Greenhouse_PCS_Lighting_v1_1 = 381
    Manure_Lighting_v3 = 382
    Manure_Lighting_Beta_v3 = 383
    Hatching_Lighting = 384
    HCS_PCS_Lighting_v2 = 385
    TARGET_P_PLUS = 386
    TARGET_PC_PLUS = 387
    TARGET_WEA_PLUS = 388
    TARGET_AC_PLUS = 389
    TARGET_AC_PP = 390
    TARGET_AC_PUR = 391
    TARGET_3G = 392
    TARGET_3G_ITALY = 393
    TARGET_FLORA_PLUS = 394
    TARGET_BRE_PP6_16 = 395
    TARGET_PIG_PLUS = 396
    TARGET_FOR_P_PLUS = 397
    ANREX_12_6 = 398
    ANREX_12_Cap = 399
    ANREX_Rotem15 = 400
    RTP_Laying_Cap = 401
    RTP_Laying_Line_6 = 402
    ANREX_12_Cap_XL = 403
    RTP_Laying_Cap_XLcap = 404
    ANREX_12_Cap_XLcap = 405
    ePlat_HPR_3 = 406
    ePlat_HPR_3_TPLC = 407
    ePlat_HPR7 = 408
    ePlat_HPR7_TPLC = 409
    CNTRL_03_40A_Bulbs = 410
    CNTRL_03_10A_Boxes = 411
    CNTRL_03_10A = 412
    CNTRL_03_40A_Cable = 413
    CNTRL_3_10KMH = 414
    PT_INFINITY_16 = 415
    Platinum10 = 416
    Platinum8 = 417
    Platinum5 = 418
    PlatinumOptimize1 = 419
    PlatinumOptimize2 = 420
    Titanium2 = 421
    PlatinumM = 422
    Platinum_Jr = 423
    LayingBox = 424
    Type6602 = 425
    Agro = 426
    NovaProGainEasy = 427
    NovaProOutside = 428
    Nova = 429
    Platinum_1107_Plus_V1_01 = CWT_1107
    Platinum_1115_Plus_V1_01 = R1115
    Pig_450 = 430
    Pig_900 = 431
    Breeder_Slave_PRC = 432
    Breeder_Master_PRC = 433
    Soft_Drive = 434
    Soft_Drive_18 = 435
    Classic = 436
    Classic_Plus = 437
    Platinum_10 = 438
    Platinum_10_Fans = 439
    Platinum_Junior = 440
    Platinum_Junior_plus = 441
    Classic_Suckling = 442
    Platinum_10_Suckling = 443
    Platinum_Junior_18 = 444
    Platinum_10_Plus = 445
    Platinum_150_Plus = 446
    TmCnt = 447
    Breeder = 448
    B_SE = 449
    SE = 450
    ECL = 451
    GC = 452
    CNV = 453
    Therm = 454
    Tunnel = 455
    MarkV = 456
    ePTC87 = 457
    ePTC90 = 458
    ePTC929 = 459
    ePTC91A = 460
    ePTC91G = 461
    ePTC92 = 462
    ePTC92A = 463
    ePTC92D = 464
    ePTC92S = 465
    ePTC92Se = 466
    IBC = 467
    System96 = 468
    ''' <summary>
    ''' Of the names made of an underscore or P followed by digits, only _1104, _1106, _1117 and
    ''' P1111 have values of their own; the rest alias CWT codes or each other.
    ''' </summary>
    _1101 = CWT_1101
    _1102 = CWT_1102
    _1103 = CWT_1103
    _1104 = 1104
    _1116 = CWT_1116
    _1106 = 1106
    _1107 = CWT_1107
    _1115 = R1115
    _1117 = 1117
    Gruper_Digital = 469
    Gruper_Analgoue = 470
    Platinum10TH_DO = 471
    Platinum10TH = 472
    PlatinumRT = 473
    Platinum7TH = 474
    Platinum10TH_Unit = 475
    Platinum10TH_2ND_DO = 476
    Platinum10TH_Color = 477
    PlatinumS11TH = 478
    ePlatinumPro = 479
    eBoilerRoom = 480
    Velvono06PBig = 481
    Velvono06PSmall = 482
    Velvono1820 = 483
    Velvono32P = 484
    P1101 = CWT_1101
    P1104 = _1104
    P1108 = CWT_1108
    P1111 = 1111
    ' Model the PlatinumPro growth day table names.
    ePlatinumIDF100 = 490
    ' Model the PlatinumPro Jalbera drive table names.
    Platinum2000 = 491
    ' Models the PlatinumPro system parameters name.
    GO_Tunnel_LS2 = 520
    ''' <summary>
    ''' Casting a number that no member has, such as 500, to ControllerType still succeeds and gives
    ''' a value with no name; Enum.IsDefined tells such values apart.
    ''' </summary>
    Tunnel_148Flex = 521
    Tunnel_148_Plus = 522
    RCS = 523
    RCSPlus = 524
    ' Models the Platinum controller class (CyroTix cControl_PlatinumPro) names.
    AC2000_Breeder_Twins = 600
    AC2000_Broiler_Single = 601
    AC2000_Broiler_Twins = 602
    AC2000_EggCollector_Single = 603
    AC2000_EggCollector_Twins = 604
    ControllerType_Platinum_Breed = 605
    ControllerType_Platinum_Breed2Lay = 606
    ControllerType_Platinum_Growers = 607
    ControllerType_Platinum_Layers = 608
    ControllerType_Platinum_Layers_Floor = 609
    ControllerType_Platinum_Pullets = 610
    ControllerType_Platinum_Pullets2Lay = 611
    ControllerType_Platinum_Turkey = 612
    Platinum20 = 613
    Platinum20_5200 = 614
    Platinum5200 = 615
    Platinum6000 = 616
    PlatinumMultiDevice2BroHouse2 = 617
    PlatinumMultiDeviceBroHouse1Reserved1 = 618
    PlatinumPLCStandart = 619
    PlatinumPLC_2 = 620
    PlatinumPLC_Max = 621
    PlatinumPLC_for_Breeder = 622
    PlatinumPigsII = 623
    PlatinumPro_AC2000_Pigs = 624
    PlatinumPro_Lite = 625
    PlatinumPro_Lite_Breeders = 626
    PlatinumPro_Lite_Layers = 627
    PlatinumPro_Lite_Turkey = 628
    Platinum_Farmaster = 629
    Platinum_Farmaster_1 = 630
    Platinum_Farmaster_3 = 631
    Platinum_HH = 632
    Platinum_HH_Breeder_Vent = 633
    Platinum_HH_Broiler = 634
    Platinum_HH_Broiler_Dairy = 635
    Platinum_PP_Breeder_Tunnel = 636
    Platinum_PP_Breeder_Vent = 637
    Platinum_PP_Broiler_Dairy = 638
    Platinum_PP_Broiler_Tunnel = 639
    Platinum_PP_Broiler_Vent = 640
    Platinum_PP_Dairy = 641
    Platinum_PP_Dairy_Vent = 642
    Platinum_PP_Diary_Forage_Scale = 643
    Platinum_Plus_PLCB_30_FI_Single = 644
    Platinum_Plus_PLCB_30_FI_Twins = 645
    Platinum_Plus_PLCB_60 = 646
    Platinum_Plus_Pro_FI_Single = 647
    Platinum_Plus_Pro_FI_Twins = 648
    Reserv_4 = 649
    Reserv_5 = 650
    Reserv_6 = 651
    Reserv_9 = 652
    SELROTO_G20R_PlatniumPro_Poultry_House = 653
    UniLogicMultiDevice2Bro = 654
    UniLogicMultiDevice2BroWithAC2000 = 655
    UniLogicMultiDeviceBro = 656
    UniLogicMultiDeviceBroBreeder = 657
    UniLogicMultiDeviceBroBreeder2 = 658
    UniLogicMultiDeviceCoolBro = 659
    ''' <summary>
    ''' These PlatinumPro names add no values: PlatinumPro is 302, PlatinumPro_Broiler 344,
    ''' PlatinumPro_Turkey 346, PlatinumPro_AC2000 338 and PlatinumPigs 297.
    ''' </summary>
    PlatinumPro = Platinum_Pro
    PlatinumPro_Broiler = Platinum_Broiler
    PlatinumPro_Breeders = Platinum_Pro_Breeders
    PlatinumPro_Layers = Platinum_Pro_Layers
    PlatinumPro_Turkey = Platinum_Turkey
    PlatinumPro_AC2000 = Platinum_AC2000
    PlatinumPigs = Platinum_pig
    ' Models the Platinum controller class (CyroTix cControl_PlatinumPro) names.
    PlatinumPro_Layers_30H = 667
    ' Models the Platinum controller class (CyroTix cControl_PlatinumPro) names.
    PlatinumPro_Pig = 668
End Enum

''' <summary>
''' A new instance has ProtocolVersion 0, IsBigEndian False and DeviceType 0 until each is set;
''' DeviceType is a plain Integer, so any number fits, not just ControllerType values.
''' </summary>
Public Structure DeviceProtocolPreferences
    Dim ProtocolVersion As Integer
    Dim IsBigEndian As Boolean
    Dim DeviceType As Integer
End Structure

#End Region

#Region "History and collect"

#Region "History Error Object"

''' <summary>
''' Holds one history-read error with the house, table and collect state it concerns; the four
''' strings are Nothing in a new instance, and assigning the structure copies all six fields.
''' </summary>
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

''' <summary>
''' IDLE is 0, so a status field that was never assigned reads as IDLE; the other states follow as 1
''' to 5.
''' </summary>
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
''' Values are positions, not durations: Ten_Minutes is 2, One_Hour 5 and OnceADay 11, so code
''' needing minutes must map each member. The underscore names alias the same twelve values.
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
    ''' <summary>
    ''' Each alias pairs by value with a member above: SECONDS with InMiliSecoconds (0), MINUTES
    ''' with InSecoconds (1), HOURS with InHour (2) and DATE_AND_TIME with InTime (3). Both names of
    ''' a pair take the same branch.
    ''' </summary>
    SECONDS = InMiliSecoconds
    MINUTES = InSecoconds
    HOURS = InHour
    DATE_AND_TIME = InTime
End Enum

''' <summary>
''' Values are given explicitly as 0 to 4, so 0, the value of an unset field, is
''' Collect_Complete_OK.
''' </summary>
Public Enum CollectStatus
    Collect_Complete_OK = 0 'Collect finished as planned. (complete 100%). May be with er message.
    Collect_Aborted_By_User = 1  'Collect was ran but user Aborted the collection
    Collect_Complete_With_Error = 2 'Something went wrong in process (might cause collection to has error.)
    Collect_Faild_General = 3 'no cod access,..
    Collect_Failed_Network = 4
End Enum

#End Region

#Region "Data grid view events enum"
''' <summary>
''' CurrentCellChanged and SelectionChange both equal SelectionChanged (6), and EditedCellBeingEnded
''' equals CellEndEdit (2). The mouse and validation events use 20 to 22, with CellMouseDown equal
''' to CellMouseClick (20) and DownGridCellValueChanged equal to DownGridTextChanged (8).
''' </summary>
Public Enum DataGridViewEvents
    CellClick
    CellEnter
    CellEndEdit
    CellContentClick
    ' Names the Ralsator tables use.
    CellMouseEnter
    CellValueChanged
    SelectionChanged
    DownGridSelectionChanged
    DownGridTextChanged
    ' Names the PlatinumPro tables use.
    CurrentCellChanged = SelectionChanged
    EditedCellBeingEnded = CellEndEdit
    ' Grid events the PlatinumPro tables before M register for.
    CellMouseClick = 20
    CellValidating = 21
    ' Names of the Platinum Pro tables (PlatinumPro).
    CurrentCellDirtyStateChanged = 22
    ' Names the Belrirel tables use.
    SelectionChange = SelectionChanged
    CellMouseDown = CellMouseClick
    DownGridCellValueChanged = DownGridTextChanged
End Enum
#End Region

#End Region

#Region "Date and time"

''' <summary>
''' None and Cleanup are both 0, the value of an unset field.
''' </summary>
Public Enum ActionToPerformInUpperLevel
    None
    ShowCalender
    UpdateGrid
    PerformActionOnGridUpperCell
    ' Names the Ralsator tables use.
    [Nothing] = None
    ''' <summary>
    ''' SelectionChanged has no value of its own, so it takes [Nothing] (0) plus one, which is 1,
    ''' the number of ShowCalender; ValidateDownGrid then becomes 2, the number of UpdateGrid. No
    ''' comparison can tell these pairs apart.
    ''' </summary>
    SelectionChanged
    ValidateDownGrid
    ' Names the PlatinumPro tables use.
    ChangeImages = UpdateGrid
    ''' <summary>
    ''' ActionOnSingleCell and ChangeCellContent are both 3, like PerformActionOnGridUpperCell;
    ''' ChangeImages, UpdateTable and ChangeOwnerDisplayElement are all 2.
    ''' </summary>
    ActionOnSingleCell = PerformActionOnGridUpperCell
    ChangeCellContent = PerformActionOnGridUpperCell
    Cleanup = None
    ' Actions the PlatinumPro tables before M ask of the upper level.
    UpdateLowerGrid = 20
    ''' <summary>
    ''' UpdateLowerGrid opens a separate run at 20: Validation and ValueValidation are 21,
    ''' InvalidateColumn 22 and RaiseValuesChangedEvent 23.
    ''' </summary>
    Validation = 21
    ValueValidation = Validation
    InvalidateColumn = 22
    RaiseValuesChangedEvent = 23
    ' Names of the Platinum Pro tables (PlatinumPro).
    UpdateTable = UpdateGrid
    ' Names the Belrirel tables use.
    ChangeOwnerDisplayElement = ChangeImages
    ''' <summary>
    ''' Explicitly 24, so it continues the run after RaiseValuesChangedEvent rather than the alias
    ''' just above.
    ''' </summary>
    ColumnLock = 24
End Enum

#End Region

#Region "Webserver file transmission types"
''' <summary>
''' Every member is one of two numbers: 0 for DATA_TO_CONTROLLER and 1 for DATA_TO_PC. The aliases
''' only let each group of callers use its own words, so choose a branch by the value each is
''' assigned, not by how its name reads.
''' </summary>
Public Enum DataDirection
    DATA_TO_CONTROLLER
    DATA_TO_PC
    ' Names the table classes use (SolnoLio). SendData and ReceiveData name what the controller does.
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
    ' Names the Ralsator tables use.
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
    ' Names the pig tables (PlatinumPigs) use.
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
    ' Names the Smart tables (Smart) use.
    Device_to_DataStructure = DATA_TO_PC
    RecToPC = DATA_TO_PC
    DataStructure_to_Device = DATA_TO_CONTROLLER
    ' Names the AC2000 tables (AC2000Broiler) use.
    GridToBuffer = DATA_TO_CONTROLLER
    StructureToArray = DATA_TO_CONTROLLER
    ObjectToByteArray = DATA_TO_CONTROLLER
    SendToErrLog = DATA_TO_CONTROLLER
    FromBufferToData = DATA_TO_PC
    ConvReadFromBuffer = DATA_TO_PC
    ' Names the AC2000 breeder tables (AC2000Breeder) use.
    WindowsToDevice = DATA_TO_CONTROLLER
    DeviceToWindows = DATA_TO_PC
    ' Names the 4.03/4.05 tables (Controller403Tables, Controller405Tables) use.
    to_struct = DATA_TO_PC
    ControllerToWindows = DATA_TO_PC
    FromByteToData = DATA_TO_PC
    DataTableToStruct = DATA_TO_CONTROLLER
    ' Name the 4.06 tables (Controller406Tables) use.
    TABLE_TO_PC = DATA_TO_PC
    ' Name the RSC2 controller of CyroTix uses.
    DeviceToView = DATA_TO_PC
    ' Names the PlatinumPro tables use.
    Write = DATA_TO_CONTROLLER
    Display_Controler = DATA_TO_CONTROLLER
    Transmit = DATA_TO_CONTROLLER
    send_data = DATA_TO_CONTROLLER
    ElementToBuffer = DATA_TO_CONTROLLER
    Conv2Str = DATA_TO_CONTROLLER
    VTDTReceive = DATA_TO_CONTROLLER
    ToConvBuf = DATA_TO_CONTROLLER
    PCToDev = DATA_TO_CONTROLLER
    MemType2TxBuffer = DATA_TO_CONTROLLER
    Controller_From_Pc = DATA_TO_CONTROLLER
    fromDataTableToDevice = DATA_TO_CONTROLLER
    copy_to_converted = DATA_TO_CONTROLLER
    StructToArray = DATA_TO_CONTROLLER
    Weight = DATA_TO_CONTROLLER
    ToController = DATA_TO_CONTROLLER
    TO_CONTROLLER = DATA_TO_CONTROLLER
    FromVariableToBuffer = DATA_TO_CONTROLLER
    WriteToControllerBuffer = DATA_TO_CONTROLLER
    MiscToTable = DATA_TO_CONTROLLER
    FromFileOrScreenToClass = DATA_TO_CONTROLLER
    FromGridToTable = DATA_TO_PC
    fromDeviceToDataTable = DATA_TO_PC
    Controler_display = DATA_TO_PC
    rcv_data = DATA_TO_PC
    Conv2Num = DATA_TO_PC
    BufferToElement = DATA_TO_PC
    VTDTTransmit = DATA_TO_PC
    Pc_From_Controller = DATA_TO_PC
    FromConvBuf = DATA_TO_PC
    FromBufferToVariable = DATA_TO_PC
    FROM_CONTROLLER = DATA_TO_PC
    DevToPC = DATA_TO_PC
    DataReceived = DATA_TO_PC
    copy_from_converted = DATA_TO_PC
    ToView = DATA_TO_PC
    FromTableToBuffer = DATA_TO_PC
    FromController = DATA_TO_PC
    Rx_Data = DATA_TO_PC
    ' Names the PlatinumPro tables before M use; BytesToStruct, ControlTable and FromTableToController by what their callers do.
    Input = DATA_TO_PC
    Output = DATA_TO_CONTROLLER
    FromByteToElement = DATA_TO_PC
    FromElementToByte = DATA_TO_CONTROLLER
    ReadDataFromController = DATA_TO_PC
    WriteDataToController = DATA_TO_CONTROLLER
    FromByteArray = DATA_TO_PC
    BufferToGrid = DATA_TO_PC
    FromControllerToPlatinumPro = DATA_TO_PC
    FromPlatinumProToController = DATA_TO_CONTROLLER
    FromConvBufToParam = DATA_TO_PC
    FromParamToConvBuf = DATA_TO_CONTROLLER
    read_from_array = DATA_TO_PC
    write_to_array = DATA_TO_CONTROLLER
    IN_Renamed = DATA_TO_PC
    OUT_Renamed = DATA_TO_CONTROLLER
    Retrieve = DATA_TO_PC
    FromControllerToHost = DATA_TO_PC
    FromHostToController = DATA_TO_CONTROLLER
    FromBuffer = DATA_TO_PC
    BytesToStruct = DATA_TO_CONTROLLER
    ControlTable = DATA_TO_CONTROLLER
    FromSTMtoPC = DATA_TO_PC
    FromPCtoSTM = DATA_TO_CONTROLLER
    FromTableToController = DATA_TO_PC
    ControllerToMemory = DATA_TO_PC
    MemoryToController = DATA_TO_CONTROLLER
    fromDevice = DATA_TO_PC
    UnloadElement = DATA_TO_PC
    Send = DATA_TO_CONTROLLER
    ReadFromDevice = DATA_TO_PC
    DataToBeSent = DATA_TO_CONTROLLER
    DAT_RECEIVE = DATA_TO_PC
    DAT_SEND = DATA_TO_CONTROLLER
    ReadFromControllerBuffer = DATA_TO_PC
    ' Names of the Platinum Pro tables (PlatinumPro).
    At_Reading = DATA_TO_PC
    BufferFromCU = DATA_TO_PC
    FromStructToTable = DATA_TO_PC
    FromTableToStruct = DATA_TO_CONTROLLER
    ' Names the Belrirel tables use.
    FromIntreactive = DATA_TO_PC
    ToIntreactive = DATA_TO_CONTROLLER
    Struct2DataArray = DATA_TO_CONTROLLER
    FromControllerToGui = DATA_TO_PC
    FromGuiToController = DATA_TO_CONTROLLER
    FromStructureToGrid = DATA_TO_CONTROLLER
    FromByteArrayToStructure = DATA_TO_PC
    FromByteArrayToStruct = DATA_TO_PC
    ControllerToPC = DATA_TO_PC
    VelvonoTableToObject = DATA_TO_PC
    DATA_RECEIVE = DATA_TO_PC
    DataToStruct = DATA_TO_CONTROLLER
    Get_Data = DATA_TO_CONTROLLER
    TABLE_TO_GRID = DATA_TO_PC
    DataStructToTable = DATA_TO_PC
    DataFromDevice = DATA_TO_PC
    StructTOConvBuffer = DATA_TO_CONTROLLER
    StructureToByteArray = DATA_TO_CONTROLLER
    RightToLeft = DATA_TO_CONTROLLER
    FromTableToCollection = DATA_TO_PC
    ' Names the Platinum controller class (CyroTix cControl_PlatinumPro) uses.
    TX = DATA_TO_CONTROLLER
    FromFieldsToArray = DATA_TO_CONTROLLER
    FromArrayToFields = DATA_TO_PC
    FromTableToMemory = DATA_TO_PC
    DataFromCController = DATA_TO_PC
    ' Names the 4.09 tables (Controller409Tables) use.
    TargetToHost = DATA_TO_PC
    WriteToTable = DATA_TO_CONTROLLER
End Enum
#End Region

#Region "DOWNLOAD_UPLOAD_SETTING_MESSAGES"

''' <summary>
''' None is -1, so the members after it count from 0: Controller_Ver_Mismatch 0, Table_Ver_Mismatch
''' 1, Load_Controller_Setting 6, File_Not_Found 7, General_Error 10, Table_Not_Found 11.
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
''' Shares names with DOWNLOAD_UPLOAD_SETTING_MESSAGES, but the numbers agree only up to
''' Uplaod_Failed (5); here File_Not_Found is 6 and General_Error 8. Converting between the two by
''' number gives another member after 5: the messages' General_Error (10) becomes
''' Failed_To_Copy_Table_Data here.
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
''' A value type whose list and DataTable fields are references, so a copy of the structure shares
''' the same lists and table with the original, and all of them are Nothing until assigned.
''' MoreGridData can nest further grids because a List holds them, which a field of the structure's
''' own type could not.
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

''' <summary>
''' Addresses one cell by row and column and gives its kind and read-only flag; CellType 0 is
''' TextBox, the value of an unset field.
''' </summary>
Public Structure GridCellDefinition
    Dim CellRow As Integer
    Dim CellColumn As Integer
    Dim CellType As GridCellType
    Dim IsReadOnly As Boolean
End Structure

''' <summary>
''' Command IDs the tables name (Ralsator FeedInventory, WeekOfFlock; the same numbers as Belrirel's).
''' </summary>
Public Enum TableCommandID
    ''' <summary>
    ''' Values are fixed command numbers, not positions; casting a number gives a named member only
    ''' for 93, 98, 151 or 80.
    ''' </summary>
    CMDweek_flock = 93
    CMDfeed_inventory = 98
    ' The 4.06 history view (Controller406Tables): the Platinum history view and its history index.
    HISTORY_VIEW = 151
    REPORTS_HISTORY_VIEW_HISTORY_PROPERTY = 80
End Enum

''' <summary>
''' All names fall on three values: 0 for TextBox and its aliases, 1 for ComboBox and Combo, 2 for
''' CheckBox and CheckBoxCell.
''' </summary>
Public Enum GridCellType
    TextBox
    ComboBox
    CheckBox
    NoCellType = TextBox
    ' Names the Ralsator tables use.
    CheckBoxCell = CheckBox
    ' Names the PlatinumPro tables use.
    None = TextBox
    MaskedTextBox = TextBox
    Combo = ComboBox
    ' Names the Belrirel tables use.
    ReadOnly_Cell = TextBox
    Numeric_Cell = TextBox
End Enum
#End Region

#Region "Enums"
''' <summary>
''' Byte-based, with NOT_EXIST 0 and EXIST 1; the aliases add no values.
''' </summary>
Public Enum EXIST_STATUS As Byte
    NOT_EXIST
    EXIST
    ' Names the 4.06 tables (Controller406Tables) use.
    NotExists = NOT_EXIST
    Exists = EXIST
    DOES_NOT_EXIST = NOT_EXIST
End Enum

''' <summary>
''' Each bin member equals its bin number (F_BIN3 is 3), and ALL, Both and BothFeedBinInactive are
''' 0; FeedBin1Active is 1 and FeedBin2Active 2.
''' </summary>
Public Enum ActiveFeedBin As Byte
    ALL
    F_BIN1
    F_BIN2
    F_BIN3
    F_BIN4
    ' Names the Ralsator tables use.
    Feed_Bin_01 = F_BIN1
    ' Name the PlatinumPro feed inventory uses: feed from every bin.
    Both = ALL
    ' Names the Belrirel feed inventory uses.
    BothFeedBinInactive = ALL
    FeedBin1Active = F_BIN1
    FeedBin2Active = F_BIN2
End Enum

''' <summary>
''' On is a reserved word in Visual Basic, so the member is spelled _ON. The base values are OFF 0,
''' RESET 1, _ON 2 and NoExist 3, and every later name reuses one of them except Alert_Alarms.
''' </summary>
Public Enum Alarm_Status As Byte
    OFF
    RESET
    _ON
    ''' <summary>
    ''' The alarm slot holds no alarm (SolnoLio alarm tables).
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
    ' Names the Ralsator tables use.
    ALL_ALARMS_ARE_OFF = OFF
    NO_ACTIVE_ALARM = OFF
    ATLEAST_ONE_ALARM_IS_ON = _ON
    ' Names the PlatinumPro active alarm table uses.
    NoResponse = NoExist
    NoActiveAlarmsForAlarmCode = OFF
    ActiveAlarmsForAlarmCode = _ON
    ' Names of the Platinum Pro tables (PlatinumPro).
    NO_Alarms = OFF
    Controll_Priority1 = _ON
    ''' <summary>
    ''' Set explicitly to 4, just past NoExist (3), so no other member shares its value.
    ''' </summary>
    Alert_Alarms = 4
    ' Names the Belrirel main screen uses.
    no_alarm = OFF
    ack_alarm = RESET
    new_alarm = _ON
End Enum

''' <summary>
''' Positions 0 to 10 in declaration order; inserting a member shifts every later value, which
''' matters wherever the numbers are stored.
''' </summary>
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

''' <summary>
''' Positions 0 to 7, unrelated to ControllerType's numbers: SMART is 6 here but 61 there, and
''' PLATINUM_2_82 is 5 here but 28 there, so convert by name or by a mapping, not by casting.
''' </summary>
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


''' <summary>
''' Only two values exist: M3H 0, with Amp and every metric alias, and CFM 1, with RFM and ft3_PIG.
''' </summary>
Public Enum CapcityUnits
    M3H
    CFM
    Amp = M3H
    m_h3 = M3H
    ' Names the Ralsator tables use.
    CBM_H = M3H
    Metric = M3H
    cubic_meter_per_hour = M3H
    ' Names of the pig setup (PlatinumPigs).
    M3_PIG = M3H
    ft3_PIG = CFM
    ' Names the Belrirel tables use.
    RFM = CFM
    CP_UT_METRIC = M3H
    M3_H = M3H
    CMH = M3H
End Enum

''' <summary>
''' InRange is 0, so an unset result reads as in range.
''' </summary>
Public Enum BelowMinOrOverMax
    InRange
    BelowMin
    OverMax
End Enum

#End Region

#Region "Controller loading"

''' <summary>
''' IDLE is 0 and so the state of an unset field; the others follow in order.
''' </summary>
Public Enum ControllerLoadingState
    IDLE
    LOADING
    DONE_OK
    DONE_ERROR
End Enum

#End Region


#Region "Communication"

''' <summary>
''' Numbered from 0 in declaration order, so each *_START and *_END pair brackets the values of the
''' states between them; HISTORY_TABLES_READ_STATES_START, for example, is 2. Inserting a member
''' shifts every state after it.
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
    ' Names cTable.ReadRelatedTables uses (SolnoLio).
    ReceivedAll = READING_ALL_DATA_DONE
    ''' <summary>
    ''' ReceivedAll and ControllerNotInstalled add no values, so a check for READING_DATA_FAILED
    ''' also matches ControllerNotInstalled.
    ''' </summary>
    ControllerNotInstalled = READING_DATA_FAILED
End Enum

''' <summary>
''' OFFLINE is 0 and therefore the state of an unset field; NONE is last, at 3.
''' </summary>
Public Enum ConnectionStatus
    OFFLINE
    CONNECTED
    DISCONNECTED
    NONE
End Enum

#End Region

#Region "Lang type"
''' <summary>
''' NONE and its alias KEY are 0, the value of an unset field; ENG is 1, and HE and heb are both 8,
''' the value of HEBREW.
''' </summary>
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
    ' Name the PlatinumPro tables use.
    heb = HEBREW
End Enum
#End Region

#Region "Column display"

Public Enum Column_Special_Presentation
    DateColumn
    TextColumn
    asdatetime_no_time = DateColumn
    remove_edit_meaning_combobox = TextColumn
    ''' <summary>
    ''' DashesForValueFour follows remove_edit_meaning_combobox (1), so it is 2.
    ''' </summary>
    DashesForValueFour
    ' Names the Ralsator tables use.
    Cal_D = DateColumn
    ''' <summary>
    ''' ShowDecimalZero follows the alias Cal_D (0), so it is 1, the same as TextColumn; Minus is
    ''' then 2, like DashesForValueFour, and MaxMinInRangeTT 3.
    ''' </summary>
    ShowDecimalZero
    Minus
    MaxMinInRangeTT
    ' Name the 4.05 tables (Controller405Tables) use.
    Merged
    ' Names the PlatinumPro tables use.
    Title = TextColumn
    ''' <summary>
    ''' no_sign_Positive_or_Negative follows Title (1) and is 2, PrecisionView is 3 and Mask 4, the
    ''' value Merged already has.
    ''' </summary>
    no_sign_Positive_or_Negative
    PrecisionView
    Mask
    ' Names the PlatinumPro tables before M use.
    StringPresentation = TextColumn
    date_time = DateColumn
    Dashes = DashesForValueFour
    REG_OFF_UP = DashesForValueFour
    ' Names the 4.06/4.09 tables (Controller406Tables, Controller409Tables) use; the grid draws them as plain columns.
    BrushAlarm
    ''' <summary>
    ''' BrushAlarm follows REG_OFF_UP (2) and is 3, so Relay_Storage is 4. Both repeat earlier
    ''' values (MaxMinInRangeTT and PrecisionView; Merged and Mask), so no comparison can tell them
    ''' apart.
    ''' </summary>
    Relay_Storage
End Enum

#End Region

#Region "Data validation"

''' <summary>
''' VALIDATE_DONE is 0 and IDLE 5, so an unset state reads as VALIDATE_DONE, not IDLE.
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
''' Laid out like ControllersValidationStates: DB_VALIDATE_DONE (0) is the value of an unset field,
''' and DB_IDLE is 5.
''' </summary>
Public Enum DatabaseValidationStates
    DB_VALIDATE_DONE
    DB_VALIDATE_SUCCEEDED
    DB_VALIDATE_FAILED
    DB_VALIDATE_START
    DB_VALIDATING
    DB_IDLE
End Enum

''' <summary>
''' One value each from Calibration_Table 0 to RO 4, with NONE at 3.
''' </summary>
Public Enum ControllerTableFunctionalityType
    Calibration_Table
    Setting_Table
    Calibration_And_Setting
    NONE
    ' Names the Ralsator tables use.
    RO
End Enum

''' <summary>
''' The check levels take 0 to 6; NoCheck equals CheckType, value 1, and ID, TypeID and NameID all
''' equal CheckIDOnly, value 2.
''' </summary>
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
    ' Names the collect and save/load settings of CyroTix use.
    AllFields = CheckAll
    ID = CheckIDOnly
    TypeID = CheckIDOnly
    NameID = CheckIDOnly
    NoCheck = CheckType
End Enum

#End Region

#Region "Coutdown events"

''' <summary>
''' Numbered 0 to 4 in order; the last two follow ApplicationShutdown (2) as 3 and 4.
''' </summary>
Public Enum CountdownEventsID
    AutoCollectStart
    AutoCollectTurnOffFinishedMessage
    ApplicationShutdown
    ' Names the Platinum controller class (CyroTix cControl_PlatinumPro) uses.
    UpdateAlarmVisual
    ClearAlarmVisual
End Enum

#End Region
