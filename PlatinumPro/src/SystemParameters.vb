' Collects the controller tables handed in at initialization into typed fields, builds the option
' lists and device dictionaries that screens show, and on transmit sends every related table to
' the controller. InitializeTable fills the fields by matching each related object's runtime type
' name. It then builds the lists from the devices groups manager, the silo count and the memory
' version. TransmitData walks the same related objects: it first copies each table's screen or
' file values into its class, then sends it, except FeedQuantityUpdate, which is only copied.
' SideVent and the radiant heater link both read fields set during InitializeTable, so they depend
' on which tables were passed in.
Imports System.math
Imports DalnoMex.Utilities
Imports RemoteTablesDescriptionGeneral
Imports ControllerConfiguration

Partial Public Class SystemParameters
    Inherits cPlatinumProTable


    ''' <summary>
    ''' Set in InitializeTable, where it also receives a reference to the radiant heaters table.
    ''' </summary>
    Protected m_objSys_Temp_Curve As Sys_TemperatureCurve
    Protected m_objSys_RadiantHeaters As Sys_RadiantHeaters
    Protected m_objSys_VentilationLevels As Sys_VentilationLevels
    ''' <summary>
    ''' Holds the Sys_ByWeightMinMaxLevel table, matched by that type name in InitializeTable.
    ''' </summary>
    Protected m_objSys_VentilationLevelsByWeight As Sys_ByWeightMinMaxLevel
    Protected m_objSys_StirFan As Sys_StirFan
    Protected m_objSys_StaticPressure As Sys_StaticPressure

    ''' <summary>
    ''' Reads straight from the static pressure table's structure, so it needs a Sys_StaticPressure
    ''' among the related objects; without one this field is Nothing and the read throws.
    ''' </summary>
    Public ReadOnly Property SideVent() As Byte
        Get
            Return m_objSys_StaticPressure.m_structSysPressure.SideVent
        End Get
    End Property
    Protected m_objSys_CoolPad As Sys_CoolPad
    Protected m_objSys_Foggers As Sys_Foggers
    ''' <summary>
    ''' Typed Object, so member calls on it are late-bound and resolved only at run time.
    ''' </summary>
    Protected m_objSys_Humidity As Object
    Protected m_objSys_SoftMinMaxLevel As Sys_SoftMinMaxLevel
    Protected m_objSys_VentAndCurtainLevels As Sys_VentAndCurtainLevels
    Protected m_objSys_VentAndCurtainLevelsNew As Sys_VentAndCurtainLevelsNew
    Protected m_objSys_VentAndCurtainLevelsTableVer5 As Sys_VentAndCurtainLevelsTableVer5
    Protected m_objSys_VentAndCurtainLevelsTableVer7 As Sys_VentAndCurtainLevelsTableVer7
    Protected m_objSys_Light As Sys_Light
    Protected m_objFeedQuantityUpdate As Ralsator.FeedQuantityUpdate
    Protected m_objFeedQuantity As Sys_NewFeedInventory
    Protected m_objActiveSilo As Ralsator.ActiveSilo
    Protected m_objSys_EmergencySet As Sys_EmergencySet
    Protected m_objSys_Alarm_Setting As Ralsator.Sys_Alarm_Setting
    ''' <summary>
    ''' Typed Object like the humidity field, so calls on it are late-bound.
    ''' </summary>
    Protected m_objSys_CO2 As Object
    Protected m_objSys_CO2_STD As Sys_CO2_STD
    Protected m_objSys_Ammonia_Pre As Sys_Ammonia_Pre
    Protected m_objSys_Ammonia_STD As Sys_Ammonia_STD
    Protected m_objSys_WaterAndFeed As Sys_WaterAndFeed
    Protected m_objSys_WaterAndFeed_Bre As Sys_WaterAndFeed_Breeder
    Protected m_objSys_WaterAndFeed_Bre_New As Sys_WaterAndFeed_BreederNew
    Protected m_objSys_VariabletHeaters As Sys_VariabletHeaters
    Protected m_objSys_NaturalProgram As Sys_NaturalProgram
    Protected m_objSysSTD_Curtain As Sys_STD_Curtain
    ''' <summary>
    ''' Display lists: each entry's position is its index, so the order of adds in InitializeTable
    ''' fixes which index each text has.
    ''' </summary>
    Protected m_strListActiveFeeder As New List(Of String)
    Protected m_strListVarHeatMode As New List(Of String)
    Protected m_strListFloorHeat As New List(Of String)
    Protected m_strListVentPress As New List(Of String)
    Protected m_strList_SysNaturalProgram As New List(Of String)
    Protected m_strList_SysEnableRotation As New List(Of String)
    Protected m_strList_SysTunnelAsNatural As New List(Of String)
    Protected m_strList_SysStop_Run As New List(Of String)
    Protected m_strList_SysHumTreatmentSTD As New List(Of String)
    ''' <summary>
    ''' Cleared at the start of every TransmitData.
    ''' </summary>
    Protected m_boolUpdateSilo As Boolean
    Protected m_listStrInOutAtticText As New List(Of String)
    Protected m_strListTunnel As New List(Of String)
    Protected m_strVentLevel As New List(Of String)
    Protected m_strListAttic_Stop_Fan As New List(Of String)
    Protected m_strListQuantity As New List(Of String)
    Protected m_strListQuantityVer25 As New List(Of String)
    Protected m_strListLight As New List(Of String)
    Protected m_strListZoneInletOperationMode As New List(Of String)
    Protected m_objSys_STDFoggers As Sys_STDFoggers
    Protected m_objSys_STDVar_Speed As Sys_STDVar_Speed
    Protected m_objSysFloorHeater As Sys_FloorHeater
    Protected m_objSysHumidity_STD As Sys_Humidity_STD
    Protected m_objSysCycleHeater As Sys_CycleHeaters
    Protected m_objSysCurtainCalibration As Sys_CurtainCalibration
    Protected m_objSysWaterOnDemand As Sys_WaterOnDemand
    ''' <summary>
    ''' Keyed by device ID with display text as value; InitializeTable adds the NONE_DEVICE_ID entry
    ''' first, then tunnel fans, then exhaust fans.
    ''' </summary>
    Private m_listFans As New Dictionary(Of Integer, String)
    Private m_listTunnelFan As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Filled only when the memory version is 11 or higher; otherwise stays empty.
    ''' </summary>
    Private m_listWOD As New Dictionary(Of Integer, String)
    Private m_strListTempChoice As New List(Of String)
    Private m_strListSTDStir As New List(Of String)

    ''' <summary>
    ''' The base call runs first and the loop then walks _RelatedObjects. Only
    ''' m_strListQuantityVer25, m_strListTempChoice, m_strListSTDStir and the three dictionaries are
    ''' cleared before filling; the other lists are only appended to, so a second call repeats their
    ''' entries.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For I = 0 To _RelatedObjects.Count - 1
            ' Matches on the short type name without namespace. A type not listed is ignored, and
            ' a second object of the same type replaces the first.
            Select Case _RelatedObjects(I).GetType.Name
                Case "Sys_TemperatureCurve"
                    m_objSys_Temp_Curve = _RelatedObjects(I)
                Case "Sys_RadiantHeaters"
                    m_objSys_RadiantHeaters = _RelatedObjects(I)
                    ' Order matters: Sys_TemperatureCurve must come before Sys_RadiantHeaters in
                    ' the related objects, or m_objSys_Temp_Curve is still Nothing here and the
                    ' assignment throws.
                    m_objSys_Temp_Curve.RadiantHeatersSetPointTable = m_objSys_RadiantHeaters
                Case "Sys_VariabletHeaters"
                    m_objSys_VariabletHeaters = _RelatedObjects(I)
                Case "Sys_VentilationLevels"
                    m_objSys_VentilationLevels = _RelatedObjects(I)
                Case "Sys_ByWeightMinMaxLevel"
                    m_objSys_VentilationLevelsByWeight = _RelatedObjects(I)
                Case "Sys_StirFan"
                    m_objSys_StirFan = _RelatedObjects(I)
                Case "Sys_StaticPressure"
                    m_objSys_StaticPressure = _RelatedObjects(I)
                Case "Sys_CoolPad"
                    m_objSys_CoolPad = _RelatedObjects(I)
                Case "Sys_Foggers"
                    m_objSys_Foggers = _RelatedObjects(I)

                Case "Sys_Humidity"
                    m_objSys_Humidity = _RelatedObjects(I)
                Case "Sys_Humidity_STD"
                    m_objSysHumidity_STD = _RelatedObjects(I)

                Case "Sys_SoftMinMaxLevel"
                    m_objSys_SoftMinMaxLevel = _RelatedObjects(I)
                Case "Sys_VentAndCurtainLevels"
                    m_objSys_VentAndCurtainLevels = _RelatedObjects(I)
                Case "Sys_VentAndCurtainLevelsNew"
                    m_objSys_VentAndCurtainLevelsNew = _RelatedObjects(I)
                Case "Sys_VentAndCurtainLevelsTableVer5"
                    m_objSys_VentAndCurtainLevelsTableVer5 = _RelatedObjects(I)
                Case "Sys_VentAndCurtainLevelsTableVer7"
                    m_objSys_VentAndCurtainLevelsTableVer7 = _RelatedObjects(I)
                Case "Sys_Light"
                    m_objSys_Light = _RelatedObjects(I)
                ' Matched by short name only, though the field is typed
                ' Ralsator.FeedQuantityUpdate.
                Case "FeedQuantityUpdate"
                    m_objFeedQuantityUpdate = _RelatedObjects(I)
                Case "ActiveSilo"
                    m_objActiveSilo = _RelatedObjects(I)
                Case "Sys_EmergencySet"
                    m_objSys_EmergencySet = _RelatedObjects(I)
                Case "Sys_Alarm_Setting"
                    m_objSys_Alarm_Setting = _RelatedObjects(I)
                Case "Sys_CO2"
                    m_objSys_CO2 = _RelatedObjects(I)
                Case "Sys_CO2_STD"
                    m_objSys_CO2_STD = _RelatedObjects(I)
                Case "Sys_WaterAndFeed"
                    m_objSys_WaterAndFeed = _RelatedObjects(I)
                Case "Sys_WaterAndFeed_Breeder"
                    m_objSys_WaterAndFeed_Bre = _RelatedObjects(I)
                Case "Sys_WaterAndFeed_BreederNew"
                    m_objSys_WaterAndFeed_Bre_New = _RelatedObjects(I)
                Case "Sys_NaturalProgram"
                    m_objSys_NaturalProgram = _RelatedObjects(I)
                Case "Sys_NewFeedInventory"
                    m_objFeedQuantity = _RelatedObjects(I)
                Case "Sys_FloorHeater"
                    m_objSysFloorHeater = _RelatedObjects(I)
                Case "Sys_CycleHeaters"
                    m_objSysCycleHeater = _RelatedObjects(I)
                Case "Sys_CurtainCalibration"
                    m_objSysCurtainCalibration = _RelatedObjects(I)
                Case "Sys_WaterOnDemand"
                    m_objSysWaterOnDemand = _RelatedObjects(I)

                Case "Sys_STDFoggers"
                    m_objSys_STDFoggers = _RelatedObjects(I)
                Case "Sys_STDVar_Speed"
                    m_objSys_STDVar_Speed = _RelatedObjects(I)
                Case "Sys_STD_Curtain"
                    m_objSysSTD_Curtain = _RelatedObjects(I)
                Case "Sys_Ammonia_Pre"
                    m_objSys_Ammonia_Pre = _RelatedObjects(I)
                Case "Sys_Ammonia_STD"
                    m_objSys_Ammonia_STD = _RelatedObjects(I)

            End Select
        Next
        ' Starts as three entries, both bins then bin 1 and bin 2; the four-silo case below
        ' extends it.
        m_strListActiveFeeder.AddRange({CStr(Language("PP_Both")), CStr(Language("PP_ActiveFeedBin") & "1"), CStr(Language("PP_ActiveFeedBin") & "2")})
        m_strListTunnel.Add("NONE")
        m_strListAttic_Stop_Fan.Add("NONE")
        ' Adds one numbered name per possible tunnel fan after "NONE". A maximum of 3 gives NONE,
        ' name 1, name 2, name 3; a maximum of 0 leaves only NONE.
        For I = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelFan", DalnoMex.TypeOfIO.Output)

            m_strListTunnel.Add(m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", DalnoMex.TypeOfIO.Output) & " " & I)
            m_strListAttic_Stop_Fan.Add(m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", DalnoMex.TypeOfIO.Output) & " " & I)
        Next
        m_strListLight.Add("NONE")
        For I = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("Light", DalnoMex.TypeOfIO.Output)
            m_strListLight.Add(m_objDevicesGroupsManager.GroupNameForDisplay("Light", DalnoMex.TypeOfIO.Output) & " " & I)
        Next
        ' Literal untranslated texts, unlike the language-keyed lists.
        m_strListQuantity.Add("NO")
        m_strListQuantity.Add("YES")
        m_strListQuantityVer25.Clear()
        m_strListQuantityVer25.Add(CStr(Language("LangKey_SetWaterFeed0")))
        m_strListQuantityVer25.Add(CStr(Language("LangKey_SetWaterFeed1")))
        m_strListQuantityVer25.Add(CStr(Language("LangKey_SetWaterFeed2")))
        m_strVentLevel.Add("NO")
        m_strVentLevel.Add("YES")
        m_strListTempChoice.Clear()
        m_strListTempChoice.AddRange({CStr(Language("PP_AVG")), CStr(Language("PP_ATTIC"))})
        m_strListSTDStir.Clear()
        m_strListSTDStir.Add(CStr(Language("HK_FeedScaleOffOn0")))
        m_strListSTDStir.Add(CStr(Language("HK_FeedScaleOffOn1")))
        m_strList_SysHumTreatmentSTD.Add("NO")
        m_strList_SysHumTreatmentSTD.Add("YES")
        ' Needs a FeedQuantityUpdate among the related objects; otherwise the field is Nothing and
        ' this line throws.
        m_objFeedQuantityUpdate.SetNumberOfSilos = m_intNumberOfSilos
        ' With 4 silos the list becomes ALL, bin 1 to bin 4 (five entries), item 0 being
        ' relabelled from "Both". Any other silo count keeps the three entries.
        If m_intNumberOfSilos = 4 Then
            m_strListActiveFeeder.AddRange({CStr(Language("PP_ActiveFeedBin") & "3"), CStr(Language("PP_ActiveFeedBin") & "4")})
            m_strListActiveFeeder.Item(0) = CStr(Language("PP_ALL"))
        End If
        m_strListZoneInletOperationMode.AddRange({CStr(Language("ZoneInletOperationMode_ByPressure")), CStr(Language("ZoneInletOperationMode_ByPosition"))})
        ' Literal texts in the order OUT, INSIDE, ATTIC, so their indexes are 0, 1 and 2.
        m_listStrInOutAtticText.Add("OUT")
        m_listStrInOutAtticText.Add("INSIDE")
        m_listStrInOutAtticText.Add("ATTIC")
        m_strListVarHeatMode.Add(CStr(Language("PP_VarHeatMode0")))
        m_strListVarHeatMode.Add(CStr(Language("PP_VarHeatMode1")))
        ' The floor heat list reuses the variable heater mode texts.
        m_strListFloorHeat.Add(CStr(Language("PP_VarHeatMode0")))
        m_strListFloorHeat.Add(CStr(Language("PP_VarHeatMode1")))

        m_strListVentPress.Add(CStr(Language("PP_Min_Vent_Press_Combo0")))
        m_strListVentPress.Add(CStr(Language("PP_Min_Vent_Press_Combo1")))
        m_strList_SysNaturalProgram.Add(CStr(Language("PP_Yes_No0")))
        m_strList_SysNaturalProgram.Add(CStr(Language("PP_Yes_No1")))

        m_strList_SysEnableRotation.Add(CStr(Language("PP_Yes_No0")))
        m_strList_SysEnableRotation.Add(CStr(Language("PP_Yes_No1")))

        m_strList_SysTunnelAsNatural.AddRange({CStr(Language("PP_Yes_No0")), CStr(Language("PP_Yes_No1"))})

        m_strList_SysStop_Run.AddRange({CStr(Language("PP_Stop_Run0")), CStr(Language("PP_Stop_Run1"))})

        m_listFans.Clear()
        m_listTunnelFan.Clear()
        ' The NONE entry goes first in both dictionaries. Dictionary.Add throws if a later device
        ' ID equals NONE_DEVICE_ID or one ID appears in both fan groups.
        m_listFans.Add(m_objDevicesGroupsManager.NONE_DEVICE_ID, CStr(Language("PP_NONE")))
        m_listTunnelFan.Add(m_objDevicesGroupsManager.NONE_DEVICE_ID, CStr(Language("PP_NONE")))
        ' The list holds device IDs used as keys; the shown text is the group name plus
        ' DeviceNumber, not the ID itself.
        Dim l_intTunnelFan = New List(Of Integer)(m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", DalnoMex.TypeOfIO.Output, True))
        For I = 0 To l_intTunnelFan.Count - 1
            m_listFans.Add(l_intTunnelFan(I), m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", DalnoMex.TypeOfIO.Output) & " " & m_objDevicesGroupsManager.DeviceNumber(l_intTunnelFan(I)))
            m_listTunnelFan.Add(l_intTunnelFan(I), m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", DalnoMex.TypeOfIO.Output) & " " & m_objDevicesGroupsManager.DeviceNumber(l_intTunnelFan(I)))
        Next


        ' Exhaust fans are added after tunnel fans to both dictionaries, so m_listFans and
        ' m_listTunnelFan end up with the same keys in the same order.
        Dim l_intExhaustFan = New List(Of Integer)(m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", DalnoMex.TypeOfIO.Output, True))
        For I = 0 To l_intExhaustFan.Count - 1
            m_listFans.Add(l_intExhaustFan(I), m_objDevicesGroupsManager.GroupNameForDisplay("ExhaustFan", DalnoMex.TypeOfIO.Output) & " " & m_objDevicesGroupsManager.DeviceNumber(l_intExhaustFan(I)))
            m_listTunnelFan.Add(l_intExhaustFan(I), m_objDevicesGroupsManager.GroupNameForDisplay("ExhaustFan", DalnoMex.TypeOfIO.Output) & " " & m_objDevicesGroupsManager.DeviceNumber(l_intExhaustFan(I)))
        Next

        ' Below memory version 11 the water-on-demand dictionary is neither cleared nor filled.
        If m_intMemoryVersion >= 11 Then
            m_listWOD.Clear()
            Dim l_intWOD = New List(Of Integer)(m_objDevicesGroupsManager.GroupDevicesIDs("WaterOnDemand", DalnoMex.TypeOfIO.Output, True))
            m_listWOD.Add(m_objDevicesGroupsManager.NONE_DEVICE_ID, CStr(Language("PP_NONE")))
            ' If no water-on-demand output is connected on an IOFeeder card, the dictionary holds
            ' only the NONE entry. The display name here uses the card kind rather than the IO
            ' type.
            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WaterOnDemand", DalnoMex.TypeOfIO.Output, DalnoMex.CARD_KIND.IOFeeder) Then
                For I = 0 To l_intWOD.Count - 1
                    m_listWOD.Add(l_intWOD(I), m_objDevicesGroupsManager.GroupNameForDisplay("WaterOnDemand", DalnoMex.CARD_KIND.IOFeeder) & " " & m_objDevicesGroupsManager.DeviceNumber(l_intWOD(I)))
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' With no command of its own no read happens here: the values come from the related tables'
    ''' structures.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        ' A nonzero command ID hands the read to the base class; otherwise the controller ID and
        ' secondary address are only stored for later use.
        If m_intTableCommandID <> 0 Then Return MyBase.ReadData(Primery, Secondery, offset)
        m_intControllerID = Primery
        curr_secondery = Secondery
        Return True
    End Function

    ''' <summary>
    ''' Returns True unless some related table threw during copy or send.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UInt16) As Boolean
        Dim boolAllSent As Boolean = True
        m_boolUpdateSilo = False
        ' Each related object is converted to SolnoLio.cTable by the For Each itself, outside the
        ' Try, so an object of another type raises an error that leaves the method.
        For Each l_ObjTable As SolnoLio.cTable In _RelatedObjects
            Try
                ' Screen or file values are copied into the class before sending so the controller
                ' gets the current edits; this also runs for FeedQuantityUpdate.
                l_ObjTable.CopyData(DalnoMex.DataDirection.FromFileOrScreenToClass)
                ' FeedQuantityUpdate is only copied, never sent from here.
                If l_ObjTable.GetType.Name = "FeedQuantityUpdate" Then
                Else
                    ' A failed send is logged and the loop goes on to the next table without
                    ' changing boolAllSent.
                    If Not l_ObjTable.TransmitData(Primery, offset) Then
                        WriteErrorToFile("SystemParameters", "TransmitData", Primery, 0, "Failed To Transmit table: " & l_ObjTable.GetType.Name)
                    End If
                End If

            Catch ex As Exception
                WriteErrorToFile("SystemParameters", "TransmitData", Primery, 0, "Failed To Transmit table: " & l_ObjTable.GetType.Name & " - " & ex.Message)
                boolAllSent = False
            End Try

        Next

        ' A table that threw makes the result False. A table whose own send failed appears only
        ' in the error file.
        Return boolAllSent
    End Function

End Class
