' Copies the latest sensor readings from m_objMain_Screen into the main-screen parameter list for
' this controller number. Each reading goes to the parameter manager under a
' MainScreenParametersKeys entry. Temperature and egg-counter keys are found by counting up from a
' first key. Ammonia, feed-area and CO2 readings that come back empty are stored as "- - -". Which
' egg-counter, ammonia and feed-area readings are taken depends on the tables' memory version and
' the controller type. Silo readings are also written into the tables' FeedInventory array.
Imports DalnoMex
Partial Public Class cControl_PlatinumPro
    Inherits BasePlatinumController


    ''' <summary>
    ''' Maps sensor numbers (starting at 1) to consecutive parameter keys, then pushes each sensor's
    ''' reading to the key it maps to.
    ''' </summary>
    Private Sub UpdateTemperatureSensorsValue()
        Dim dicSensors As Dictionary(Of Integer, MainScreenParametersKeys)
        dicSensors = New Dictionary(Of Integer, MainScreenParametersKeys)

        Dim i As Integer
        Dim i_SensorMainScreenKey As MainScreenParametersKeys
        i = 1
        ' The loop below needs the temperature keys to be consecutive enum values: with max_Ti =
        ' 3, sensors 1, 2 and 3 map to T_1_Sensor, T_1_Sensor+1 and T_1_Sensor+2. A maximum of 0
        ' maps nothing and no temperature is updated.
        Dim max_Ti = m_objDevicesGroupsManager.MaxDevicesInGroup("Temperature")
        For i_SensorMainScreenKey = MainScreenParametersKeys.T_1_Sensor To MainScreenParametersKeys.T_1_Sensor + max_Ti - 1
            dicSensors.Add(i, i_SensorMainScreenKey)
            i += 1
        Next
        ' The same variable i is reused as the key, so each reading comes from "Temperature"
        ' sensor i and goes to that sensor's key.
        For Each i In dicSensors.Keys
            m_objMainScreenParametersManager.UpdateItemValueByKey(dicSensors(i), m_objMain_Screen.DeviceValue("Temperature", i), m_intControllerNumber)
        Next


        ' Memory versions 038 and 039 give egg counters only to the two Layers types, and every
        ' type gets ammonia.
        Select Case (m_objTablesConfigurator.MemoryVersion = Memory_Version.Broiler_864_038_SetpointsMinimum) Or (m_objTablesConfigurator.MemoryVersion = Memory_Version.Broiler_864_039_NoCo2InBroilers)
            Case True
                Select Case m_enumControllerType
                    Case ControllerType.PlatinumPro_Layers_30H, ControllerType.PlatinumPro_Layers
                        Dim dicEC As Dictionary(Of Integer, MainScreenParametersKeys)
                        dicEC = New Dictionary(Of Integer, MainScreenParametersKeys)

                        i = 1
                        Dim intECMaxValue = m_objDevicesGroupsManager.MaxDevicesInGroup("EggCounter")

                        ' Egg-counter keys are counted up from EC_Sensor in the same way as the
                        ' temperature keys, one for each device in the "EggCounter" group.
                        For i_SensorMainScreenKey = MainScreenParametersKeys.EC_Sensor To MainScreenParametersKeys.EC_Sensor + intECMaxValue - 1
                            dicEC.Add(i, i_SensorMainScreenKey)
                            i += 1
                        Next
                        For Each i In dicEC.Keys
                            m_objMainScreenParametersManager.UpdateItemValueByKey(dicEC(i), m_objMain_Screen.DeviceValue("EggCounter", i), m_intControllerNumber)
                        Next

                        Utilities.DisposeObject(dicEC)

                        i = 1
                        AmoniaLevel = m_objMain_Screen.DeviceValue("Ammonia", i)
                        ' An empty reading is stored as the "- - -" placeholder, so the value is
                        ' never left blank.
                        If AmoniaLevel = "" Then
                            AmoniaLevel = "- - -"
                        End If
                    Case Else
                        i = 1
                        AmoniaLevel = m_objMain_Screen.DeviceValue("Ammonia", i)
                        If AmoniaLevel = "" Then
                            AmoniaLevel = "- - -"
                        End If
                End Select


            Case Else
                ' Memory versions 040 and 041 keep egg counters for Layers only, and add a
                ' feed-area reading for Pig and Turkey.
                Select Case (m_objTablesConfigurator.MemoryVersion = Memory_Version.Broiler_864_040_AmoniaOnTempSensor_P3) _
                    Or (m_objTablesConfigurator.MemoryVersion = Memory_Version.Broiler_864_041_FeedAreaOnTempSensor_P3)
                    Case True
                        Select Case m_enumControllerType
                            Case ControllerType.PlatinumPro_Layers_30H, ControllerType.PlatinumPro_Layers
                                Dim dicEC As Dictionary(Of Integer, MainScreenParametersKeys)
                                dicEC = New Dictionary(Of Integer, MainScreenParametersKeys)

                                i = 1
                                Dim intECMaxValue = m_objDevicesGroupsManager.MaxDevicesInGroup("EggCounter")

                                For i_SensorMainScreenKey = MainScreenParametersKeys.EC_Sensor To MainScreenParametersKeys.EC_Sensor + intECMaxValue - 1
                                    dicEC.Add(i, i_SensorMainScreenKey)
                                    i += 1
                                Next
                                For Each i In dicEC.Keys
                                    m_objMainScreenParametersManager.UpdateItemValueByKey(dicEC(i), m_objMain_Screen.DeviceValue("EggCounter", i), m_intControllerNumber)
                                Next

                                Utilities.DisposeObject(dicEC)

                                i = 1
                                AmoniaLevel = m_objMain_Screen.DeviceValue("Ammonia", i)
                                If AmoniaLevel = "" Then
                                    AmoniaLevel = "- - -"
                                End If
                            ' Pig and Turkey get no egg-counter update on these memory versions,
                            ' only feed area and ammonia.
                            Case ControllerType.PlatinumPro_Pig, ControllerType.PlatinumPro_Turkey
                                i = 1
                                FeedAreaSensor = m_objMain_Screen.DeviceValue("FeedArea", i)
                                If FeedAreaSensor = "" Then
                                    FeedAreaSensor = "- - -"
                                End If
                                i = 1
                                AmoniaLevel = m_objMain_Screen.DeviceValue("Ammonia", i)
                                If AmoniaLevel = "" Then
                                    AmoniaLevel = "- - -"
                                End If
                            Case Else
                                i = 1
                                AmoniaLevel = m_objMain_Screen.DeviceValue("Ammonia", i)
                                If AmoniaLevel = "" Then
                                    AmoniaLevel = "- - -"
                                End If
                        End Select

                    ' Every other memory version gives egg counters to Pig, both Layers types and
                    ' Turkey.
                    Case Else
                        Select Case m_enumControllerType
                            Case ControllerType.PlatinumPro_Pig, ControllerType.PlatinumPro_Layers_30H, ControllerType.PlatinumPro_Layers, ControllerType.PlatinumPro_Turkey
                                Dim dicEC As Dictionary(Of Integer, MainScreenParametersKeys)
                                dicEC = New Dictionary(Of Integer, MainScreenParametersKeys)

                                i = 1
                                Dim intECMaxValue = m_objDevicesGroupsManager.MaxDevicesInGroup("EggCounter")

                                For i_SensorMainScreenKey = MainScreenParametersKeys.EC_Sensor To MainScreenParametersKeys.EC_Sensor + intECMaxValue - 1
                                    dicEC.Add(i, i_SensorMainScreenKey)
                                    i += 1
                                Next
                                For Each i In dicEC.Keys
                                    m_objMainScreenParametersManager.UpdateItemValueByKey(dicEC(i), m_objMain_Screen.DeviceValue("EggCounter", i), m_intControllerNumber)
                                Next

                                Utilities.DisposeObject(dicEC)

                                i = 1
                                AmoniaLevel = m_objMain_Screen.DeviceValue("Ammonia", i)
                                If AmoniaLevel = "" Then
                                    AmoniaLevel = "- - -"
                                End If
                                ' Of the four types in this case, only Turkey and Pig also read
                                ' the first "FeedArea" sensor.
                                If m_enumControllerType = ControllerType.PlatinumPro_Turkey Or m_enumControllerType = ControllerType.PlatinumPro_Pig Then
                                    i = 1
                                    FeedAreaSensor = m_objMain_Screen.DeviceValue("FeedArea", i)
                                    If FeedAreaSensor = "" Then
                                        FeedAreaSensor = "- - -"
                                    End If
                                End If
                            Case Else
                                i = 1
                                AmoniaLevel = m_objMain_Screen.DeviceValue("Ammonia", i)
                                If AmoniaLevel = "" Then
                                    AmoniaLevel = "- - -"
                                End If
                        End Select
                End Select
        End Select

        Utilities.DisposeObject(dicSensors)
    End Sub
    ''' <summary>
    ''' Builds combined "treatment / reading" texts for humidity and CO2, and passes the two flush
    ''' states through unchanged.
    ''' </summary>
    Protected Sub UpdateHumidityCO2AndFlushValues()
        Dim _intSensorIndex As Int32


        _intSensorIndex = 1
        _intSensorIndex = 1

        Hum_Avg = m_objMain_Screen.Humidity_avg
        Hum_Treatment = m_objMain_Screen.HumidityTreatment

        ' Treatment comes first, then the average. For example, a treatment of 60 and an average
        ' of 55 give "60 / 55".
        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Humidity_Treatment_vs_Avr, Hum_Treatment & " / " & Hum_Avg, m_intControllerNumber)

        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CoolPad_Flush_Status, m_objMain_Screen.CoolPadFlush, m_intControllerNumber)

        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Nipple_Flush_Status, m_objMain_Screen.NippleFlush, m_intControllerNumber)

        _intSensorIndex = 1
        ' Only the first CO2 sensor is shown.
        CO2Level = m_objMain_Screen.DeviceValue("CO2", _intSensorIndex)
        If CO2Level = "" Then
            CO2Level = "- - -"
        End If

        CO2_Treatment = m_objMain_Screen.CO2Treatment
        ' When that sensor reads empty, a treatment of 2000 is shown as "2000 / - - -".
        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.CO2_Treatment_Level_Sensor, CO2_Treatment & " / " & CO2Level, m_intControllerNumber)

    End Sub
    ''' <summary>
    ''' Maps feeder numbers to silo keys, then for each feeder stores the silo reading in
    ''' FeedInventory and shows it on the main screen.
    ''' </summary>
    Private Sub UpdateFeedersValue()
        Dim dicDevices As Dictionary(Of Integer, MainScreenParametersKeys)
        dicDevices = New Dictionary(Of Integer, MainScreenParametersKeys)
        Dim intIndex As Integer
        intIndex = 1
        Dim _strSiloValue As String
        ' The value from MaxDevicesInGroup is converted to Short, and it also sets how many silos
        ' are read below.
        Dim _bytNumOfFeederPerCont As Short = m_objDevicesGroupsManager.MaxDevicesInGroup("Silo")

        ' With AdvanceFeed, feeders 1 to 8 have keys. The lookup in the last loop needs the "Silo"
        ' maximum to be 8 or less, because feeders above 8 have no key.
        If m_objTablesConfigurator.AdvanceFeed = True Then
            For i_SiloMainScreenKey = MainScreenParametersKeys.Silo_Sensor_1 To MainScreenParametersKeys.Silo_Sensor_8
                dicDevices.Add(intIndex, i_SiloMainScreenKey)
                intIndex += 1
            Next
        Else
            For i_SiloMainScreenKey = MainScreenParametersKeys.Silo_Sensor_1 To MainScreenParametersKeys.Silo_Sensor_4
                dicDevices.Add(intIndex, i_SiloMainScreenKey)
                intIndex += 1
            Next
            ' Without AdvanceFeed only four silo keys exist, so the feeder count is capped at 4.
            ' For example, a group maximum of 6 reads silos 1 to 4.
            If _bytNumOfFeederPerCont > 4 Then
                _bytNumOfFeederPerCont = 4
            End If
        End If

        ' The inventory is seeded with one zero per feeder only when it is empty, so the indexed
        ' writes below start from an array of that length.
        If m_objTablesConfigurator.FeedInventory.Length = 0 Then
            For i As Byte = 1 To _bytNumOfFeederPerCont
                ' Each pass appends one 0.0F, so four feeders give {0, 0, 0, 0}. The array is only
                ' seeded when it is empty, so a non-empty array must already hold one element per
                ' feeder for the writes below.
                m_objTablesConfigurator.FeedInventory = CType(m_objTablesConfigurator.FeedInventory, Single()).Concat({0.0F}).ToArray
            Next
        End If

        For _bytFeederNum As Byte = 1 To _bytNumOfFeederPerCont
            ' FeedInventory is zero-based while feeders are numbered from 1, so feeder 1 goes to
            ' element 0. The raw silo value is stored here, before the display substitution.
            m_objTablesConfigurator.FeedInventory(_bytFeederNum - 1) = m_objMain_Screen.SiloValue(_bytFeederNum)
            _strSiloValue = m_objMain_Screen.SiloValue(_bytFeederNum)
            ' A silo reading of "-1" is shown as "----". Only the displayed text changes, not the
            ' stored inventory.
            If _strSiloValue = "-1" Then _strSiloValue = "----"
            m_objMainScreenParametersManager.UpdateItemValueByKey(dicDevices(_bytFeederNum), _strSiloValue, m_intControllerNumber)

        Next
        Utilities.DisposeObject(dicDevices)
    End Sub
End Class
