' Builds the option lists that the system parameters table offers, once the base table has been
' set up. It creates a relay helper from the device manager's group translator and registers, for
' each relay and smart type, which device groups that relay can serve. It then fills tunnel fan
' choices keyed by triac presence and relay count, and analog output choices that depend on the
' original smart type and the controller's minor version. All visible text comes from Language
' lookups, and nothing in this method clears a list or map before adding to it.
Imports DalnoMex

Partial Public Class SystemParameters
    Inherits cSmartTable

    ''' <summary>
    ''' Fills the relay, tunnel, analog and plain choice lists in that order.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        ' Runs before any list is built, so whatever the base class prepares from the preferences
        ' set is already in place.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The helper must exist before the relay calls below, which all go through it.
        m_objRelayHelper = New RelayOptionManager(m_objDeviceManager.DevicesGroupIDsTranslator, Language("SM_Relay"))

        ' Each call pairs a device-group array with a string array of the same length, position by
        ' position. For example, Relay_1 on HOOD_FLOOR_HOOD_4 gives MV_FAN "1" and FLOOR_HEAT "",
        ' so keep both arrays aligned when editing.
        m_objRelayHelper.CreateRelayOptionForSmart(RelaysNames.Relay_1, SmartType.HOOD_FLOOR_HOOD_4, {DevicesGroups.MV_FAN, DevicesGroups.FLOOR_HEAT}, {"1", ""})
        m_objRelayHelper.CreateRelayOptionForSmart(RelaysNames.Relay_1, SmartType.HOOD_FLOOR_HOOD_8, {DevicesGroups.MV_FAN, DevicesGroups.FLOOR_HEAT}, {"1", ""})
        m_objRelayHelper.CreateRelayOptionForSmart(RelaysNames.Relay_1, SmartType.SMART_10__SMART_14, {DevicesGroups.MV_FAN, DevicesGroups.FLOOR_HEAT}, {"1", ""})

        ' On HOOD_FLOOR_HOOD_4, Relay_2 offers only MV_FAN and ROOM_HEAT. The larger types also
        ' add TIMER with "1", and HOOD_FLOOR_HOOD_8 further adds LIGHT.
        m_objRelayHelper.CreateRelayOptionForSmart(RelaysNames.Relay_2, SmartType.HOOD_FLOOR_HOOD_4, {DevicesGroups.MV_FAN, DevicesGroups.ROOM_HEAT}, {"2", ""})
        m_objRelayHelper.CreateRelayOptionForSmart(RelaysNames.Relay_2, SmartType.HOOD_FLOOR_HOOD_8, {DevicesGroups.MV_FAN, DevicesGroups.TIMER, DevicesGroups.LIGHT, DevicesGroups.ROOM_HEAT}, {"2", "1", "", ""})
        m_objRelayHelper.CreateRelayOptionForSmart(RelaysNames.Relay_2, SmartType.SMART_10__SMART_14, {DevicesGroups.MV_FAN, DevicesGroups.TIMER, DevicesGroups.ROOM_HEAT}, {"2", "1", ""})


        ' The ON_OFF_FAN string differs by type: "3" on HOOD_FLOOR_HOOD_4 and "5" on the two
        ' larger types.
        m_objRelayHelper.CreateRelayOptionForSmart(RelaysNames.Relay_3, SmartType.HOOD_FLOOR_HOOD_4, {DevicesGroups.COOL, DevicesGroups.ON_OFF_FAN}, {"", "3"})
        m_objRelayHelper.CreateRelayOptionForSmart(RelaysNames.Relay_3, SmartType.HOOD_FLOOR_HOOD_8, {DevicesGroups.COOL, DevicesGroups.ON_OFF_FAN}, {"", "5"})
        m_objRelayHelper.CreateRelayOptionForSmart(RelaysNames.Relay_3, SmartType.SMART_10__SMART_14, {DevicesGroups.COOL, DevicesGroups.ON_OFF_FAN}, {"", "5"})

        ' HOOD_FLOOR_HOOD_4 gets only ALARM on Relay_4. The larger types get ON_OFF_FAN with the
        ' combined string "6&7" and CURTAIN_OPEN with "1".
        m_objRelayHelper.CreateRelayOptionForSmart(RelaysNames.Relay_4, SmartType.HOOD_FLOOR_HOOD_4, {DevicesGroups.ALARM}, {""})
        m_objRelayHelper.CreateRelayOptionForSmart(RelaysNames.Relay_4, SmartType.HOOD_FLOOR_HOOD_8, {DevicesGroups.ON_OFF_FAN, DevicesGroups.CURTAIN_OPEN}, {"6&7", "1"})
        m_objRelayHelper.CreateRelayOptionForSmart(RelaysNames.Relay_4, SmartType.SMART_10__SMART_14, {DevicesGroups.ON_OFF_FAN, DevicesGroups.CURTAIN_OPEN}, {"6&7", "1"})

        ' Relay_6 is registered only for the two larger types, and no Relay_5 or Relay_7 option is
        ' registered here.
        m_objRelayHelper.CreateRelayOptionForSmart(RelaysNames.Relay_6, SmartType.HOOD_FLOOR_HOOD_8, {DevicesGroups.ON_OFF_FAN, DevicesGroups.CURTAIN_OPEN, DevicesGroups.TIMER}, {"3&4", "2", "2&3"})
        m_objRelayHelper.CreateRelayOptionForSmart(RelaysNames.Relay_6, SmartType.SMART_10__SMART_14, {DevicesGroups.ON_OFF_FAN, DevicesGroups.CURTAIN_OPEN, DevicesGroups.TIMER}, {"3&4", "2", "2&3"})

        ' Relay_8 serves ALARM on HOOD_FLOOR_HOOD_8 but ON_OFF_FAN "8" on SMART_10__SMART_14.
        m_objRelayHelper.CreateRelayOptionForSmart(RelaysNames.Relay_8, SmartType.HOOD_FLOOR_HOOD_8, {DevicesGroups.ALARM}, {""})
        m_objRelayHelper.CreateRelayOptionForSmart(RelaysNames.Relay_8, SmartType.SMART_10__SMART_14, {DevicesGroups.ON_OFF_FAN}, {"8"})

        ' Relay_9 and Relay_10 exist only for SMART_10__SMART_14.
        m_objRelayHelper.CreateRelayOptionForSmart(RelaysNames.Relay_9, SmartType.SMART_10__SMART_14, {DevicesGroups.LIGHT, DevicesGroups.ON_OFF_FAN}, {"", "9"})

        m_objRelayHelper.CreateRelayOptionForSmart(RelaysNames.Relay_10, SmartType.SMART_10__SMART_14, {DevicesGroups.ALARM}, {""})

        ' The number is appended to the localized text with &. Plain fan numbering starts at 3,
        ' after the two variable and two MV fans, which gives 7 entries here.
        m_listStrTunnelWithTriacSmart4.AddRange({Language("SM_None"), Language("SM_VarFan") & 1, Language("SM_VarFan") & 2, Language("SM_MVFan") & 1, Language("SM_MVFan") & 2, Language("SM_Fan") & 3, Language("SM_Fan") & 4})
        ' The inner map is keyed by the relay count for the type, so each count must be distinct
        ' per type.
        m_listTunnelobj1.Add(m_listIntNOFRelayForType(SmartType.HOOD_FLOOR_HOOD_4), m_listStrTunnelWithTriacSmart4)
        ' HOOD_FLOOR_HOOD_8 extends the same pattern to Fan 7, giving 10 entries.
        ' SMART_10__SMART_14 goes to Fan 9, giving 12.
        m_listStrTunnelWithTriacSmart8.AddRange({Language("SM_None"), Language("SM_VarFan") & 1, Language("SM_VarFan") & 2, Language("SM_MVFan") & 1, Language("SM_MVFan") & 2, Language("SM_Fan") & 3, Language("SM_Fan") & 4, Language("SM_Fan") & 5, Language("SM_Fan") & 6, Language("SM_Fan") & 7})
        m_listTunnelobj1.Add(m_listIntNOFRelayForType(SmartType.HOOD_FLOOR_HOOD_8), m_listStrTunnelWithTriacSmart8)
        m_listStrTunnelWithTriacSmart10.AddRange({Language("SM_None"), Language("SM_VarFan") & 1, Language("SM_VarFan") & 2, Language("SM_MVFan") & 1, Language("SM_MVFan") & 2, Language("SM_Fan") & 3, Language("SM_Fan") & 4, Language("SM_Fan") & 5, Language("SM_Fan") & 6, Language("SM_Fan") & 7, Language("SM_Fan") & 8, Language("SM_Fan") & 9})
        m_listTunnelobj1.Add(m_listIntNOFRelayForType(SmartType.SMART_10__SMART_14), m_listStrTunnelWithTriacSmart10)
        ' The True key holds the choices used when a triac is present.
        m_listTunnelobj.Add(True, m_listTunnelobj1)

        ' From minor version 6 on, the no-triac lists equal the triac lists. Below 6 they omit the
        ' second variable fan, so every later index drops by one. On HOOD_FLOOR_HOOD_4, the first
        ' MV fan is index 3 at version 6 but index 2 at version 5.
        If Me.ControllerVersionMinor >= 6 Then
            m_listStrTunnelNoTriacSmart4.AddRange({Language("SM_None"), Language("SM_VarFan") & 1, Language("SM_VarFan") & 2, Language("SM_MVFan") & 1, Language("SM_MVFan") & 2, Language("SM_Fan") & 3, Language("SM_Fan") & 4})
            m_listTunnelobj2.Add(m_listIntNOFRelayForType(SmartType.HOOD_FLOOR_HOOD_4), m_listStrTunnelNoTriacSmart4)
            m_listStrTunnelNoTriacSmart8.AddRange({Language("SM_None"), Language("SM_VarFan") & 1, Language("SM_VarFan") & 2, Language("SM_MVFan") & 1, Language("SM_MVFan") & 2, Language("SM_Fan") & 3, Language("SM_Fan") & 4, Language("SM_Fan") & 5, Language("SM_Fan") & 6, Language("SM_Fan") & 7})
            m_listTunnelobj2.Add(m_listIntNOFRelayForType(SmartType.HOOD_FLOOR_HOOD_8), m_listStrTunnelNoTriacSmart8)
            m_listStrTunnelNoTriacSmart10.AddRange({Language("SM_None"), Language("SM_VarFan") & 1, Language("SM_VarFan") & 2, Language("SM_MVFan") & 1, Language("SM_MVFan") & 2, Language("SM_Fan") & 3, Language("SM_Fan") & 4, Language("SM_Fan") & 5, Language("SM_Fan") & 6, Language("SM_Fan") & 7, Language("SM_Fan") & 8, Language("SM_Fan") & 9})
            m_listTunnelobj2.Add(m_listIntNOFRelayForType(SmartType.SMART_10__SMART_14), m_listStrTunnelNoTriacSmart10)
            ' The False key holds the no-triac choices for the current version.
            m_listTunnelobj.Add(False, m_listTunnelobj2)
        Else
            ' This list has six entries instead of seven because the second variable fan is
            ' missing.
            m_listStrTunnelNoTriacSmart4.AddRange({Language("SM_None"), Language("SM_VarFan") & 1, Language("SM_MVFan") & 1, Language("SM_MVFan") & 2, Language("SM_Fan") & 3, Language("SM_Fan") & 4})
            m_listTunnelobj2.Add(m_listIntNOFRelayForType(SmartType.HOOD_FLOOR_HOOD_4), m_listStrTunnelNoTriacSmart4)
            m_listStrTunnelNoTriacSmart8.AddRange({Language("SM_None"), Language("SM_VarFan") & 1, Language("SM_MVFan") & 1, Language("SM_MVFan") & 2, Language("SM_Fan") & 3, Language("SM_Fan") & 4, Language("SM_Fan") & 5, Language("SM_Fan") & 6, Language("SM_Fan") & 7})
            m_listTunnelobj2.Add(m_listIntNOFRelayForType(SmartType.HOOD_FLOOR_HOOD_8), m_listStrTunnelNoTriacSmart8)
            m_listStrTunnelNoTriacSmart10.AddRange({Language("SM_None"), Language("SM_VarFan") & 1, Language("SM_MVFan") & 1, Language("SM_MVFan") & 2, Language("SM_Fan") & 3, Language("SM_Fan") & 4, Language("SM_Fan") & 5, Language("SM_Fan") & 6, Language("SM_Fan") & 7, Language("SM_Fan") & 8, Language("SM_Fan") & 9})
            m_listTunnelobj2.Add(m_listIntNOFRelayForType(SmartType.SMART_10__SMART_14), m_listStrTunnelNoTriacSmart10)
            m_listTunnelobj.Add(False, m_listTunnelobj2)
        End If

        ' The three curve-point labels are indexed 0 to 2 in the order added.
        m_listStrTempCurve.AddRange({Language("SM_Curve_Point0"), Language("SM_Curve_Point1"), Language("SM_Curve_Point2")})

        ' The two temperature-system labels and the two no/yes labels below are each indexed 0 and
        ' 1.
        m_listStrTemp3_In_Out.AddRange({Language("SM_Temp_Sys0"), Language("SM_Temp_Sys1")})

        m_listStrAllow_Natural.AddRange({Language("SM_NO_YES0"), Language("SM_NO_YES1")})

        ' NONE is added first for every smart type, so it is always the first analog 1 choice.
        m_listAnalog1.Add(Analog_Outputs.NONE, Language("SM_Analog1_Out0"))

        ' The branch uses the original smart type, not any other type field.
        Select Case Me.m_enumOriginalSmartType
            Case SmartType.HOOD_FLOOR_HOOD_8, SmartType.SMART_10__SMART_14
                'New order is done from version "1.5 alpha" and on. Not including in first try. no extra key is needed because the analog outputs saving so far only 4 types.
                Select Case Me.ControllerVersionMinor
                    ' Minor versions 0 to 5 give analog 2 only NONE and VAR_HEATER. Any other
                    ' value gives a third choice, VAR_FAN, between them: minor 5 yields two
                    ' entries and minor 6 yields three.
                    Case 0 To 5
                        m_listAnalog1.Add(Analog_Outputs.VAR_FAN, Language("SM_Analog1_OutNoTriac1"))
                        m_listAnalog2.Add(Analog_Outputs.NONE, Language("SM_Analog2_Out0"))
                        m_listAnalog2.Add(Analog_Outputs.VAR_HEATER, Language("SM_Analog2_Out1"))
                    ' The newer text keys are used for analog 1 as well as analog 2.
                    Case Else
                        m_listAnalog1.Add(Analog_Outputs.VAR_FAN, Language("SM_Analog1_OutNoTriacNew1"))
                        m_listAnalog2.Add(Analog_Outputs.NONE, Language("SM_Analog2_Out_New0"))
                        m_listAnalog2.Add(Analog_Outputs.VAR_FAN, Language("SM_Analog2_Out_New1"))
                        m_listAnalog2.Add(Analog_Outputs.VAR_HEATER, Language("SM_Analog2_Out_New2"))
                End Select
            ' SMART_16 and Cascade add INLET as a third analog 1 choice, and their lists do not
            ' depend on version.
            Case SmartType.SMART_16, SmartType.Cascade
                m_listAnalog1.Add(Analog_Outputs.VAR_FAN, Language("SM_Analog1_Out1"))
                m_listAnalog1.Add(Analog_Outputs.INLET, Language("SM_Analog1_Out2"))
                m_listAnalog2.Add(Analog_Outputs.NONE, Language("SM_Analog2_Out0"))
                m_listAnalog2.Add(Analog_Outputs.VAR_HEATER, Language("SM_Analog2_Out1"))
            ' Unlike the larger hood types, the analog 1 text here is the same key at every
            ' version, and only analog 2 changes with the version.
            Case SmartType.HOOD_FLOOR_HOOD_4
                m_listAnalog1.Add(Analog_Outputs.VAR_FAN, Language("SM_Analog1_OutNoTriac1"))
                Select Case Me.ControllerVersionMinor
                    Case 0 To 5
                        m_listAnalog2.Add(Analog_Outputs.NONE, Language("SM_Analog2_Out0"))
                        m_listAnalog2.Add(Analog_Outputs.VAR_HEATER, Language("SM_Analog2_Out1"))
                    Case Else
                        m_listAnalog2.Add(Analog_Outputs.NONE, Language("SM_Analog2_Out_New0"))
                        m_listAnalog2.Add(Analog_Outputs.VAR_FAN, Language("SM_Analog2_Out_New1"))
                        m_listAnalog2.Add(Analog_Outputs.VAR_HEATER, Language("SM_Analog2_Out_New2"))
                End Select
            ' Any other type gets the same lists as SMART_16 and Cascade.
            Case Else
                m_listAnalog1.Add(Analog_Outputs.VAR_FAN, Language("SM_Analog1_Out1"))
                m_listAnalog1.Add(Analog_Outputs.INLET, Language("SM_Analog1_Out2"))
                m_listAnalog2.Add(Analog_Outputs.NONE, Language("SM_Analog2_Out0"))
                m_listAnalog2.Add(Analog_Outputs.VAR_HEATER, Language("SM_Analog2_Out1"))
        End Select

        ' The two digital labels are indexed 0 and 1.
        m_listStrm_Digital.AddRange({Language("SM_Digital0"), Language("SM_Digital1")})

        ' The four pot labels are indexed 0 to 3.
        m_listStrm_Pot.AddRange({Language("SM_Pot0"), Language("SM_Pot1"), Language("SM_Pot2"), Language("SM_Pot3")})

        ' The eight history-resolution labels are indexed 0 to 7.
        m_listStrm_History.AddRange({Language("SM_Hist_Res0"), Language("SM_Hist_Res1"), Language("SM_Hist_Res2"), Language("SM_Hist_Res3"), Language("SM_Hist_Res4"), Language("SM_Hist_Res5"), Language("SM_Hist_Res6"), Language("SM_Hist_Res7")})

        ' This reuses the same no/yes texts as the natural-allow list.
        m_listStrm_Empty_House.AddRange({Language("SM_NO_YES0"), Language("SM_NO_YES1")})

        ' These are the last of the plain two-entry label lists, indexed 0 and 1.
        m_listStrTempUnit.AddRange({Language("SM_Temp_Unit0"), Language("SM_Temp_Unit1")})
        m_listStrVarFanBy.AddRange({Language("SM_VarFanBy0"), Language("SM_VarFanBy1")})

    End Sub

End Class
