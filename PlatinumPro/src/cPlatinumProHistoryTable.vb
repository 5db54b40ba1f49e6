' Produces the ordered list of history column names for a controller whose layout varies, and
' collects that controller's configuration objects. The HistoryViewItems setter throws away its
' argument and picks one of seven fixed name arrays, using m_intMemoryVersion and the largest
' Temperature input group reported by m_objDevicesGroupsManager. DevicesGroupsManager and
' MemoryVersion must therefore be set before HistoryViewItems is assigned. Assigning Configurator
' stores the manager and then asks it for the program, IO-map and hardware configurations in that
' order, logging each failure separately. InitializeTable runs the base initialization before
' GetCommandSize, while the overrides for received records and language columns do nothing.
Imports DalnoMex
Imports System.Threading, SolnoLio, ControllerConfiguration
Imports SolnoLio.Controller_Tables_Bytes_Size

''' <summary>
''' History table whose column list is not fixed. HistoryViewItems builds the list from the
''' memory version and the largest analog "Temperature" group.
''' </summary>
Public Class cPlatinumProHistoryTable : Inherits cHistoryTable

#Region "Class Members"

    ''' <summary>
    ''' Source of the sensor count. The HistoryViewItems setter calls MaxDevicesInGroup on it with
    ''' "Temperature" and TypeOfIO.Input on every assignment, and no other member in this class
    ''' reads it.
    ''' </summary>
    Protected m_objDevicesGroupsManager As DevicesGroupsManager.cDevicesGroupsManager
    ''' <summary>
    ''' Manager given through Configurator. The setter stores it here first because the three
    ''' configuration lookups call GetConfiguration on this field, not on the incoming value.
    ''' </summary>
    Protected m_objConfigurator As clsControllerConfiguratorManager
    ''' <summary>
    ''' Filled from GetConfiguration with ProgramConfiguration whenever Configurator is set. If that
    ''' lookup throws, it keeps the object it held before.
    ''' </summary>
    Protected m_objProgramSetup As cProgramConfigData
    ''' <summary>
    ''' Filled from GetConfiguration with IOMapping whenever Configurator is set. If that lookup
    ''' throws, it keeps its earlier object, just as the program and hardware fields do.
    ''' </summary>
    Protected m_objIOMap As IOMap
    ''' <summary>
    ''' Filled from GetConfiguration with HardwareConfiguration, the last of the three lookups made
    ''' when Configurator is set.
    ''' </summary>
    Protected m_objHardwareSetup As CardsConfigData
    ''' <summary>
    ''' Current column names in column order. Within this class only the HistoryViewItems setter
    ''' replaces it, each time with a fresh copy, and the getter hands out this same instance.
    ''' </summary>
    Protected m_listStrHistoryViewItems As List(Of String)
    ''' <summary>
    ''' Selects the layout group in the HistoryViewItems setter: 1 to 10, 11 to 17, or anything
    ''' else. Because Short is signed, negative values also fall into the last group with 0.
    ''' Changing it alone does not change the column list.
    ''' </summary>
    Protected m_intMemoryVersion As Short
#End Region

#Region "Class Properties"

    ''' <summary>
    ''' The getter returns the stored list itself, so a caller that edits it changes this
    ''' table's columns.
    ''' </summary>
    Public Overloads Property HistoryViewItems() As List(Of String)
        Get
            ' No copy is made. Before the first HistoryViewItems assignment, the field holds
            ' whatever it was last given, which is Nothing unless something set it.
            Return m_listStrHistoryViewItems
        End Get
        Set(value As List(Of String))
            ' The value assigned to HistoryViewItems is never used. Every assignment, even
            ' Nothing, rebuilds the list from m_intMemoryVersion and this sensor count, so
            ' assign again after either of them changes.
            Dim device_count_sensor As Byte
            ' This is read before the version is checked. DevicesGroupsManager must therefore
            ' be set before any assignment, even for versions 1 to 10, which ignore the count;
            ' on Nothing this call throws.
            device_count_sensor = m_objDevicesGroupsManager.MaxDevicesInGroup("Temperature", TypeOfIO.Input)

            ' There are three groups of layouts. Versions 1 to 10 get a fixed list. Versions
            ' 11 to 17 get 6, 18 or 36 sensors plus WOD. Every other version, including 0 and
            ' anything above 17, gets the same as 11 to 17 with AMMONIA appended.
            Select Case m_intMemoryVersion
                ' This list has 18 temperature sensors whatever the sensor count, and no WOD
                ' or AMMONIA. The count is 6 header and house names + 54 sensor names + 21
                ' others = 81 names.
                Case 1 To 10
                    ' value is the setter's own ByVal parameter, so replacing it here does not
                    ' touch the caller's variable, and the array order becomes the column order.
                    ' In all seven lists the CO2 names run MIN, MAX, AVG, unlike the MIN, AVG, MAX
                    ' order of every other group, so code that maps columns by position must
                    ' follow that order.
                    value = New List(Of String)(New String() {"GROWTH_DAY", "HISTORY_TIME", "TARGET_TEMP", "HOUSE_TEMP_MIN", "HOUSE_TEMP_AVG",
                                                "HOUSE_TEMP_MAX", "TEMP_1_MIN", "TEMP_1_AVG", "TEMP_1_MAX", "TEMP_2_MIN",
                                                "TEMP_2_AVG", "TEMP_2_MAX", "TEMP_3_MIN", "TEMP_3_AVG", "TEMP_3_MAX",
                                                "TEMP_4_MIN", "TEMP_4_AVG", "TEMP_4_MAX", "TEMP_5_MIN", "TEMP_5_AVG",
                                                "TEMP_5_MAX", "TEMP_6_MIN", "TEMP_6_AVG", "TEMP_6_MAX", "TEMP_7_MIN",
                                                "TEMP_7_AVG", "TEMP_7_MAX", "TEMP_8_MIN", "TEMP_8_AVG", "TEMP_8_MAX",
                                                "TEMP_9_MIN", "TEMP_9_AVG", "TEMP_9_MAX", "TEMP_10_MIN", "TEMP_10_AVG",
                                                "TEMP_10_MAX", "TEMP_11_MIN", "TEMP_11_AVG", "TEMP_11_MAX", "TEMP_12_MIN",
                                                "TEMP_12_AVG", "TEMP_12_MAX", "TEMP_13_MIN", "TEMP_13_AVG", "TEMP_13_MAX",
                                                "TEMP_14_MIN", "TEMP_14_AVG", "TEMP_14_MAX", "TEMP_15_MIN", "TEMP_15_AVG",
                                                "TEMP_15_MAX", "TEMP_16_MIN", "TEMP_16_AVG", "TEMP_16_MAX", "TEMP_17_MIN",
                                                "TEMP_17_AVG", "TEMP_17_MAX", "TEMP_18_MIN", "TEMP_18_AVG", "TEMP_18_MAX",
                                                "ATTIC_MIN", "ATTIC_AVG", "ATTIC_MAX", "OUTSIDE_MIN", "OUTSIDE_AVG",
                                                "OUTSIDE_MAX", "HUMIDITY_IN_1_MIN", "HUMIDITY_IN_1_AVG", "HUMIDITY_IN_1_MAX",
                                                "HUMIDITY_IN_2_MIN", "HUMIDITY_IN_2_AVG", "HUMIDITY_IN_2_MAX",
                                                "HUMIDITY_OUT_MIN", "HUMIDITY_OUT_AVG", "HUMIDITY_OUT_MAX", "CO2_MIN", "CO2_MAX",
                                                "CO2_AVG", "WATER_CON", "FEED_CON", "LEVEL"})
                ' Example: version 12 with a largest Temperature group of 18 gives the 84-name
                ' list, while the same version with a count of 6 gives 48 names.
                Case 11 To 17
                    ' Only the exact counts 6 and 18 get their own layout. Any other count,
                    ' such as 0 or 12, falls through to the 36-sensor list.
                    Select Case device_count_sensor
                        ' The count is held in a Byte and compared exactly, so this branch is
                        ' taken only when MaxDevicesInGroup reports precisely 6 sensors.
                        Case 6
                            ' This list has 6 header and house names + 18 sensor names + 24
                            ' others including WOD = 48 names.
                            value = New List(Of String)(New String() {"GROWTH_DAY", "HISTORY_TIME", "TARGET_TEMP", "HOUSE_TEMP_MIN", "HOUSE_TEMP_AVG",
                                                        "HOUSE_TEMP_MAX", "TEMP_1_MIN", "TEMP_1_AVG", "TEMP_1_MAX", "TEMP_2_MIN",
                                                        "TEMP_2_AVG", "TEMP_2_MAX", "TEMP_3_MIN", "TEMP_3_AVG", "TEMP_3_MAX",
                                                        "TEMP_4_MIN", "TEMP_4_AVG", "TEMP_4_MAX", "TEMP_5_MIN", "TEMP_5_AVG",
                                                        "TEMP_5_MAX", "TEMP_6_MIN", "TEMP_6_AVG", "TEMP_6_MAX",
                                                        "ATTIC_MIN", "ATTIC_AVG", "ATTIC_MAX", "OUTSIDE_MIN", "OUTSIDE_AVG",
                                                        "OUTSIDE_MAX", "HUMIDITY_IN_1_MIN", "HUMIDITY_IN_1_AVG", "HUMIDITY_IN_1_MAX",
                                                        "HUMIDITY_IN_2_MIN", "HUMIDITY_IN_2_AVG", "HUMIDITY_IN_2_MAX",
                                                        "HUMIDITY_OUT_MIN", "HUMIDITY_OUT_AVG", "HUMIDITY_OUT_MAX", "CO2_MIN", "CO2_MAX",
                                                        "CO2_AVG", "WATER_CON", "FEED_CON", "LEVEL", "WOD_MIN", "WOD_AVG", "WOD_MAX"})
                        ' Sensor names here stop at TEMP_18, matching the count that selects this
                        ' branch, and WOD follows LEVEL as the last three columns.
                        Case 18
                            ' This is the 1 to 10 list with WOD_MIN, WOD_AVG and WOD_MAX
                            ' appended, giving 84 names.
                            value = New List(Of String)(New String() {"GROWTH_DAY", "HISTORY_TIME", "TARGET_TEMP", "HOUSE_TEMP_MIN", "HOUSE_TEMP_AVG",
                                                        "HOUSE_TEMP_MAX", "TEMP_1_MIN", "TEMP_1_AVG", "TEMP_1_MAX", "TEMP_2_MIN",
                                                        "TEMP_2_AVG", "TEMP_2_MAX", "TEMP_3_MIN", "TEMP_3_AVG", "TEMP_3_MAX",
                                                        "TEMP_4_MIN", "TEMP_4_AVG", "TEMP_4_MAX", "TEMP_5_MIN", "TEMP_5_AVG",
                                                        "TEMP_5_MAX", "TEMP_6_MIN", "TEMP_6_AVG", "TEMP_6_MAX", "TEMP_7_MIN",
                                                        "TEMP_7_AVG", "TEMP_7_MAX", "TEMP_8_MIN", "TEMP_8_AVG", "TEMP_8_MAX",
                                                        "TEMP_9_MIN", "TEMP_9_AVG", "TEMP_9_MAX", "TEMP_10_MIN", "TEMP_10_AVG",
                                                        "TEMP_10_MAX", "TEMP_11_MIN", "TEMP_11_AVG", "TEMP_11_MAX", "TEMP_12_MIN",
                                                        "TEMP_12_AVG", "TEMP_12_MAX", "TEMP_13_MIN", "TEMP_13_AVG", "TEMP_13_MAX",
                                                        "TEMP_14_MIN", "TEMP_14_AVG", "TEMP_14_MAX", "TEMP_15_MIN", "TEMP_15_AVG",
                                                        "TEMP_15_MAX", "TEMP_16_MIN", "TEMP_16_AVG", "TEMP_16_MAX", "TEMP_17_MIN",
                                                        "TEMP_17_AVG", "TEMP_17_MAX", "TEMP_18_MIN", "TEMP_18_AVG", "TEMP_18_MAX",
                                                        "ATTIC_MIN", "ATTIC_AVG", "ATTIC_MAX", "OUTSIDE_MIN", "OUTSIDE_AVG",
                                                        "OUTSIDE_MAX", "HUMIDITY_IN_1_MIN", "HUMIDITY_IN_1_AVG", "HUMIDITY_IN_1_MAX",
                                                        "HUMIDITY_IN_2_MIN", "HUMIDITY_IN_2_AVG", "HUMIDITY_IN_2_MAX",
                                                        "HUMIDITY_OUT_MIN", "HUMIDITY_OUT_AVG", "HUMIDITY_OUT_MAX", "CO2_MIN", "CO2_MAX",
                                                        "CO2_AVG", "WATER_CON", "FEED_CON", "LEVEL", "WOD_MIN", "WOD_AVG", "WOD_MAX"})
                        ' Example: version 15 with a reported count of 12 lands here and gets
                        ' TEMP_1 through TEMP_36, so the list holds columns for sensors beyond
                        ' those the manager reported.
                        Case Else
                            ' This list has 36 sensors: 6 + 108 sensor names + 24 others = 138
                            ' names.
                            value = New List(Of String)(New String() {"GROWTH_DAY", "HISTORY_TIME", "TARGET_TEMP", "HOUSE_TEMP_MIN", "HOUSE_TEMP_AVG",
                                                        "HOUSE_TEMP_MAX", "TEMP_1_MIN", "TEMP_1_AVG", "TEMP_1_MAX", "TEMP_2_MIN",
                                                        "TEMP_2_AVG", "TEMP_2_MAX", "TEMP_3_MIN", "TEMP_3_AVG", "TEMP_3_MAX",
                                                        "TEMP_4_MIN", "TEMP_4_AVG", "TEMP_4_MAX", "TEMP_5_MIN", "TEMP_5_AVG",
                                                        "TEMP_5_MAX", "TEMP_6_MIN", "TEMP_6_AVG", "TEMP_6_MAX", "TEMP_7_MIN",
                                                        "TEMP_7_AVG", "TEMP_7_MAX", "TEMP_8_MIN", "TEMP_8_AVG", "TEMP_8_MAX",
                                                        "TEMP_9_MIN", "TEMP_9_AVG", "TEMP_9_MAX", "TEMP_10_MIN", "TEMP_10_AVG",
                                                        "TEMP_10_MAX", "TEMP_11_MIN", "TEMP_11_AVG", "TEMP_11_MAX", "TEMP_12_MIN",
                                                        "TEMP_12_AVG", "TEMP_12_MAX", "TEMP_13_MIN", "TEMP_13_AVG", "TEMP_13_MAX",
                                                        "TEMP_14_MIN", "TEMP_14_AVG", "TEMP_14_MAX", "TEMP_15_MIN", "TEMP_15_AVG",
                                                        "TEMP_15_MAX", "TEMP_16_MIN", "TEMP_16_AVG", "TEMP_16_MAX", "TEMP_17_MIN",
                                                        "TEMP_17_AVG", "TEMP_17_MAX", "TEMP_18_MIN", "TEMP_18_AVG", "TEMP_18_MAX",
                                                        "TEMP_19_MIN", "TEMP_19_AVG", "TEMP_19_MAX", "TEMP_20_MIN", "TEMP_20_AVG",
                                                        "TEMP_20_MAX", "TEMP_21_MIN", "TEMP_21_AVG", "TEMP_21_MAX", "TEMP_22_MIN",
                                                        "TEMP_22_AVG", "TEMP_22_MAX", "TEMP_23_MIN", "TEMP_23_AVG", "TEMP_23_MAX",
                                                        "TEMP_24_MIN", "TEMP_24_AVG", "TEMP_24_MAX", "TEMP_25_MIN", "TEMP_25_AVG",
                                                        "TEMP_25_MAX", "TEMP_26_MIN", "TEMP_26_AVG", "TEMP_26_MAX", "TEMP_27_MIN",
                                                        "TEMP_27_AVG", "TEMP_27_MAX", "TEMP_28_MIN", "TEMP_28_AVG", "TEMP_28_MAX",
                                                        "TEMP_29_MIN", "TEMP_29_AVG", "TEMP_29_MAX", "TEMP_30_MIN", "TEMP_30_AVG",
                                                        "TEMP_30_MAX", "TEMP_31_MIN", "TEMP_31_AVG", "TEMP_31_MAX", "TEMP_32_MIN",
                                                        "TEMP_32_AVG", "TEMP_32_MAX", "TEMP_33_MIN", "TEMP_33_AVG", "TEMP_33_MAX",
                                                        "TEMP_34_MIN", "TEMP_34_AVG", "TEMP_34_MAX", "TEMP_35_MIN", "TEMP_35_AVG",
                                                        "TEMP_35_MAX", "TEMP_36_MIN", "TEMP_36_AVG", "TEMP_36_MAX",
                                                        "ATTIC_MIN", "ATTIC_AVG", "ATTIC_MAX", "OUTSIDE_MIN", "OUTSIDE_AVG",
                                                        "OUTSIDE_MAX", "HUMIDITY_IN_1_MIN", "HUMIDITY_IN_1_AVG", "HUMIDITY_IN_1_MAX",
                                                        "HUMIDITY_IN_2_MIN", "HUMIDITY_IN_2_AVG", "HUMIDITY_IN_2_MAX",
                                                        "HUMIDITY_OUT_MIN", "HUMIDITY_OUT_AVG", "HUMIDITY_OUT_MAX", "CO2_MIN", "CO2_MAX",
                                                        "CO2_AVG", "WATER_CON", "FEED_CON", "LEVEL", "WOD_MIN", "WOD_AVG", "WOD_MAX"})
                    End Select
                ' Each list below is its 11 to 17 counterpart with AMMONIA_MIN, AMMONIA_AVG
                ' and AMMONIA_MAX appended, giving 51, 87 and 141 names.
                Case Else
                    ' As in the 11 to 17 range, counts other than 6 and 18 get the 36-sensor
                    ' layout.
                    Select Case device_count_sensor
                        ' Example: version 18, or a version left at its default of 0, with a count
                        ' of 6 gives the 48-name layout plus three AMMONIA names, 51 in all.
                        Case 6
                            value = New List(Of String)(New String() {"GROWTH_DAY", "HISTORY_TIME", "TARGET_TEMP", "HOUSE_TEMP_MIN", "HOUSE_TEMP_AVG",
                                                        "HOUSE_TEMP_MAX", "TEMP_1_MIN", "TEMP_1_AVG", "TEMP_1_MAX", "TEMP_2_MIN",
                                                        "TEMP_2_AVG", "TEMP_2_MAX", "TEMP_3_MIN", "TEMP_3_AVG", "TEMP_3_MAX",
                                                        "TEMP_4_MIN", "TEMP_4_AVG", "TEMP_4_MAX", "TEMP_5_MIN", "TEMP_5_AVG",
                                                        "TEMP_5_MAX", "TEMP_6_MIN", "TEMP_6_AVG", "TEMP_6_MAX",
                                                        "ATTIC_MIN", "ATTIC_AVG", "ATTIC_MAX", "OUTSIDE_MIN", "OUTSIDE_AVG",
                                                        "OUTSIDE_MAX", "HUMIDITY_IN_1_MIN", "HUMIDITY_IN_1_AVG", "HUMIDITY_IN_1_MAX",
                                                        "HUMIDITY_IN_2_MIN", "HUMIDITY_IN_2_AVG", "HUMIDITY_IN_2_MAX",
                                                        "HUMIDITY_OUT_MIN", "HUMIDITY_OUT_AVG", "HUMIDITY_OUT_MAX", "CO2_MIN", "CO2_MAX",
                                                        "CO2_AVG", "WATER_CON", "FEED_CON", "LEVEL", "WOD_MIN", "WOD_AVG", "WOD_MAX",
                                                        "AMMONIA_MIN", "AMMONIA_AVG", "AMMONIA_MAX"})
                        ' Here the WOD and AMMONIA names sit after LEVEL in that order, so the two
                        ' groups form the last six columns of the 87.
                        Case 18
                            value = New List(Of String)(New String() {"GROWTH_DAY", "HISTORY_TIME", "TARGET_TEMP", "HOUSE_TEMP_MIN", "HOUSE_TEMP_AVG",
                                                        "HOUSE_TEMP_MAX", "TEMP_1_MIN", "TEMP_1_AVG", "TEMP_1_MAX", "TEMP_2_MIN",
                                                        "TEMP_2_AVG", "TEMP_2_MAX", "TEMP_3_MIN", "TEMP_3_AVG", "TEMP_3_MAX",
                                                        "TEMP_4_MIN", "TEMP_4_AVG", "TEMP_4_MAX", "TEMP_5_MIN", "TEMP_5_AVG",
                                                        "TEMP_5_MAX", "TEMP_6_MIN", "TEMP_6_AVG", "TEMP_6_MAX", "TEMP_7_MIN",
                                                        "TEMP_7_AVG", "TEMP_7_MAX", "TEMP_8_MIN", "TEMP_8_AVG", "TEMP_8_MAX",
                                                        "TEMP_9_MIN", "TEMP_9_AVG", "TEMP_9_MAX", "TEMP_10_MIN", "TEMP_10_AVG",
                                                        "TEMP_10_MAX", "TEMP_11_MIN", "TEMP_11_AVG", "TEMP_11_MAX", "TEMP_12_MIN",
                                                        "TEMP_12_AVG", "TEMP_12_MAX", "TEMP_13_MIN", "TEMP_13_AVG", "TEMP_13_MAX",
                                                        "TEMP_14_MIN", "TEMP_14_AVG", "TEMP_14_MAX", "TEMP_15_MIN", "TEMP_15_AVG",
                                                        "TEMP_15_MAX", "TEMP_16_MIN", "TEMP_16_AVG", "TEMP_16_MAX", "TEMP_17_MIN",
                                                        "TEMP_17_AVG", "TEMP_17_MAX", "TEMP_18_MIN", "TEMP_18_AVG", "TEMP_18_MAX",
                                                        "ATTIC_MIN", "ATTIC_AVG", "ATTIC_MAX", "OUTSIDE_MIN", "OUTSIDE_AVG",
                                                        "OUTSIDE_MAX", "HUMIDITY_IN_1_MIN", "HUMIDITY_IN_1_AVG", "HUMIDITY_IN_1_MAX",
                                                        "HUMIDITY_IN_2_MIN", "HUMIDITY_IN_2_AVG", "HUMIDITY_IN_2_MAX",
                                                        "HUMIDITY_OUT_MIN", "HUMIDITY_OUT_AVG", "HUMIDITY_OUT_MAX", "CO2_MIN", "CO2_MAX",
                                                        "CO2_AVG", "WATER_CON", "FEED_CON", "LEVEL", "WOD_MIN", "WOD_AVG", "WOD_MAX",
                                                        "AMMONIA_MIN", "AMMONIA_AVG", "AMMONIA_MAX"})
                        ' Example: version 20 with a reported count of 36, or of 0, ends here with
                        ' TEMP_1 to TEMP_36 and 141 names.
                        Case Else
                            value = New List(Of String)(New String() {"GROWTH_DAY", "HISTORY_TIME", "TARGET_TEMP", "HOUSE_TEMP_MIN", "HOUSE_TEMP_AVG",
                                                        "HOUSE_TEMP_MAX", "TEMP_1_MIN", "TEMP_1_AVG", "TEMP_1_MAX", "TEMP_2_MIN",
                                                        "TEMP_2_AVG", "TEMP_2_MAX", "TEMP_3_MIN", "TEMP_3_AVG", "TEMP_3_MAX",
                                                        "TEMP_4_MIN", "TEMP_4_AVG", "TEMP_4_MAX", "TEMP_5_MIN", "TEMP_5_AVG",
                                                        "TEMP_5_MAX", "TEMP_6_MIN", "TEMP_6_AVG", "TEMP_6_MAX", "TEMP_7_MIN",
                                                        "TEMP_7_AVG", "TEMP_7_MAX", "TEMP_8_MIN", "TEMP_8_AVG", "TEMP_8_MAX",
                                                        "TEMP_9_MIN", "TEMP_9_AVG", "TEMP_9_MAX", "TEMP_10_MIN", "TEMP_10_AVG",
                                                        "TEMP_10_MAX", "TEMP_11_MIN", "TEMP_11_AVG", "TEMP_11_MAX", "TEMP_12_MIN",
                                                        "TEMP_12_AVG", "TEMP_12_MAX", "TEMP_13_MIN", "TEMP_13_AVG", "TEMP_13_MAX",
                                                        "TEMP_14_MIN", "TEMP_14_AVG", "TEMP_14_MAX", "TEMP_15_MIN", "TEMP_15_AVG",
                                                        "TEMP_15_MAX", "TEMP_16_MIN", "TEMP_16_AVG", "TEMP_16_MAX", "TEMP_17_MIN",
                                                        "TEMP_17_AVG", "TEMP_17_MAX", "TEMP_18_MIN", "TEMP_18_AVG", "TEMP_18_MAX",
                                                        "TEMP_19_MIN", "TEMP_19_AVG", "TEMP_19_MAX", "TEMP_20_MIN", "TEMP_20_AVG",
                                                        "TEMP_20_MAX", "TEMP_21_MIN", "TEMP_21_AVG", "TEMP_21_MAX", "TEMP_22_MIN",
                                                        "TEMP_22_AVG", "TEMP_22_MAX", "TEMP_23_MIN", "TEMP_23_AVG", "TEMP_23_MAX",
                                                        "TEMP_24_MIN", "TEMP_24_AVG", "TEMP_24_MAX", "TEMP_25_MIN", "TEMP_25_AVG",
                                                        "TEMP_25_MAX", "TEMP_26_MIN", "TEMP_26_AVG", "TEMP_26_MAX", "TEMP_27_MIN",
                                                        "TEMP_27_AVG", "TEMP_27_MAX", "TEMP_28_MIN", "TEMP_28_AVG", "TEMP_28_MAX",
                                                        "TEMP_29_MIN", "TEMP_29_AVG", "TEMP_29_MAX", "TEMP_30_MIN", "TEMP_30_AVG",
                                                        "TEMP_30_MAX", "TEMP_31_MIN", "TEMP_31_AVG", "TEMP_31_MAX", "TEMP_32_MIN",
                                                        "TEMP_32_AVG", "TEMP_32_MAX", "TEMP_33_MIN", "TEMP_33_AVG", "TEMP_33_MAX",
                                                        "TEMP_34_MIN", "TEMP_34_AVG", "TEMP_34_MAX", "TEMP_35_MIN", "TEMP_35_AVG",
                                                        "TEMP_35_MAX", "TEMP_36_MIN", "TEMP_36_AVG", "TEMP_36_MAX",
                                                        "ATTIC_MIN", "ATTIC_AVG", "ATTIC_MAX", "OUTSIDE_MIN", "OUTSIDE_AVG",
                                                        "OUTSIDE_MAX", "HUMIDITY_IN_1_MIN", "HUMIDITY_IN_1_AVG", "HUMIDITY_IN_1_MAX",
                                                        "HUMIDITY_IN_2_MIN", "HUMIDITY_IN_2_AVG", "HUMIDITY_IN_2_MAX",
                                                        "HUMIDITY_OUT_MIN", "HUMIDITY_OUT_AVG", "HUMIDITY_OUT_MAX", "CO2_MIN", "CO2_MAX",
                                                        "CO2_AVG", "WATER_CON", "FEED_CON", "LEVEL", "WOD_MIN", "WOD_AVG", "WOD_MAX",
                                                        "AMMONIA_MIN", "AMMONIA_AVG", "AMMONIA_MAX"})
                    End Select
            End Select
            ' The field receives a new list built from the chosen names. A list obtained from
            ' the getter before this point keeps the old columns.
            If value IsNot Nothing Then
                ' Every branch of the Select above assigns value, so this block runs on each set.
                ' The old list is handed to Utilities.DisposeObject before the field is changed.
                Utilities.DisposeObject(m_listStrHistoryViewItems)
                ' The List constructor copies the names into a new list, so the field never shares
                ' an instance with the list built above. Count becomes 81, 48, 84, 138, 51, 87 or
                ' 141, depending on the branch taken.
                m_listStrHistoryViewItems = New List(Of String)(value)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Setting this also pulls the program, IO-map and hardware configurations from the
    ''' manager. Each step has its own Try, so one failing lookup is logged and the remaining
    ''' ones still run.
    ''' </summary>
    Public Property Configurator() As clsControllerConfiguratorManager
        Get
            ' Returns the stored manager. This is Nothing until Configurator is set, and again
            ' after Nothing is assigned.
            Return m_objConfigurator
        End Get
        Set(value As clsControllerConfiguratorManager)
            ' Only a field assignment is guarded here, and the lookups below run whether or not
            ' this block logs.
            Try
                ' The field is assigned first because the three lookups below read it rather
                ' than value.
                m_objConfigurator = value
            Catch ex As Exception
                ' The log entry carries the table's controller ID and command ID so it can be
                ' traced to this table. Execution continues into the lookups.
                Utilities.WriteErrorToFile(Me.GetType.Name, "Configurator", m_intControllerID, m_intTableCommandID, "While trying to assign Manager:" + vbCrLf + ex.ToString)
            End Try

            ' If a lookup throws, its field is not assigned and keeps the object from the
            ' previous Configurator. With Nothing assigned, all three lookups fail and are
            ' logged.
            Try
                ' Runs first of the three lookups. A failure here is logged and does not stop the
                ' IO-map or hardware lookup.
                m_objProgramSetup = m_objConfigurator.GetConfiguration(ConfigurationType.ProgramConfiguration)
            Catch ex As Exception
                Utilities.WriteErrorToFile(Me.GetType.Name, "Configurator", m_intControllerID, m_intTableCommandID, "While trying to assign Program Setup:" + vbCrLf + ex.ToString)
            End Try

            Try
                ' Uses the same stored manager as the program lookup. A manager whose
                ' GetConfiguration throws for every type therefore yields three separate log
                ' entries, one per message text.
                m_objIOMap = m_objConfigurator.GetConfiguration(ConfigurationType.IOMapping)
            Catch ex As Exception
                Utilities.WriteErrorToFile(Me.GetType.Name, "Configurator", m_intControllerID, m_intTableCommandID, "While trying to assign IO Map:" + vbCrLf + ex.ToString)
            End Try

            Try
                ' Last lookup. After it, each of the three configuration fields holds either an
                ' object from this manager or, where its lookup threw, the object it held before.
                m_objHardwareSetup = m_objConfigurator.GetConfiguration(ConfigurationType.HardwareConfiguration)
            Catch ex As Exception
                Utilities.WriteErrorToFile(Me.GetType.Name, "Configurator", m_intControllerID, m_intTableCommandID, "While trying to assign Hardware Setup:" + vbCrLf + ex.ToString)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The HistoryViewItems setter reads the temperature group count from this manager, so set
    ''' it first.
    ''' </summary>
    Public Property MemoryVersion() As Short
        Get
            ' A plain read that does not rebuild or validate anything.
            Return m_intMemoryVersion
        End Get
        Set(value As Short)
            ' Only stores the number. Example: a list built while the version was 12 with a count
            ' of 6 keeps its 48 names after this is set to 18, and it becomes 51 names only when
            ' HistoryViewItems is assigned again.
            m_intMemoryVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the manager that the HistoryViewItems setter queries for the largest Temperature input
    ''' group. Setting it does not rebuild the column list.
    ''' </summary>
    Public Property DevicesGroupsManager() As DevicesGroupsManager.cDevicesGroupsManager
        Get
            Return m_objDevicesGroupsManager
        End Get
        Set(value As DevicesGroupsManager.cDevicesGroupsManager)
            ' Replacing the manager leaves the current columns in place, even if the new one
            ' reports a different count such as 6 instead of 18.
            m_objDevicesGroupsManager = value
        End Set
    End Property

#End Region

#Region "Class Methods"
    ''' <summary>
    ''' The table version and size the controller gives this command are known before a derived
    ''' table lays out its columns and records by version, as cPlatinumProTable's are.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        ' The base initialization runs with the same preferences and related objects before
        ' anything specific to this table.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Called only after MyBase.InitializeTable has returned, so an exception from the base
        ' call means this never runs.
        GetCommandSize()
    End Sub

    ''' <summary>
    ''' This override is empty, so the base implementation does not run for received history
    ''' records of this table.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()

    End Sub

    ''' <summary>
    ''' This override is empty, so the base implementation does not run for language columns of
    ''' this table.
    ''' </summary>
    Protected Overrides Sub SetLanguageColumns()

    End Sub
#End Region

End Class
