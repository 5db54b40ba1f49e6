' Builds the cTable object that matches a menu and table name, picking the concrete class by
' controller type, memory version and one program setting. The constructor stores those three
' inputs and fills a SortedList that maps keys of the form "[MENU]->Table Name" to parameterless
' creator Subs. CreateTable builds the key from its arguments, clears m_objTable, runs the
' matching creator and returns whatever that creator left in m_objTable. The creators return
' nothing directly: each one writes its result into the shared m_objTable field. Because the key
' map and the result slot are instance state, one factory serves one controller type and one
' memory version for its whole life.
Imports DalnoMex
Imports SolnoLio

Public Class PlatinumProTableFactory
    ''' <summary>
    ''' Fixed at construction and read on every request. Most creators switch on it to choose
    ''' between broiler, breeder, layer, STD and AC2000 variants of a table, and
    ''' AddInstallMenuTableCreators reads it while the map is being filled.
    ''' </summary>
    Private m_enumPaltinumType As ControllerType
    ''' <summary>
    ''' Upper-cased menu part of the most recent request. CreateTable overwrites it on every call,
    ''' so it only reflects the latest lookup.
    ''' </summary>
    Private m_strMenuName As String
    ''' <summary>
    ''' Table part of the most recent request, kept exactly as the caller passed it, with no case
    ''' change.
    ''' </summary>
    Private m_strRequestedTableName As String
    ''' <summary>
    ''' Full lookup key of the most recent request, for example "[SCALE]-&gt;Bird Curve".
    ''' </summary>
    Private m_strTableKeyName As String
    ''' <summary>
    ''' Result slot shared between CreateTable and every creator. A creator assigns a new table
    ''' here, or leaves it Nothing when its Select Case has no branch for the current type.
    ''' </summary>
    Private m_objTable As cTable
    ''' <summary>
    ''' Dispatch map from key string to creator. It is built with the default string comparer, so
    ''' lookups are case-sensitive, and Add throws ArgumentException if a key is added twice.
    ''' </summary>
    Private m_objTablesMenusFunctions As SortedList(Of String, Action)
    ''' <summary>
    ''' Memory version as a Short, compared against ranges such as "0 To 23". A value below zero
    ''' matches no range, so it falls into the Case Else branch of those selects.
    ''' </summary>
    Protected m_intMemoryVersion As Short
    ''' <summary>
    ''' Program settings. Of these, only AdvanceFeed is read here, and only when a feed-scale
    ''' creator runs. A Nothing value therefore fails at CreateTable time, not at construction.
    ''' </summary>
    Protected m_Setting As cProgramConfigData
    ''' <summary>
    ''' Holds the same controller type as m_enumPaltinumType and is Protected, so derived classes
    ''' can read it.
    ''' </summary>
    Protected His_PaltinumType As ControllerType

    ''' <summary>
    ''' The type is set before the map is filled, as the Installation keys depend on it.
    ''' </summary>
    Public Sub New(ByVal PlatinumType As ControllerType, ByVal MemoryVersion As TableVersion, ByVal Setting As cProgramConfigData)
        m_enumPaltinumType = PlatinumType
        His_PaltinumType = PlatinumType
        ' CShort converts the enum value to a 16-bit integer. With VB's default overflow checking,
        ' a version value outside -32768..32767 would throw OverflowException here.
        m_intMemoryVersion = CShort(MemoryVersion)
        m_Setting = Setting
        ' The map must exist before SetTablesMenuFunctionsPointers runs, because every Add* helper
        ' writes straight into it.
        m_objTablesMenusFunctions = New SortedList(Of String, Action)
        SetTablesMenuFunctionsPointers()
    End Sub

    ''' <summary>
    ''' Returns a new table instance for the given menu and table name, or Nothing when the key is
    ''' unknown or the chosen creator makes no table for this controller type. Each successful call
    ''' constructs a fresh object, so two requests for the same key never share a table.
    ''' </summary>
    Public Function CreateTable(ByVal MenuName As String, ByVal TableKeyName As String) As cTable
        ' Only the menu part is upper-cased, using the current culture's rules, so "control" and
        ' "Control" both become "CONTROL". A Nothing MenuName throws NullReferenceException here.
        m_strMenuName = MenuName.ToUpper()
        m_strRequestedTableName = TableKeyName
        ' Example: MenuName "device" and TableKeyName "Cool Pad" give "[DEVICE]->Cool Pad". The
        ' table part keeps its case, so "cool pad" would not match. With VB's & operator a Nothing
        ' TableKeyName becomes an empty string, giving "[DEVICE]->", which matches no key.
        m_strTableKeyName = "[" & m_strMenuName & "]->" & m_strRequestedTableName
        ' Clearing the slot first keeps a miss, or a creator with no matching branch, from
        ' returning the table built by the previous call.
        m_objTable = Nothing
        ' ContainsKey guards the indexer, which would throw KeyNotFoundException for an unknown
        ' key. An unknown name therefore yields Nothing instead of an exception.
        If (m_objTablesMenusFunctions.ContainsKey(m_strTableKeyName)) Then
            ' The creator runs on this instance and fills m_objTable as a side effect. Any
            ' exception thrown by a table constructor propagates to the caller.
            m_objTablesMenusFunctions(m_strTableKeyName).Invoke()
        End If
        ' If two threads call CreateTable on the same instance at once, they share m_objTable and
        ' the key fields and can return each other's result, so each instance should be used by
        ' one caller at a time.
        Return m_objTable

    End Function

    ''' <summary>
    ''' Registers every menu group in turn. The call order does not affect lookups because
    ''' SortedList keeps keys sorted, but every key must be unique across all groups or construction
    ''' throws.
    ''' </summary>
    Private Sub SetTablesMenuFunctionsPointers()
        AddControlMenuTableCreators()
        AddDeviceMenuTableCreators()
        AddManagementMenuTableCreators()
        AddScaleMenuTableCreators()
        AddHistoryMenuTableCreators()
        AddTestMenuTableCreators()
        AddServiceMenuTableCreators()
        AddInstallMenuTableCreators()
        AddHotKeysMenuTableCreators()
        AddSetPointMenuTableCreators()
    End Sub

    ''' <summary>
    ''' Control-menu keys. Table names must match the strings below exactly, including spaces and
    ''' slashes, for example "Min/Max Level".
    ''' </summary>
    Private Sub AddControlMenuTableCreators()
        m_objTablesMenusFunctions.Add("[CONTROL]->Temperature Curve", AddressOf CreateTemperatureCurve)
        m_objTablesMenusFunctions.Add("[CONTROL]->Humidity Treatment", AddressOf CreateHumidityTreatment)
        m_objTablesMenusFunctions.Add("[CONTROL]->Min/Max Level", AddressOf CreateMinMaxLevel)
        m_objTablesMenusFunctions.Add("[CONTROL]->Minimum Vent Timer", AddressOf CreateMinimumVentTimer)
        m_objTablesMenusFunctions.Add("[CONTROL]->Static Pressure", AddressOf CreateStaticPressure)
        m_objTablesMenusFunctions.Add("[CONTROL]->Timer Settings", AddressOf CreateTimerSettings)
        m_objTablesMenusFunctions.Add("[CONTROL]->Control Mode", AddressOf CreateControlMode)
        m_objTablesMenusFunctions.Add("[CONTROL]->System Parameters", AddressOf CreateSystemParameters)
        ' Every CreateTable call for this key runs CreateCO2Treatment again, so each call gets a
        ' new object.
        m_objTablesMenusFunctions.Add("[CONTROL]->CO2 Treatment", AddressOf CreateCO2Treatment)
        m_objTablesMenusFunctions.Add("[CONTROL]->CO22 Treatment", AddressOf CreateCO2Treatment)
        m_objTablesMenusFunctions.Add("[CONTROL]->Egg Room", AddressOf CreateEggRoom)
        m_objTablesMenusFunctions.Add("[CONTROL]->Work Room", AddressOf CreateWorkRoom)
        m_objTablesMenusFunctions.Add("[CONTROL]->Ammonia Treatment", AddressOf CreateAmmonia)
    End Sub

    ''' <summary>
    ''' Device-menu keys. "Variable Speed Fan Levels" and "Variable Speed Fans Setting" lead to
    ''' different creators with different selection rules.
    ''' </summary>
    Private Sub AddDeviceMenuTableCreators()
        m_objTablesMenusFunctions.Add("[DEVICE]->Temp And Timer Settings", AddressOf TempAndTimerSettings)
        m_objTablesMenusFunctions.Add("[DEVICE]->Levels Of Ventilation", AddressOf LevelsOfVentilation)
        m_objTablesMenusFunctions.Add("[DEVICE]->Variable Speed Fan Levels", AddressOf VariableSpeedFanLevels)
        m_objTablesMenusFunctions.Add("[DEVICE]->Cool Pad", AddressOf CoolPad)
        m_objTablesMenusFunctions.Add("[DEVICE]->Vent And Curtain Levels", AddressOf VentAndCurtainLevels)
        m_objTablesMenusFunctions.Add("[DEVICE]->Water And Feed", AddressOf WaterAndFeed)
        m_objTablesMenusFunctions.Add("[DEVICE]->Water And Feed Quantity", AddressOf WaterAndFeedQuantity)
        m_objTablesMenusFunctions.Add("[DEVICE]->Stir Fan Levels", AddressOf StirFanLevels)
        ' "LightForNoFeedDays" is written without spaces, unlike the other device keys, and
        ' callers must pass it in exactly that form.
        m_objTablesMenusFunctions.Add("[DEVICE]->LightForNoFeedDays", AddressOf LightForNoFeedDays)
        m_objTablesMenusFunctions.Add("[DEVICE]->Light", AddressOf Light)
        m_objTablesMenusFunctions.Add("[DEVICE]->Stir Fan Program", AddressOf StirFanProgram)
        m_objTablesMenusFunctions.Add("[DEVICE]->Emergency Setting", AddressOf EmergencySetting)
        m_objTablesMenusFunctions.Add("[DEVICE]->Foggers", AddressOf Foggers)
        m_objTablesMenusFunctions.Add("[DEVICE]->Extra Systems", AddressOf ExtraSystems)
        m_objTablesMenusFunctions.Add("[DEVICE]->Water On Demand", AddressOf WaterOnDemand)
        m_objTablesMenusFunctions.Add("[DEVICE]->Natural Program", AddressOf NaturalProgram)
        m_objTablesMenusFunctions.Add("[DEVICE]->Variable Speed Fans Setting", AddressOf VariableSpeedFanSetting)
        m_objTablesMenusFunctions.Add("[DEVICE]->Nest", AddressOf Nest)
        m_objTablesMenusFunctions.Add("[DEVICE]->Feed Scale Program", AddressOf FeedScaleProgram)
    End Sub

    ''' <summary>
    ''' Management-menu keys. Each one maps to a creator that either builds a fixed class or selects
    ''' by memory version.
    ''' </summary>
    Private Sub AddManagementMenuTableCreators()
        m_objTablesMenusFunctions.Add("[MANAGEMENT]->Bird Inventory", AddressOf BirdInventory)
        m_objTablesMenusFunctions.Add("[MANAGEMENT]->Feed Inventory", AddressOf FeedInventory)
        m_objTablesMenusFunctions.Add("[MANAGEMENT]->Time And Date", AddressOf TimeAndDate)
        m_objTablesMenusFunctions.Add("[MANAGEMENT]->Growth Day And Flock", AddressOf GrowthDayAndFlock)
        m_objTablesMenusFunctions.Add("[MANAGEMENT]->Alarm Setting", AddressOf AlarmSetting)
        m_objTablesMenusFunctions.Add("[MANAGEMENT]->Alarm Reset", AddressOf AlarmReset)
        m_objTablesMenusFunctions.Add("[MANAGEMENT]->Fail Safe Setting", AddressOf FailSafeSetting)
        m_objTablesMenusFunctions.Add("[MANAGEMENT]->Relay Current Setting", AddressOf RelayCurrent)
        m_objTablesMenusFunctions.Add("[MANAGEMENT]->Password", AddressOf Password)
    End Sub

    ''' <summary>
    ''' Scale-menu keys. "Feed Conversion" here uses the same creator as the History menu entry of
    ''' that name.
    ''' </summary>
    Private Sub AddScaleMenuTableCreators()
        m_objTablesMenusFunctions.Add("[SCALE]->Scale Layout", AddressOf ScaleLayout)
        m_objTablesMenusFunctions.Add("[SCALE]->General Settings", AddressOf GeneralSettings)
        m_objTablesMenusFunctions.Add("[SCALE]->Bird Scale Setting", AddressOf BirdScaleSetting)
        m_objTablesMenusFunctions.Add("[SCALE]->Silo Setting", AddressOf SiloSetting)
        m_objTablesMenusFunctions.Add("[SCALE]->Bird Curve", AddressOf BirdCurve)
        m_objTablesMenusFunctions.Add("[SCALE]->Feed Conversion", AddressOf FeedConversion)
        m_objTablesMenusFunctions.Add("[SCALE]->Scale Test", AddressOf ScaleTest)
        m_objTablesMenusFunctions.Add("[SCALE]->Scale Calibration", AddressOf ScaleCalibration)
        m_objTablesMenusFunctions.Add("[SCALE]->Last 100 Weights", AddressOf Last100Weights)
        m_objTablesMenusFunctions.Add("[SCALE]->Silo/Auger Layout", AddressOf AugerLayout)
        m_objTablesMenusFunctions.Add("[SCALE]->Bird Weight", AddressOf BirdWeight)
    End Sub

    ''' <summary>
    ''' History-menu keys. Most of these build a single history class, while Water, Feed and Scale
    ''' History also select by version and type.
    ''' </summary>
    Private Sub AddHistoryMenuTableCreators()
        m_objTablesMenusFunctions.Add("[HISTORY]->Temperature", AddressOf Temperature)
        m_objTablesMenusFunctions.Add("[HISTORY]->Humidity", AddressOf Humidity)
        m_objTablesMenusFunctions.Add("[HISTORY]->CO2", AddressOf CO2)
        m_objTablesMenusFunctions.Add("[HISTORY]->Water", AddressOf Water)
        m_objTablesMenusFunctions.Add("[HISTORY]->Feed", AddressOf Feed)
        ' Shares FeedConversion with the SCALE menu, so both keys produce a FeedConversion object.
        m_objTablesMenusFunctions.Add("[HISTORY]->Feed Conversion", AddressOf FeedConversion)
        m_objTablesMenusFunctions.Add("[HISTORY]->Mortality", AddressOf Mortality)
        m_objTablesMenusFunctions.Add("[HISTORY]->Heaters", AddressOf Heaters)
        m_objTablesMenusFunctions.Add("[HISTORY]->Radiant Heaters", AddressOf RadiantHeaters)
        m_objTablesMenusFunctions.Add("[HISTORY]->Alarms", AddressOf Alarms)
        m_objTablesMenusFunctions.Add("[HISTORY]->Table Of Events", AddressOf TableOfEvents)
        m_objTablesMenusFunctions.Add("[HISTORY]->History View", AddressOf HistoryView)
        m_objTablesMenusFunctions.Add("[HISTORY]->History Setup", AddressOf HistorySetup)
        m_objTablesMenusFunctions.Add("[HISTORY]->Scale History", AddressOf ScaleHistory)
        m_objTablesMenusFunctions.Add("[HISTORY]->Power Consumption", AddressOf PowerConsumption)
        m_objTablesMenusFunctions.Add("[HISTORY]->Egg Room", AddressOf EggRoom)
        m_objTablesMenusFunctions.Add("[HISTORY]->Egg Belt", AddressOf EggBelt)
        m_objTablesMenusFunctions.Add("[HISTORY]->Egg Counter", AddressOf EggCounter)
        m_objTablesMenusFunctions.Add("[HISTORY]->Ammonia", AddressOf Ammonia)
    End Sub

    ''' <summary>
    ''' Test-menu keys. "Analog Sensors", "Digital Sensors" and "Analog Output" use creators that
    ''' differ from the Installation menu entries of the same names.
    ''' </summary>
    Private Sub AddTestMenuTableCreators()
        m_objTablesMenusFunctions.Add("[TEST]->Alarm", AddressOf AlarmTest)
        m_objTablesMenusFunctions.Add("[TEST]->Analog Sensors", AddressOf AnalogSensorsForTestMenu)
        m_objTablesMenusFunctions.Add("[TEST]->Digital Sensors", AddressOf DigitalSensorsForTestMenu)
        m_objTablesMenusFunctions.Add("[TEST]->Analog Output", AddressOf AnalogOutPutTest)
        ' Under TEST this key runs StaticPressure, which builds a pressure-test table. Under
        ' CONTROL the same table name runs CreateStaticPressure instead.
        m_objTablesMenusFunctions.Add("[TEST]->Static Pressure", AddressOf StaticPressure)
        m_objTablesMenusFunctions.Add("[TEST]->Communication", AddressOf CommunicationTest)
        m_objTablesMenusFunctions.Add("[TEST]->Hardware Checklist", AddressOf HardwareChecklist)
        m_objTablesMenusFunctions.Add("[TEST]->Emergency Status", AddressOf EmergencyStatus)
        m_objTablesMenusFunctions.Add("[TEST]->Version", AddressOf Version)
    End Sub

    ''' <summary>
    ''' Service-menu keys, mostly calibration tables. The key "Load Settings" maps to the creator
    ''' LoadSetings, whose name is spelled differently.
    ''' </summary>
    Private Sub AddServiceMenuTableCreators()
        m_objTablesMenusFunctions.Add("[SERVICE]->Temperature Calibration", AddressOf TemperatureCalibration)
        m_objTablesMenusFunctions.Add("[SERVICE]->Humidity Calibration", AddressOf HumidityCalibration)
        m_objTablesMenusFunctions.Add("[SERVICE]->CO2 Calibration", AddressOf CO2Calibration)
        m_objTablesMenusFunctions.Add("[SERVICE]->Static Pressure Calibration", AddressOf StaticPressureCalibration)
        m_objTablesMenusFunctions.Add("[SERVICE]->Light Sensor Calibration", AddressOf LightSensorCalibration)
        m_objTablesMenusFunctions.Add("[SERVICE]->Feed Calibration", AddressOf FeedCalibration)
        m_objTablesMenusFunctions.Add("[SERVICE]->Water Calibration", AddressOf WaterCalibration)
        m_objTablesMenusFunctions.Add("[SERVICE]->Potentiometer Calibration", AddressOf PotentiometerCalibration)
        m_objTablesMenusFunctions.Add("[SERVICE]->Set Plug Interface", AddressOf SetPlugInterface)
        m_objTablesMenusFunctions.Add("[SERVICE]->Nipple Flushing", AddressOf NippleFlushing)
        m_objTablesMenusFunctions.Add("[SERVICE]->Feeders And Drinkers", AddressOf FeedersAndDrinkers)
        m_objTablesMenusFunctions.Add("[SERVICE]->Save Settings", AddressOf SaveSettings)
        m_objTablesMenusFunctions.Add("[SERVICE]->Load Settings", AddressOf LoadSetings)
        m_objTablesMenusFunctions.Add("[SERVICE]->Relay Current Calibration", AddressOf RelayCurrentCalibration)
        m_objTablesMenusFunctions.Add("[SERVICE]->Wind Direction Calibration", AddressOf WindDirectionCalibration)
        m_objTablesMenusFunctions.Add("[SERVICE]->Feed Line Calibration", AddressOf FeedLineCalibration)
        m_objTablesMenusFunctions.Add("[SERVICE]->Ammonia Calibration", AddressOf AmmoniaCalibration)
    End Sub

    ''' <summary>
    ''' Installation-menu keys. This is the one group whose key set depends on the controller type,
    ''' which is why the type must already be stored when this runs.
    ''' </summary>
    Private Sub AddInstallMenuTableCreators()
        m_objTablesMenusFunctions.Add("[INSTALLATION]->Setup", AddressOf Setup)
        m_objTablesMenusFunctions.Add("[INSTALLATION]->Relay Layout", AddressOf RelayLayout)
        m_objTablesMenusFunctions.Add("[INSTALLATION]->Analog Sensors", AddressOf AnalogSensorsForInstallMenu)
        m_objTablesMenusFunctions.Add("[INSTALLATION]->Digital Sensors", AddressOf DigitalSensorsForInstallMenu)
        m_objTablesMenusFunctions.Add("[INSTALLATION]->Analog Output", AddressOf AnalogOutput)
        ' Example: for Platinum_AC2000 or Platinum_AC2000_Plus only "Vent/Curtain Setup" is
        ' registered, so a request for "Curtain Setup" on those types returns Nothing, and the
        ' reverse holds for every other type.
        If Not (m_enumPaltinumType = ControllerType.Platinum_AC2000) And Not (m_enumPaltinumType = ControllerType.Platinum_AC2000_Plus) Then
            m_objTablesMenusFunctions.Add("[INSTALLATION]->Curtain Setup", AddressOf CurtainSetup)
        Else
            m_objTablesMenusFunctions.Add("[INSTALLATION]->Vent/Curtain Setup", AddressOf CurtainSetup)
        End If
        m_objTablesMenusFunctions.Add("[INSTALLATION]->Temp Definition", AddressOf TempDefinition)
        m_objTablesMenusFunctions.Add("[INSTALLATION]->Fans Air Capacity", AddressOf FansAirCapacity)
        m_objTablesMenusFunctions.Add("[INSTALLATION]->House Dimensions", AddressOf HouseDimensions)
        m_objTablesMenusFunctions.Add("[INSTALLATION]->Communication", AddressOf Communication)
        m_objTablesMenusFunctions.Add("[INSTALLATION]->Jalbera Drive", AddressOf JalberaDrive)
        m_objTablesMenusFunctions.Add("[INSTALLATION]->Light Dimmer", AddressOf Rled)
    End Sub

    ''' <summary>
    ''' Hot-key keys use the menu name "HOT KEY", with a space that callers must include, and
    ''' camel-case table names with no spaces, such as "TemperatrueAndHumidity", spelled exactly as
    ''' written.
    ''' </summary>
    Private Sub AddHotKeysMenuTableCreators()
        m_objTablesMenusFunctions.Add("[HOT KEY]->TemperatrueAndHumidity", AddressOf CreateHKTemperatrueAndHumidity)
        m_objTablesMenusFunctions.Add("[HOT KEY]->StirFan", AddressOf CreateHKStirFan)
        m_objTablesMenusFunctions.Add("[HOT KEY]->AnalogOutputStatus", AddressOf CreateHKAnalogOut)
        m_objTablesMenusFunctions.Add("[HOT KEY]->ZoneInlet", AddressOf CreateHKZoneInlet)
        m_objTablesMenusFunctions.Add("[HOT KEY]->WaterAndFeedStatus", AddressOf CreateHKWaterAndFeed)
        m_objTablesMenusFunctions.Add("[HOT KEY]->LightStatus", AddressOf CreateHKLight)
        m_objTablesMenusFunctions.Add("[HOT KEY]->CurtainsPosition", AddressOf CreateHKCurtains)
        m_objTablesMenusFunctions.Add("[HOT KEY]->CurveStatus", AddressOf CreateHKCurveStatus)
        m_objTablesMenusFunctions.Add("[HOT KEY]->FeedBin", AddressOf CreateHKFeedBin)
        m_objTablesMenusFunctions.Add("[HOT KEY]->BirdScale", AddressOf CreateHKBirdScale)
        m_objTablesMenusFunctions.Add("[HOT KEY]->AirStatus", AddressOf CreateHKAirStatus)
        m_objTablesMenusFunctions.Add("[HOT KEY]->Natural", AddressOf CreateHKnatural)
        m_objTablesMenusFunctions.Add("[HOT KEY]->EggRoom", AddressOf CreateHKEggRoom)
        m_objTablesMenusFunctions.Add("[HOT KEY]->EggCounter", AddressOf CreateHKEggCounter)
        m_objTablesMenusFunctions.Add("[HOT KEY]->FeedScale", AddressOf CreateHKFeedScale)
        m_objTablesMenusFunctions.Add("[HOT KEY]->WaterMeter", AddressOf CreateHKWaterMeter)
    End Sub

    ''' <summary>
    ''' Set-point keys follow the same camel-case form. Several of them map to creators that choose
    ''' between STD and non-STD, or broiler and breeder, classes.
    ''' </summary>
    Private Sub AddSetPointMenuTableCreators()
        m_objTablesMenusFunctions.Add("[SET POINT]->VentAndCurtainLevels", AddressOf CreateVentAndCurtainsLevelsSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->Light", AddressOf CreateLightSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->Fogger", AddressOf CreateFoggerSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->FeedInventory", AddressOf CreateFeedInventorySetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->HumidityTreatment", AddressOf CreateHumidityTreatmentSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->LevelsOfVentilation", AddressOf CreateLevelsOfVentilationSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->WaterAndFeed", AddressOf CreateWaterAndFeedSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->CoolPad", AddressOf CreateCoolingSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->AlarmSetting", AddressOf CreateAlarmSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->NippleFlush", AddressOf CreateNippleFlushSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->SoftMin", AddressOf CreateSoftMinSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->ByWeight", AddressOf CreateByWeightSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->FeederAndDrinkers", AddressOf CreateFeederDrinkerSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->AnalogOutput", AddressOf CreateAnalogOutputSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->TemperatureCurve", AddressOf CreateTemperatureCurveSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->EmergencySetting", AddressOf CreateEmergencySettingSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->StaticPressure", AddressOf CreatePressureSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->CO2Treatment", AddressOf CreateCo2SetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->GlobalSetting", AddressOf CreateGlobalSettingSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->NaturalProgram", AddressOf CreateNaturalProgramSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->CurtainSetup", AddressOf CreateCurtainSetupSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->MinimumVentTimer", AddressOf CreateMinimumVentAndRampingTimerSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->TempTimerSetting", AddressOf CreateMinimumTempTimerSettingSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->WaterOnDemand", AddressOf CreateWaterOnDemand)
        m_objTablesMenusFunctions.Add("[SET POINT]->EggRoom", AddressOf CreateEggRoomSetPoint)
        ' Builds the breeder water-and-feed set point for any controller type. Only the memory
        ' version decides between the two breeder classes.
        m_objTablesMenusFunctions.Add("[SET POINT]->WaterAndFeedBre", AddressOf CreateWaterAndFeedBreederSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->FeedScaleProgram", AddressOf CreateFeedScaleProgramSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->AmmoniaTreatment", AddressOf CreateAmmoniaSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->BirdCurve", AddressOf CreateBirdCurveSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->Nest", AddressOf CreateNestSetPoint)
        m_objTablesMenusFunctions.Add("[SET POINT]->BirdScaleSettingBroiler", AddressOf CreateBirdScaleSetBroiler)
        m_objTablesMenusFunctions.Add("[SET POINT]->BirdScaleSettingBreeder", AddressOf CreateBirdScaleSetBreeder)
        m_objTablesMenusFunctions.Add("[SET POINT]->BirdWeight", AddressOf CreateBirdWeight)
    End Sub

    ''' <summary>
    ''' The control-menu creators start here. Each creator assigns m_objTable and returns nothing,
    ''' and CreateTable reads the result afterwards.
    ''' </summary>
    Private Sub CreateTemperatureCurve()
        m_objTable = New TemperatureCurve()
    End Sub

    ''' <summary>
    ''' Only the four listed STD types get the standard table. Every other type, including
    ''' Platinum_Layers_STD and Platinum_Legend_STD, which are not in the list, gets the precision
    ''' table.
    ''' </summary>
    Private Sub CreateStaticPressure()
        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_Broiler_STD, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_Pro_STD, ControllerType.Platinum_Pro_Breeders_STD
                m_objTable = New StaticPressure_Standatd()

            Case Else
                m_objTable = New StaticPressure_Precision()
        End Select
    End Sub

    ''' <summary>
    ''' Uses the same four-type STD list as CreateStaticPressure. For example,
    ''' Platinum_Pro_Layers_STD is not in the list and gets HumidityTreatment.
    ''' </summary>
    Private Sub CreateHumidityTreatment()

        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_Broiler_STD, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_Pro_STD, ControllerType.Platinum_Pro_Breeders_STD
                m_objTable = New HumidityTreatment_STD()

            Case Else
                m_objTable = New HumidityTreatment
        End Select


    End Sub

    Private Sub CreateMinMaxLevel()
        m_objTable = New MinMaxLevel()
    End Sub

    ''' <summary>
    ''' Only the four STD types in the second Case get a MinimumVentTimer. The types in the first
    ''' Case, and any type in neither list, leave m_objTable as Nothing, so CreateTable returns
    ''' Nothing for them.
    ''' </summary>
    Private Sub CreateMinimumVentTimer()

        Select Case m_enumPaltinumType

            Case ControllerType.Platinum_Broiler, ControllerType.Platinum_Breeders, ControllerType.Platinum_AC2000, ControllerType.Platinum_Pro, ControllerType.Platinum_Turkey, ControllerType.Platinum_Hatchery, ControllerType.Platinum_Layers,
                    ControllerType.Platinum_AC2000_Plus, ControllerType.Platinum_Legend

            Case ControllerType.Platinum_Broiler_STD, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_Pro_STD, ControllerType.Platinum_Pro_Breeders_STD
                m_objTable = New MinimumVentTimer

        End Select
    End Sub

    ''' <summary>
    ''' Follows the same rule as CreateMinimumVentTimer: a TimerSettings object is created only for
    ''' the four STD types in the second Case.
    ''' </summary>
    Private Sub CreateTimerSettings()
        Select Case m_enumPaltinumType

            Case ControllerType.Platinum_Broiler, ControllerType.Platinum_Breeders, ControllerType.Platinum_AC2000, ControllerType.Platinum_Pro, ControllerType.Platinum_Turkey, ControllerType.Platinum_Hatchery, ControllerType.Platinum_Layers,
                    ControllerType.Platinum_AC2000_Plus, ControllerType.Platinum_Legend


            Case ControllerType.Platinum_Broiler_STD, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_Pro_STD, ControllerType.Platinum_Pro_Breeders_STD
                m_objTable = New TimerSettings
        End Select

    End Sub

    Private Sub CreateControlMode()
        m_objTable = New ControlMode()
    End Sub

    Private Sub CreateSystemParameters()
        m_objTable = New SystemParameters()
    End Sub

    ''' <summary>
    ''' The nine listed types, including Platinum_AC2000_Plus, get the STD CO2 table. All other
    ''' types get the CO2Treatment class from the Belrirel namespace.
    ''' </summary>
    Private Sub CreateCO2Treatment()
        Select Case m_enumPaltinumType

            Case ControllerType.Platinum_Broiler_STD, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_AC2000_Plus, ControllerType.Platinum_Pro_STD, ControllerType.Platinum_Pro_Breeders_STD, ControllerType.Platinum_Legend_STD,
                    ControllerType.Platinum_Layers_STD, ControllerType.Platinum_Pro_Layers_STD, ControllerType.Platinum_Pro_Legend_STD

                ' The With initializer sets MemoryVersion after the constructor has finished, so
                ' the CO2TreatmentSTD constructor itself cannot use that value.
                m_objTable = New CO2TreatmentSTD() With {.MemoryVersion = m_intMemoryVersion}

            Case Else

                m_objTable = New Belrirel.CO2Treatment()


        End Select
    End Sub

    Private Sub CreateEggRoom()
        m_objTable = New EggRoom()
    End Sub

    Private Sub CreateWorkRoom()
        m_objTable = New WorkRoom()
    End Sub

    ''' <summary>
    ''' Uses the same nine-type list as CreateCO2Treatment. Only the STD branch receives the memory
    ''' version.
    ''' </summary>
    Private Sub CreateAmmonia()
        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_Broiler_STD, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_AC2000_Plus, ControllerType.Platinum_Pro_STD, ControllerType.Platinum_Pro_Breeders_STD, ControllerType.Platinum_Legend_STD, ControllerType.Platinum_Layers_STD, ControllerType.Platinum_Pro_Layers_STD, ControllerType.Platinum_Pro_Legend_STD
                m_objTable = New AmmoniaTreatmentSTD() With {.MemoryVersion = m_intMemoryVersion}
            Case Else
                m_objTable = New AmmoniaTreatmentPre()
        End Select
    End Sub

    ''' <summary>
    ''' A TempTimerSetting object is created only for the four STD types in the second Case. Types
    ''' in the first Case or in neither list get Nothing.
    ''' </summary>
    Private Sub TempAndTimerSettings()
        Select Case m_enumPaltinumType

            Case ControllerType.Platinum_Broiler, ControllerType.Platinum_Breeders, ControllerType.Platinum_AC2000, ControllerType.Platinum_Pro, ControllerType.Platinum_Turkey, ControllerType.Platinum_Hatchery, ControllerType.Platinum_Layers,
                    ControllerType.Platinum_AC2000_Plus, ControllerType.Platinum_Legend

            Case ControllerType.Platinum_Broiler_STD, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_Pro_STD, ControllerType.Platinum_Pro_Breeders_STD
                m_objTable = New TempTimerSetting()
        End Select
    End Sub

    ''' <summary>
    ''' Example: versions 0 through 10 get LevelsOfVentilation. Version 11 and above get
    ''' LevelsOfVentilationNew, and so would a negative version, because it falls into Case Else.
    ''' </summary>
    Private Sub LevelsOfVentilation()
        Select Case m_intMemoryVersion
            Case 0 To 10
                m_objTable = New LevelsOfVentilation()
            Case Else
                m_objTable = New LevelsOfVentilationNew()
        End Select
    End Sub

    Private Sub VariableSpeedFanLevels()
        m_objTable = New SpeedFanLevels()
    End Sub

    ''' <summary>
    ''' Only the four STD types get SpeedFanLevelsSTD. Platinum_AC2000_Plus, Platinum_Legend and
    ''' every type outside both lists leave m_objTable as Nothing.
    ''' </summary>
    Private Sub VariableSpeedFanSetting()
        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_AC2000_Plus, ControllerType.Platinum_Legend

            Case ControllerType.Platinum_Broiler_STD, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_Pro_STD, ControllerType.Platinum_Pro_Breeders_STD
                m_objTable = New SpeedFanLevelsSTD()
        End Select
    End Sub

    ''' <summary>
    ''' Example: version 23 gets Nest, while versions 24 and above get NestsVer24.
    ''' </summary>
    Private Sub Nest()
        Select Case m_intMemoryVersion
            Case 0 To 23
                m_objTable = New Nest()
            Case Else
                m_objTable = New NestsVer24()
        End Select
    End Sub

    ''' <summary>
    ''' AdvanceFeed is checked before the version, so with it set, every version gets
    ''' FeedMixingFilling. Otherwise version 22 gets FeedScaleProgram and 23 gets
    ''' FeedScaleProgram_Mem23. This uses a less-than test rather than a range, so a negative
    ''' version also takes the first class.
    ''' </summary>
    Private Sub FeedScaleProgram()
        If m_Setting.AdvanceFeed Then
            m_objTable = New FeedMixingFilling()
        ElseIf m_intMemoryVersion < 23 Then
            m_objTable = New FeedScaleProgram()
        Else
            m_objTable = New FeedScaleProgram_Mem23()
        End If
    End Sub

    Private Sub CoolPad()
        m_objTable = New CoolPad()
    End Sub

    ''' <summary>
    ''' Only Platinum_Layers and Platinum_Pro_Layers get the layer variant. Platinum_Broiler and
    ''' every other type get VentAndCurtainLevelsBro.
    ''' </summary>
    Private Sub VentAndCurtainLevels()
        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_Broiler
                m_objTable = New VentAndCurtainLevelsBro()
            Case ControllerType.Platinum_Layers, ControllerType.Platinum_Pro_Layers
                m_objTable = New VentAndCurtainLevelsLayer()
            Case Else
                m_objTable = New VentAndCurtainLevelsBro()
        End Select
    End Sub

    ''' <summary>
    ''' Chooses by memory version in four bands, and in the two upper bands also by whether the type
    ''' is one of the four breeder types. Example: version 20 on Platinum_Breeders_STD gives
    ''' WaterAndFeedBreeder, while version 25 on Platinum_Broiler gives WaterAndFeedVer24.
    ''' </summary>
    Private Sub WaterAndFeed()
        Select Case m_intMemoryVersion
            Case 0 To 3
                ' The namespace prefix selects the WaterAndFeed class from Ralsator.
                m_objTable = New Ralsator.WaterAndFeed()
            Case 4 To 16
                m_objTable = New WaterAndFeedNew()
            Case 17 To 24
                Select Case m_enumPaltinumType
                    Case ControllerType.Platinum_Breeders, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_Pro_Breeders_STD, ControllerType.Platinum_Pro_Breeders
                        m_objTable = New WaterAndFeedBreeder()
                    Case Else
                        m_objTable = New WaterAndFeedNew()
                End Select
            ' Covers version 25 and above, plus any negative version, because the ranges above
            ' begin at 0.
            Case Else
                Select Case m_enumPaltinumType
                    Case ControllerType.Platinum_Breeders, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_Pro_Breeders_STD, ControllerType.Platinum_Pro_Breeders
                        m_objTable = New WaterAndFeedBreederVer24()
                    Case Else
                        m_objTable = New WaterAndFeedVer24()
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Version 24 still falls in the middle band and gets WaterAndFeedQuantityNew. The class with
    ''' Ver24 in its name is used only for version 25 and above.
    ''' </summary>
    Private Sub WaterAndFeedQuantity()
        Select Case m_intMemoryVersion
            Case 0 To 3
                m_objTable = New WaterAndFeedQuantity()
            Case 4 To 24
                m_objTable = New WaterAndFeedQuantityNew()
            Case Else
                m_objTable = New WaterAndFeedQuantityVer24()
        End Select
    End Sub

    ''' <summary>
    ''' Uses the same three version bands as WaterAndFeedQuantity: 0–3, 4–24, and 25 or above. The
    ''' oldest band takes its class from Controller_406_Tables.
    ''' </summary>
    Private Sub Light()
        Select Case m_intMemoryVersion
            Case 0 To 3
                m_objTable = New Controller_406_Tables.LightForFeedDays()
            Case 4 To 24
                m_objTable = New LightForFeedDaysNew()
            Case Else
                m_objTable = New LightForFeedDaysVer24()
        End Select
    End Sub

    ''' <summary>
    ''' Uses the same version bands as Light, picking the no-feed-day counterpart of each class.
    ''' </summary>
    Private Sub LightForNoFeedDays()
        Select Case m_intMemoryVersion
            Case 0 To 3
                m_objTable = New Controller_406_Tables.LightForNoFeedDays()
            Case 4 To 24
                m_objTable = New LightForNoFeedDaysNew()
            Case Else
                m_objTable = New LightForNoFeedDaysVer24()
        End Select
    End Sub

    Private Sub StirFanLevels()
        m_objTable = New StirFanLevels()
    End Sub

    Private Sub StirFanProgram()
        m_objTable = New StirFanProgram()
    End Sub

    ''' <summary>
    ''' The version goes in through the constructor, so unlike the With-initializer creators, the
    ''' table can use it while it is being constructed.
    ''' </summary>
    Private Sub EmergencySetting()
        m_objTable = New EmergencySetting(m_intMemoryVersion)
    End Sub

    ''' <summary>
    ''' Builds the Foggers class from the Controller_405_Tables namespace.
    ''' </summary>
    Private Sub Foggers()
        m_objTable = New Controller_405_Tables.Foggers()
    End Sub

    Private Sub ExtraSystems()
        m_objTable = New Ralsator.ExtraSystems()
    End Sub

    Private Sub WaterOnDemand()
        m_objTable = New WaterOnDemand()
    End Sub

    Private Sub NaturalProgram()
        m_objTable = New NaturalProgram()
    End Sub

    Private Sub BirdInventory()
        m_objTable = New BirdInventory()
    End Sub

    ''' <summary>
    ''' Versions 0–3 get FeedInventory. Every other version, including negatives, gets
    ''' FeedInventoryNew.
    ''' </summary>
    Private Sub FeedInventory()
        Select Case m_intMemoryVersion
            Case 0 To 3
                m_objTable = New FeedInventory()
            Case Else
                m_objTable = New FeedInventoryNew()
        End Select
    End Sub

    Private Sub TimeAndDate()
        m_objTable = New Time()
    End Sub

    Private Sub GrowthDayAndFlock()
        m_objTable = New GrowthDay()
    End Sub

    ''' <summary>
    ''' Walks the memory version through seven bands. From version 18 onward the choice also depends
    ''' on whether the type is one of the four layer types. Example: version 22 on
    ''' Platinum_Layers_STD gives AlarmSettingTableVer7Layers, and the same version on
    ''' Platinum_Broiler gives AlarmSettingTableVer7.
    ''' </summary>
    Private Sub AlarmSetting()
        Select Case m_intMemoryVersion
            Case 0 To 3
                m_objTable = New AlarmSetting()
            Case 4 To 15
                m_objTable = New AlarmSettingNew()
            Case 16
                m_objTable = New AlarmSettingTableVer3()
            Case 17
                m_objTable = New AlarmSettingTableVer4()
            Case 18 To 19
                Select Case m_enumPaltinumType
                    ' These are the four layer types, standard and Pro, each with and without STD.
                    ' Each banded select below repeats this list.
                    Case ControllerType.Platinum_Layers, ControllerType.Platinum_Pro_Layers, ControllerType.Platinum_Layers_STD, ControllerType.Platinum_Pro_Layers_STD
                        m_objTable = New AlarmSettingTableVer5Layers()
                    Case Else
                        m_objTable = New AlarmSettingTableVer5()
                End Select
            Case 20 To 21
                Select Case m_enumPaltinumType
                    Case ControllerType.Platinum_Layers, ControllerType.Platinum_Pro_Layers, ControllerType.Platinum_Layers_STD, ControllerType.Platinum_Pro_Layers_STD
                        m_objTable = New AlarmSettingTableVer6Layers()
                    Case Else
                        m_objTable = New AlarmSettingTableVer6()
                End Select
            Case 22
                Select Case m_enumPaltinumType
                    Case ControllerType.Platinum_Layers, ControllerType.Platinum_Pro_Layers, ControllerType.Platinum_Layers_STD, ControllerType.Platinum_Pro_Layers_STD
                        m_objTable = New AlarmSettingTableVer7Layers()
                    Case Else
                        m_objTable = New AlarmSettingTableVer7()
                End Select
            Case 23
                Select Case m_enumPaltinumType
                    Case ControllerType.Platinum_Layers, ControllerType.Platinum_Pro_Layers, ControllerType.Platinum_Layers_STD, ControllerType.Platinum_Pro_Layers_STD
                        m_objTable = New AlarmSettingTableVer8Layers()
                    Case Else
                        m_objTable = New AlarmSettingTableVer8()
                End Select
            ' Covers version 24 and above, plus any negative version.
            Case Else
                Select Case m_enumPaltinumType
                    Case ControllerType.Platinum_Layers, ControllerType.Platinum_Pro_Layers, ControllerType.Platinum_Layers_STD, ControllerType.Platinum_Pro_Layers_STD
                        m_objTable = New AlarmSettingTableVer9Layers()
                    Case Else
                        m_objTable = New AlarmSettingTableVer9()
                End Select
        End Select
    End Sub

    Private Sub AlarmReset()
        m_objTable = New AlarmReset()
    End Sub

    ''' <summary>
    ''' The "Fail Safe Setting" key builds the FailSave class.
    ''' </summary>
    Private Sub FailSafeSetting()
        m_objTable = New FailSave()
    End Sub

    Private Sub RelayCurrent()
        m_objTable = New RelayCurrentBase()
    End Sub

    Private Sub Password()
        m_objTable = New Password()
    End Sub

    Private Sub ScaleLayout()
        m_objTable = New Ralsator.ScaleLayout()
    End Sub

    ''' <summary>
    ''' The "General Settings" key builds a GlobalSetting table.
    ''' </summary>
    Private Sub GeneralSettings()
        m_objTable = New GlobalSetting()
    End Sub

    ''' <summary>
    ''' Versions 0–23 get BirdScaleSetting for every type. From 24 on, the eight breeder and layer
    ''' types get the breeder variant and all other types get the broiler variant.
    ''' </summary>
    Private Sub BirdScaleSetting()
        Select Case m_intMemoryVersion
            Case 0 To 23
                m_objTable = New BirdScaleSetting()
            Case Else
                Select Case m_enumPaltinumType
                    ' This eight-type breeder and layer list also appears in BirdWeight, in the
                    ' version-24 band of ScaleHistory and in CreateBirdWeight, so changing one
                    ' list changes the split for only that table.
                    Case ControllerType.Platinum_Breeders, ControllerType.Platinum_Layers, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_Pro_Breeders_STD, ControllerType.Platinum_Pro_Layers, ControllerType.Platinum_Pro_Breeders, ControllerType.Platinum_Layers_STD, ControllerType.Platinum_Pro_Layers_STD
                        m_objTable = New BirdScaleSettingBreeder()
                    Case Else
                        m_objTable = New BirdScaleSettingBroiler()
                End Select
        End Select
    End Sub

    Private Sub SiloSetting()
        m_objTable = New SiloSetting()
    End Sub

    Private Sub BirdCurve()
        m_objTable = New BirdCurve()
    End Sub

    Private Sub ScaleTest()
        m_objTable = New ScaleTest()
    End Sub

    ''' <summary>
    ''' MemoryVersion is assigned by the With initializer after construction, as with the other
    ''' tables that take the version this way.
    ''' </summary>
    Private Sub ScaleCalibration()
        m_objTable = New ScaleCalibration() With {.MemoryVersion = m_intMemoryVersion}
    End Sub

    Private Sub Last100Weights()
        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_Broiler
            Case ControllerType.Platinum_Breeders
            Case ControllerType.Platinum_AC2000
            Case ControllerType.Platinum_Pro
            Case ControllerType.Platinum_Turkey
            Case ControllerType.Platinum_Hatchery
            Case ControllerType.Platinum_Layers
            Case ControllerType.Platinum_Broiler_STD
            Case ControllerType.Platinum_Breeders_STD
            Case ControllerType.Platinum_AC2000_Plus
        End Select
    End Sub

    ''' <summary>
    ''' Versions 0–21 get AugerLayout. Version 22 and above, and any negative version, get
    ''' AugerLayoutMemoryVersion22.
    ''' </summary>
    Private Sub AugerLayout()
        Select Case m_intMemoryVersion
            Case 0 To 21
                m_objTable = New AugerLayout()
            Case Else
                m_objTable = New AugerLayoutMemoryVersion22()
        End Select
    End Sub

    ''' <summary>
    ''' Selects by controller type only, with no version check, using the eight-type breeder and
    ''' layer list.
    ''' </summary>
    Private Sub BirdWeight()
        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_Breeders, ControllerType.Platinum_Layers, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_Pro_Breeders_STD, ControllerType.Platinum_Pro_Layers, ControllerType.Platinum_Pro_Breeders, ControllerType.Platinum_Layers_STD, ControllerType.Platinum_Pro_Layers_STD
                m_objTable = New BirdWeightBreeder()
            Case Else
                m_objTable = New BirdWeightBroiler()
        End Select
    End Sub

    ''' <summary>
    ''' The history creators start here. Most of them build a single fixed class.
    ''' </summary>
    Private Sub Temperature()
        m_objTable = New HistoryTemperature()
    End Sub

    Private Sub Humidity()
        m_objTable = New HistoryHumidity()
    End Sub

    Private Sub CO2()
        m_objTable = New HistoryCO2()
    End Sub

    ''' <summary>
    ''' Versions 0–16 get HistoryWater for every type. From 17, the five Pro types get
    ''' HistoryWaterPro, the two AC2000 types get the AC2000 variant and all other types keep
    ''' HistoryWater.
    ''' </summary>
    Private Sub Water()
        Select Case m_intMemoryVersion
            Case 0 To 16
                m_objTable = New HistoryWater()
            Case Else
                Select Case m_enumPaltinumType
                    Case ControllerType.Platinum_Pro, ControllerType.Platinum_Pro_STD, ControllerType.Platinum_Pro_Breeders_STD, ControllerType.Platinum_Pro_Breeders, ControllerType.Platinum_Pro_Hatchery
                        m_objTable = New HistoryWaterPro()
                    Case ControllerType.Platinum_AC2000, ControllerType.Platinum_AC2000_Plus
                        m_objTable = New HistoryWaterProAC20003G()
                    Case Else
                        m_objTable = New HistoryWater()
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Platinum_AC2000 gets HistoryFeedAC20003G at every version, but Platinum_AC2000_Plus does
    ''' not. Example: Platinum_AC2000_Plus at version 20 gets HistoryFeedBroiler, and at version 10
    ''' gets Ralsator.HistoryFeed.
    ''' </summary>
    Private Sub Feed()
        Select Case m_intMemoryVersion
            Case 0 To 16
                Select Case m_enumPaltinumType
                    Case ControllerType.Platinum_AC2000
                        m_objTable = New HistoryFeedAC20003G()
                    Case Else
                        m_objTable = New Ralsator.HistoryFeed()
                End Select
            Case Else
                Select Case m_enumPaltinumType
                    Case ControllerType.Platinum_AC2000
                        m_objTable = New HistoryFeedAC20003G()
                    ' The breeder split exists only from version 17. Below that, breeder types get
                    ' the same Ralsator.HistoryFeed as broilers.
                    Case ControllerType.Platinum_Breeders, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_Pro_Breeders_STD, ControllerType.Platinum_Pro_Breeders
                        m_objTable = New HistoryFeedBreeder()
                    Case Else
                        m_objTable = New HistoryFeedBroiler()
                End Select
        End Select
    End Sub

    Private Sub FeedConversion()
        m_objTable = New FeedConversion()
    End Sub

    Private Sub Mortality()
        m_objTable = New Ralsator.HistoryMortality()
    End Sub

    Private Sub Heaters()
        m_objTable = New HistoryHeaters()
    End Sub

    Private Sub RadiantHeaters()
        m_objTable = New HistoryRadiantHeaters()
    End Sub

    Private Sub Alarms()
        m_objTable = New HistoryAlarms()
    End Sub

    Private Sub Scales()
        m_objTable = New HistoryScales()
    End Sub

    ''' <summary>
    ''' The "Table Of Events" key builds HistoryEvents.
    ''' </summary>
    Private Sub TableOfEvents()
        m_objTable = New HistoryEvents()
    End Sub

    Private Sub HistoryView()
        m_objTable = New HistoryView()
    End Sub

    Private Sub PowerConsumption()
        m_objTable = New Controller_405_Tables.HistoryPowerConsumption()
    End Sub

    ''' <summary>
    ''' The "History Setup" key builds HistoryViewItemsDefinition, not a HistoryView.
    ''' </summary>
    Private Sub HistorySetup()
        m_objTable = New HistoryViewItemsDefinition()
    End Sub

    ''' <summary>
    ''' Versions 0–22 get HistoryScales for every type. Version 23 gets HistoryScalesVer23 only for
    ''' the nine listed types, which are mostly Pro types plus Platinum_AC2000. From 24, the result
    ''' splits three ways: breeder and layer, AC2000, and everything else.
    ''' </summary>
    Private Sub ScaleHistory()
        Select Case m_intMemoryVersion
            Case 0 To 22
                m_objTable = New HistoryScales()
            Case 23
                Select Case m_enumPaltinumType
                    ' Example: at version 23, Platinum_Broiler is not listed, so it gets
                    ' HistoryScales, while Platinum_Pro gets HistoryScalesVer23.
                    Case ControllerType.Platinum_AC2000, ControllerType.Platinum_Pro, ControllerType.Platinum_Pro_STD, ControllerType.Platinum_Pro_Breeders_STD, ControllerType.Platinum_Pro_Layers, ControllerType.Platinum_Pro_Breeders, ControllerType.Platinum_Pro_Hatchery, ControllerType.Platinum_Pro_Layers_STD, ControllerType.Platinum_Pro_Legend_STD
                        m_objTable = New HistoryScalesVer23()
                    Case Else
                        m_objTable = New HistoryScales()
                End Select
            Case Else
                Select Case m_enumPaltinumType
                    Case ControllerType.Platinum_Breeders, ControllerType.Platinum_Layers, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_Pro_Breeders_STD, ControllerType.Platinum_Pro_Layers, ControllerType.Platinum_Pro_Breeders, ControllerType.Platinum_Layers_STD, ControllerType.Platinum_Pro_Layers_STD
                        m_objTable = New HistoryScalesBreNew()
                    ' At version 24 and above, Platinum_AC2000_Plus joins Platinum_AC2000 in
                    ' getting HistoryScalesAC2000.
                    Case ControllerType.Platinum_AC2000, ControllerType.Platinum_AC2000_Plus
                        m_objTable = New HistoryScalesAC2000()
                    Case Else
                        m_objTable = New HistoryScalesBroNew()
                End Select
        End Select
    End Sub

    Private Sub EggRoom()
        m_objTable = New HistoryEggRoom()
    End Sub

    Private Sub EggBelt()
        m_objTable = New HistoryEggBelt()
    End Sub

    Private Sub EggCounter()
        m_objTable = New HistoryEggCounter()
    End Sub

    Private Sub Ammonia()
        m_objTable = New HistoryAmmonia()
    End Sub

    ''' <summary>
    ''' The test-menu creators start here, and each builds a single fixed class.
    ''' </summary>
    Private Sub AlarmTest()
        m_objTable = New AlarmTest()
    End Sub

    Private Sub AnalogSensorsForTestMenu()
        m_objTable = New AnalogSensorsTest()
    End Sub

    Private Sub DigitalSensorsForTestMenu()
        m_objTable = New Ralsator.DigitalSensorsTest()
    End Sub

    Private Sub AnalogOutPutTest()
        m_objTable = New AnalogOutPutTest()
    End Sub

    Private Sub StaticPressure()
        m_objTable = New Ralsator.PressureTest()
    End Sub

    ''' <summary>
    ''' The namespace prefix picks the Communication class from PlatinumPro. The Installation menu's
    ''' "Communication" key builds Serial instead.
    ''' </summary>
    Private Sub CommunicationTest()
        m_objTable = New PlatinumPro.Communication()
    End Sub

    Private Sub HardwareChecklist()
        m_objTable = New HardwareCheckList()
    End Sub

    Private Sub EmergencyStatus()
        m_objTable = New EmergencyStatus()
    End Sub

    Private Sub Version()
        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_Broiler
            Case ControllerType.Platinum_Breeders
            Case ControllerType.Platinum_AC2000
            Case ControllerType.Platinum_Pro
            Case ControllerType.Platinum_Turkey
            Case ControllerType.Platinum_Hatchery
            Case ControllerType.Platinum_Layers
            Case ControllerType.Platinum_Broiler_STD
            Case ControllerType.Platinum_Breeders_STD
            Case ControllerType.Platinum_AC2000_Plus
        End Select
    End Sub

    ''' <summary>
    ''' The service-menu creators start here. The "Temperature Calibration" key builds TempFactor.
    ''' </summary>
    Private Sub TemperatureCalibration()
        m_objTable = New TempFactor()
    End Sub

    ''' <summary>
    ''' Versions 0–15 get HumidityFactor. Version 16 and above, and any negative version, get
    ''' HumidityFactorNew.
    ''' </summary>
    Private Sub HumidityCalibration()
        Select Case m_intMemoryVersion
            Case 0 To 15
                m_objTable = New HumidityFactor()
            Case Else
                m_objTable = New HumidityFactorNew()
        End Select
    End Sub

    Private Sub CO2Calibration()
        m_objTable = New CO2Calibration()
    End Sub

    Private Sub StaticPressureCalibration()
        m_objTable = New StaticPressureCalibration()
    End Sub

    Private Sub LightSensorCalibration()
        m_objTable = New LightSensorCalibration()
    End Sub

    Private Sub PotentiometerCalibration()
        m_objTable = New PotentiometerCalibration()
    End Sub

    Private Sub FeedCalibration()
        m_objTable = New FeedCalibration()
    End Sub

    Private Sub FeedLineCalibration()
        m_objTable = New FeedLineCalibration()
    End Sub

    Private Sub WaterCalibration()
        m_objTable = New WaterCalibration()
    End Sub

    ''' <summary>
    ''' The "Set Plug Interface" key builds the GoldPlug class.
    ''' </summary>
    Private Sub SetPlugInterface()
        m_objTable = New GoldPlug()
    End Sub

    Private Sub NippleFlushing()
        m_objTable = New NippleFlush()
    End Sub

    Private Sub FeedersAndDrinkers()
        m_objTable = New FeederAndDrinkers()
    End Sub

    Private Sub WindDirectionCalibration()
        m_objTable = New WindCalibration()
    End Sub

    Private Sub SaveSettings()
        m_objTable = New SaveSettings()
    End Sub

    Private Sub LoadSetings()
        m_objTable = New LoadSettings()
    End Sub

    Private Sub RelayCurrentCalibration()
        m_objTable = New RelayCurrentCalibration()
    End Sub

    ''' <summary>
    ''' The "Ammonia Calibration" key builds AmmoniaFactor.
    ''' </summary>
    Private Sub AmmoniaCalibration()
        m_objTable = New AmmoniaFactor()
    End Sub

    ''' <summary>
    ''' Only Platinum_Layers at versions 0–7 gets SetupLayers. Platinum_Layers at version 8 or
    ''' above, and every other type at any version, gets SetupBroiler.
    ''' </summary>
    Private Sub Setup()
        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_Broiler
                m_objTable = New SetupBroiler()
            Case ControllerType.Platinum_Layers
                Select Case m_intMemoryVersion
                    Case 0 To 7
                        m_objTable = New SetupLayers()
                    Case Else
                        m_objTable = New SetupBroiler()
                End Select
            Case Else
                m_objTable = New SetupBroiler()
        End Select
    End Sub

    ''' <summary>
    ''' Only the exact type Platinum_Layers gets the layer relay layout. Platinum_Pro_Layers and the
    ''' STD layer types get RelayLayoutBroiler.
    ''' </summary>
    Private Sub RelayLayout()
        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_Layers
                m_objTable = New RelayLayoutLayers()
            Case Else
                m_objTable = New RelayLayoutBroiler()
        End Select
    End Sub

    Private Sub AnalogSensorsForInstallMenu()
        m_objTable = New AnalogSensors()
    End Sub

    ''' <summary>
    ''' Builds DigitalSensorsBroiler for every controller type, with no type or version check.
    ''' </summary>
    Private Sub DigitalSensorsForInstallMenu()
        m_objTable = New DigitalSensorsBroiler()
    End Sub

    ''' <summary>
    ''' Same single-type rule as RelayLayout: only Platinum_Layers gets AnalogOutputLayers.
    ''' </summary>
    Private Sub AnalogOutput()
        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_Layers
                m_objTable = New AnalogOutputLayers()
            Case Else
                m_objTable = New AnalogOutputBroiler()
        End Select
    End Sub

    ''' <summary>
    ''' Both the "Curtain Setup" key and the "Vent/Curtain Setup" key land here. Only
    ''' Platinum_Layers gets the layer class, so the AC2000 types get CurtainSetupBroiler.
    ''' </summary>
    Private Sub CurtainSetup()
        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_Layers
                m_objTable = New CurtainSetupLayers()
            Case Else
                m_objTable = New CurtainSetupBroiler()
        End Select
    End Sub

    ''' <summary>
    ''' Same single-type rule: only Platinum_Layers gets TempDefinitionLayers.
    ''' </summary>
    Private Sub TempDefinition()
        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_Layers
                m_objTable = New TempDefinitionLayers()
            Case Else
                m_objTable = New TempDefinitionBroiler()
        End Select
    End Sub

    Private Sub FansAirCapacity()
        m_objTable = New Ralsator.FanAirCapacity()
    End Sub

    Private Sub JalberaDrive()
        m_objTable = New JalberaDrive()
    End Sub

    Private Sub HouseDimensions()
        m_objTable = New Ralsator.HouseDimensions()
    End Sub

    ''' <summary>
    ''' The Installation "Communication" key builds Serial, unlike the Test menu key of the same
    ''' name.
    ''' </summary>
    Private Sub Communication()
        m_objTable = New Serial()
    End Sub

    Private Sub Rled()
        m_objTable = New Rled()
    End Sub

    ''' <summary>
    ''' The hot-key creators start here. This table receives the memory version through its
    ''' constructor.
    ''' </summary>
    Private Sub CreateHKTemperatrueAndHumidity()
        m_objTable = New HK_TempAndHumidity(m_intMemoryVersion)
    End Sub

    ''' <summary>
    ''' Only Platinum_Layers gets StirFanLayers. Every other type, including Platinum_Pro_Layers,
    ''' gets StirFanBroiler.
    ''' </summary>
    Private Sub CreateHKStirFan()
        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_Layers
                m_objTable = New StirFanLayers()
            Case Else
                m_objTable = New StirFanBroiler()
        End Select
    End Sub

    Private Sub CreateHKCurveStatus()
        m_objTable = New HK_Curve(m_intMemoryVersion)
    End Sub

    ''' <summary>
    ''' Builds the broiler analog-output hot-key table for every controller type.
    ''' </summary>
    Private Sub CreateHKAnalogOut()
        m_objTable = New HK_AnalogOutoputBroiler()
    End Sub

    Private Sub CreateHKZoneInlet()
        m_objTable = New HK_ZoneInletPosition(m_intMemoryVersion)
    End Sub

    ''' <summary>
    ''' MemoryVersion is set by the initializer after construction, unlike HK_Curve,
    ''' HK_ZoneInletPosition and HK_FeedBin, which take it as a constructor argument.
    ''' </summary>
    Private Sub CreateHKWaterAndFeed()
        m_objTable = New HK_WaterAndFeed() With {.MemoryVersion = m_intMemoryVersion}
    End Sub

    Private Sub CreateHKLight()
        m_objTable = New HK_LightBase() With {.MemoryVersion = m_intMemoryVersion}
    End Sub

    Private Sub CreateHKWaterMeter()
        m_objTable = New HK_WaterMeter()
    End Sub

    ''' <summary>
    ''' For versions 0–23, the controller type picks the broiler, layer or standard class, and each
    ''' receives the version. From version 24, only the AC2000 types get a separate class, and
    ''' neither of the two later classes receives the version. Example: Platinum_Pro_STD at version
    ''' 20 gets HK_CurtainsStandard, and at version 24 gets HK_CurtainsNew.
    ''' </summary>
    Private Sub CreateHKCurtains()
        Select Case m_intMemoryVersion
            Case 0 To 23
                Select Case m_enumPaltinumType
                    Case ControllerType.Platinum_Broiler
                        m_objTable = New HK_CurtainsBroiler(m_intMemoryVersion)
                    Case ControllerType.Platinum_Layers
                        m_objTable = New HK_CurtainsLayers(m_intMemoryVersion)
                    Case ControllerType.Platinum_Broiler_STD, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_Pro_STD, ControllerType.Platinum_Pro_Breeders_STD
                        m_objTable = New HK_CurtainsStandard(m_intMemoryVersion)
                    Case Else
                        m_objTable = New HK_CurtainsBroiler(m_intMemoryVersion)
                End Select
            Case Else
                Select Case m_enumPaltinumType
                    Case ControllerType.Platinum_AC2000, ControllerType.Platinum_AC2000_Plus
                        m_objTable = New HK_CurtainsAC2000()
                    Case Else
                        m_objTable = New HK_CurtainsNew()
                End Select
        End Select
    End Sub

    Private Sub CreateHKFeedBin()
        m_objTable = New HK_FeedBin(m_intMemoryVersion)
    End Sub

    ''' <summary>
    ''' Both classes receive the version through the initializer. Version 23 is the last version
    ''' that uses HK_BirdsScales.
    ''' </summary>
    Private Sub CreateHKBirdScale()
        Select Case m_intMemoryVersion
            Case 0 To 23
                m_objTable = New HK_BirdsScales() With {.MemoryVersion = m_intMemoryVersion}
            Case Else
                m_objTable = New HK_BirdsScalesNew() With {.MemoryVersion = m_intMemoryVersion}
        End Select
    End Sub

    Private Sub CreateHKAirStatus()
        m_objTable = New HK_AirStatus()
    End Sub

    Private Sub CreateHKnatural()
        m_objTable = New HK_Natural() With {.MemoryVersion = m_intMemoryVersion}
    End Sub

    ''' <summary>
    ''' The namespace prefix picks HK_EggRoom from Controller_408_Tables.
    ''' </summary>
    Private Sub CreateHKEggRoom()
        m_objTable = New Controller_408_Tables.HK_EggRoom()
    End Sub

    Private Sub CreateHKEggCounter()
        m_objTable = New HK_EggCounter()
    End Sub

    ''' <summary>
    ''' AdvanceFeed matters only for the four breeder types. With it set, they get the advanced
    ''' breeder table. Every other type gets HK_FeedScale whatever the setting.
    ''' </summary>
    Private Sub CreateHKFeedScale()
        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_Breeders, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_Pro_Breeders_STD, ControllerType.Platinum_Pro_Breeders
                If m_Setting.AdvanceFeed Then
                    m_objTable = New HK_FeedScaleBre_Advance()
                Else
                    m_objTable = New HK_FeedScale()
                End If
            Case Else
                m_objTable = New HK_FeedScale()
        End Select
    End Sub

    ''' <summary>
    ''' The set-point creators start here. Like every other creator, they report their result only
    ''' through m_objTable.
    ''' </summary>
    Private Sub CreateEmergencySettingSetPoint()
        m_objTable = New Sys_EmergencySet()
    End Sub

    Public Sub CreatePressureSetPoint()
        m_objTable = New Sys_StaticPressure()
    End Sub

    ''' <summary>
    ''' Uses a five-type STD list that differs from CreateCO2Treatment's nine-type list. For
    ''' example, Platinum_AC2000_Plus and Platinum_Layers_STD get the STD CO2 treatment table but
    ''' Sys_CO2 here. Only the STD branch receives the version.
    ''' </summary>
    Public Sub CreateCo2SetPoint()
        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_Broiler_STD, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_Pro_STD, ControllerType.Platinum_Pro_Breeders_STD, ControllerType.Platinum_Pro_Layers_STD
                m_objTable = New Sys_CO2_STD() With {.MemoryVersion = m_intMemoryVersion}
            Case Else
                m_objTable = New Sys_CO2()
        End Select
    End Sub

    ''' <summary>
    ''' The "GlobalSetting" set-point key builds Sys_BirdCurve, while the "BirdCurve" key builds
    ''' Sys_BirdCurveNew.
    ''' </summary>
    Public Sub CreateGlobalSettingSetPoint()
        m_objTable = New Sys_BirdCurve()
    End Sub

    Public Sub CreateBirdCurveSetPoint()
        m_objTable = New Sys_BirdCurveNew()
    End Sub

    Private Sub CreateTemperatureCurveSetPoint()
        m_objTable = New Sys_TemperatureCurve()
    End Sub

    ''' <summary>
    ''' The version is set through the initializer after construction.
    ''' </summary>
    Private Sub CreateAnalogOutputSetPoint()
        m_objTable = New Sys_AnalogOutput() With {.MemoryVersion = m_intMemoryVersion}
    End Sub

    ''' <summary>
    ''' The "SoftMin" key builds a min/max-level set point, and "ByWeight" below builds the
    ''' by-weight version of it.
    ''' </summary>
    Private Sub CreateSoftMinSetPoint()
        m_objTable = New Sys_SoftMinMaxLevel()
    End Sub

    Private Sub CreateByWeightSetPoint()
        m_objTable = New Sys_ByWeightMinMaxLevel()
    End Sub

    Private Sub CreateNippleFlushSetPoint()
        m_objTable = New Sys_NippleFlushing()
    End Sub

    Private Sub CreateLevelsOfVentilationSetPoint()
        m_objTable = New Sys_VentilationLevels()
    End Sub

    Private Sub CreateCoolingSetPoint()
        m_objTable = New Sys_CoolPad()
    End Sub

    ''' <summary>
    ''' Versions 0–3 get Sys_WaterAndFeed for every type. From version 4, only the four breeder
    ''' types split by version, with 23 or higher giving the new breeder class. Example:
    ''' Platinum_Breeders at version 22 gets Sys_WaterAndFeed_Breeder, and at version 23 gets
    ''' Sys_WaterAndFeed_BreederNew.
    ''' </summary>
    Private Sub CreateWaterAndFeedSetPoint()
        Select Case m_intMemoryVersion
            Case 0 To 3
                m_objTable = New Sys_WaterAndFeed()
            Case Else
                Select Case m_enumPaltinumType
                    Case ControllerType.Platinum_Breeders, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_Pro_Breeders_STD, ControllerType.Platinum_Pro_Breeders
                        If m_intMemoryVersion >= 23 Then
                            m_objTable = New Sys_WaterAndFeed_BreederNew()
                        Else
                            m_objTable = New Sys_WaterAndFeed_Breeder()
                        End If
                    Case Else
                        m_objTable = New Sys_WaterAndFeed()
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Does not check the controller type. Any type asking for "WaterAndFeedBre" gets a breeder
    ''' class, split by version at the same threshold of 23 used above.
    ''' </summary>
    Private Sub CreateWaterAndFeedBreederSetPoint()
        If m_intMemoryVersion >= 23 Then
            m_objTable = New Sys_WaterAndFeed_BreederNew()
        Else
            m_objTable = New Sys_WaterAndFeed_Breeder()
        End If
    End Sub

    ''' <summary>
    ''' Decides only by AdvanceFeed. Unlike FeedScaleProgram, the memory version is not checked
    ''' here.
    ''' </summary>
    Private Sub CreateFeedScaleProgramSetPoint()
        If m_Setting.AdvanceFeed Then
            m_objTable = New Sys_FeedMixingFilling()
        Else
            m_objTable = New Sys_FeedScale()
        End If
    End Sub

    Private Sub CreateAlarmSetPoint()
        m_objTable = New Ralsator.Sys_Alarm_Setting()
    End Sub

    Private Sub CreateNestSetPoint()
        m_objTable = New Sys_Nest()
    End Sub

    ''' <summary>
    ''' Builds the broiler bird-scale set point for any controller type. The caller chooses between
    ''' broiler and breeder through the key name.
    ''' </summary>
    Public Sub CreateBirdScaleSetBroiler()
        m_objTable = New Sys_BirdScaleSetting_Broiler()
    End Sub

    Public Sub CreateBirdScaleSetBreeder()
        m_objTable = New Sys_BirdScaleSetting_Breeder()
    End Sub

    ''' <summary>
    ''' Breeder and layer types get Sys_BirdWeight_Breeder. All other types get Sys_BirdCurveNew,
    ''' the same class the "BirdCurve" set-point key builds.
    ''' </summary>
    Public Sub CreateBirdWeight()
        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_Breeders, ControllerType.Platinum_Layers, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_Pro_Breeders_STD, ControllerType.Platinum_Pro_Layers, ControllerType.Platinum_Pro_Breeders, ControllerType.Platinum_Layers_STD, ControllerType.Platinum_Pro_Layers_STD
                m_objTable = New Sys_BirdWeight_Breeder()
            Case Else
                m_objTable = New Sys_BirdCurveNew()
        End Select
    End Sub

    Private Sub CreateFeederDrinkerSetPoint()
        m_objTable = New Sys_FeedersAndDrinkers()
    End Sub

    ''' <summary>
    ''' Versions 0–15 and 16–17 choose by layer type, with Platinum_Layers and Platinum_Pro_Layers
    ''' getting layer variants. From 18, the controller type is not considered.
    ''' </summary>
    Private Sub CreateVentAndCurtainsLevelsSetPoint()
        Select Case m_intMemoryVersion
            Case 0 To 15
                Select Case m_enumPaltinumType
                    Case ControllerType.Platinum_Broiler
                        m_objTable = New Sys_VentAndCurtainLevels()
                    Case ControllerType.Platinum_Layers, ControllerType.Platinum_Pro_Layers
                        m_objTable = New Sys_VentAndCurtainLevelsLayer()
                    Case Else
                        m_objTable = New Sys_VentAndCurtainLevels()
                End Select
            Case 16, 17
                Select Case m_enumPaltinumType
                    Case ControllerType.Platinum_Layers, ControllerType.Platinum_Pro_Layers
                        m_objTable = New Sys_VentAndCurtainLevelsLayerNew()
                    Case Else
                        m_objTable = New Sys_VentAndCurtainLevelsNew()
                End Select
            ' Only versions 18 and 23 get TableVer5. Versions 19–22, 24 and above, and any
            ' negative version fall into Case Else and get TableVer7. Example: version 20 gives
            ' Sys_VentAndCurtainLevelsTableVer7.
            Case 18, 23
                m_objTable = New Sys_VentAndCurtainLevelsTableVer5()
            Case Else
                m_objTable = New Sys_VentAndCurtainLevelsTableVer7()
        End Select
    End Sub

    Private Sub CreateCurtainSetupSetPoint()
        m_objTable = New Sys_CurtainCalibration()
    End Sub

    ''' <summary>
    ''' Uses the same four-type STD list as CreateStaticPressure. For example, Platinum_Layers_STD
    ''' gets Sys_Foggers.
    ''' </summary>
    Private Sub CreateFoggerSetPoint()
        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_Broiler_STD, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_Pro_STD, ControllerType.Platinum_Pro_Breeders_STD
                m_objTable = New Sys_STDFoggers()
            Case Else
                m_objTable = New Sys_Foggers()
        End Select
    End Sub

    ''' <summary>
    ''' The two hatchery types leave m_objTable as Nothing, so "[SET POINT]-&gt;Light" returns
    ''' Nothing for them. Every other type gets Sys_Light.
    ''' </summary>
    Private Sub CreateLightSetPoint()
        If Not (m_enumPaltinumType = ControllerType.Platinum_Hatchery) And Not (m_enumPaltinumType = ControllerType.Platinum_Pro_Hatchery) Then
            m_objTable = New Sys_Light()
        End If
    End Sub

    ''' <summary>
    ''' Versions 0–3 get the Ralsator set-point class. All other versions get Sys_NewFeedInventory.
    ''' </summary>
    Private Sub CreateFeedInventorySetPoint()
        Select Case m_intMemoryVersion
            Case 0 To 3
                m_objTable = New Ralsator.Sys_FeedInventory()
            Case Else
                m_objTable = New Sys_NewFeedInventory()
        End Select
    End Sub

    ''' <summary>
    ''' Uses a five-type STD list that includes Platinum_Pro_Layers_STD, which
    ''' CreateHumidityTreatment does not. That type therefore gets Sys_Humidity_STD here but
    ''' HumidityTreatment on the control menu.
    ''' </summary>
    Private Sub CreateHumidityTreatmentSetPoint()
        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_Broiler_STD, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_Pro_STD, ControllerType.Platinum_Pro_Breeders_STD, ControllerType.Platinum_Pro_Layers_STD
                m_objTable = New Sys_Humidity_STD
            Case Else
                m_objTable = New Sys_Humidity()
        End Select
    End Sub

    Private Sub CreateNaturalProgramSetPoint()
        m_objTable = New Sys_NaturalProgram()
    End Sub

    Private Sub CreateMinimumTempTimerSettingSetPoint()
        m_objTable = New Sys_TempAndTimerSetting()
    End Sub

    ''' <summary>
    ''' The "MinimumVentTimer" key builds a class from Controller_406_Tables for every controller
    ''' type, unlike CreateMinimumVentTimer, which creates a table only for STD types.
    ''' </summary>
    Private Sub CreateMinimumVentAndRampingTimerSetPoint()
        m_objTable = New Controller_406_Tables.Sys_MinimumVentAndRampingTimer()
    End Sub

    Private Sub CreateWaterOnDemand()
        m_objTable = New Sys_WaterOnDemand()
    End Sub

    Private Sub CreateEggRoomSetPoint()
        m_objTable = New Sys_EggRoomSetPoint()
    End Sub

    ''' <summary>
    ''' Uses the same nine-type STD list as CreateAmmonia, but both branches receive the memory
    ''' version through the initializer.
    ''' </summary>
    Private Sub CreateAmmoniaSetPoint()
        Select Case m_enumPaltinumType
            Case ControllerType.Platinum_Broiler_STD, ControllerType.Platinum_Breeders_STD, ControllerType.Platinum_AC2000_Plus, ControllerType.Platinum_Pro_STD, ControllerType.Platinum_Pro_Breeders_STD, ControllerType.Platinum_Legend_STD, ControllerType.Platinum_Layers_STD, ControllerType.Platinum_Pro_Layers_STD, ControllerType.Platinum_Pro_Legend_STD
                m_objTable = New Sys_Ammonia_STD() With {.MemoryVersion = m_intMemoryVersion}
            Case Else
                m_objTable = New Sys_Ammonia_Pre() With {.MemoryVersion = m_intMemoryVersion}
        End Select
    End Sub


End Class
