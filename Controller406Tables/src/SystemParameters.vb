' Extends the 405 controller's system-parameter tables for this model.
' SystemParameters.InitializeTable binds each related table object to a field by its runtime type
' name and then builds the active-feeder list from the silo count. PrepareGridForDisplay later
' fills each combo row's choices from those objects and lists. The remaining classes override how
' relay codes are listed and named for lights, the attic stop fan, the second pressure fan and
' nipple flushing.
Option Strict Off

Imports System.Runtime.InteropServices
Imports DalnoMex
Imports Controller_403_Tables
Imports Controller_405_Tables


Public Class SystemParameters
    Inherits Controller_405_Tables.SystemParameters

    Protected m_objSys_VariabletHeaters As Sys_VariabletHeaters

    Public Overloads Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Matching uses the short type name, so the classes in this file, which keep their base
        ' classes' names, fill the same fields as the base versions.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            With _RelatedObjects.Item(i)
                Select Case .GetType.Name
                    Case "Sys_Temp_Curve" : m_objSys_Temp_Curve = _RelatedObjects.Item(i)
                    ' Linking the radiant heaters into the temperature curve needs
                    ' m_objSys_Temp_Curve already set, either by the base call or by an earlier
                    ' Sys_Temp_Curve entry in the list.
                    Case "Sys_RadiantHeaters" : m_objSys_RadiantHeaters = _RelatedObjects.Item(i) : m_objSys_Temp_Curve.RadiantHeatersSetPointTable = m_objSys_RadiantHeaters
                    Case "Sys_VariabletHeaters" : m_objSys_VariabletHeaters = _RelatedObjects.Item(i)
                    Case "Sys_VentilationLevels" : m_objSys_VentilationLevels = _RelatedObjects.Item(i)
                    Case "Sys_StirFan" : m_objSys_StirFan = _RelatedObjects.Item(i)
                    Case "Sys_StaticPressure" : m_objSys_StaticPressure = _RelatedObjects.Item(i)
                    Case "Sys_CoolPad" : m_objSys_CoolPad = _RelatedObjects.Item(i)
                    Case "Sys_Foggers" : m_objSys_Foggers = _RelatedObjects.Item(i)
                    Case "Sys_Humidity" : m_objSys_Humidity = _RelatedObjects.Item(i)
                    Case "Sys_SoftMinMaxLevel" : m_objSys_SoftMinMaxLevel = _RelatedObjects.Item(i)
                    Case "Sys_VentAndCurtainLevels" : m_objSys_VentAndCurtainLevels = _RelatedObjects.Item(i)
                    Case "Sys_Light" : m_objSys_Light = _RelatedObjects.Item(i)
                    Case "FeedQuantityUpdate" : m_objFeedQuantityUpdate = _RelatedObjects.Item(i)
                    Case "ActiveSilo" : m_objActiveSilo = _RelatedObjects.Item(i)
                    Case "Sys_EmergencySet" : m_objSys_EmergencySet = _RelatedObjects.Item(i)
                    Case "Sys_Alarm_Setting" : m_objSys_Alarm_Setting = _RelatedObjects.Item(i)
                    Case "Sys_MinimumVentTimer" : m_objSys_MinimumVentTimer = _RelatedObjects.Item(i)
                    Case "Sys_CO2" : m_objSys_CO2 = _RelatedObjects.Item(i)
                    Case "Sys_WaterAndFeed" : m_objSys_WaterAndFeed = _RelatedObjects.Item(i)
                    Case "Sys_STDFoggers" : m_objSys_STDFoggers = _RelatedObjects.Item(i)
                    Case "Sys_STDVar_Speed" : m_objSys_STDVar_Speed = _RelatedObjects.Item(i)
                End Select
            End With
        Next
        ' The feeder list starts with three entries: the PP_Both text, then bins 1 and 2. The next
        ' line needs a FeedQuantityUpdate object among the related objects.
        m_strListActiveFeeder.AddRange(New String() {Language.Item("PP_Both"), Language.Item("PP_ActiveFeedBin") & "1", Language.Item("PP_ActiveFeedBin") & "2"})
        m_objFeedQuantityUpdate.SetNumberOfSilos = m_intNumberOfSilos
        ' With four silos the list grows to five entries and its first entry becomes the PP_All
        ' text; with any other count it keeps three.
        If m_intNumberOfSilos = 4 Then
            m_strListActiveFeeder.AddRange(New String() {Language.Item("PP_ActiveFeedBin") & "3", Language.Item("PP_ActiveFeedBin") & "4"})
            m_strListActiveFeeder(0) = Language.Item("PP_All")
        End If
    End Sub

    Overloads Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim combo_row As combo_def

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
        For i As Integer = 0 To combo_rows.Count - 1
            combo_row = combo_rows.Item(i)
            dg_display.CellPresentation(combo_row.grid_row, 1) = New DataGridViewComboBoxCell
        Next
        For i As Integer = 0 To combo_rows.Count - 1
            combo_row = combo_rows.Item(i)
            Dim relay_num As Relays = Relays.NONE
            ' The loop runs from 0 through nof_combo_rows inclusive, so each row offers up to
            ' nof_combo_rows + 1 entries.
            For j As Integer = 0 To combo_row.nof_combo_rows
                Select Case combo_row.name
                    Case "RelayCode_"
                        ' Entry 0 is the name of relay code 0; later entries start from
                        ' Relays.TUN_FAN1, with relay_num passed through increase for each one.
                        If j > 0 Then
                            If relay_num = Relays.NONE Then
                                relay_num = Relays.TUN_FAN1
                            End If
                            dg_display.ComboCellList(combo_row.grid_row, 1) = Me.GetRelayLanguageString(increase(relay_num))
                        Else
                            dg_display.ComboCellList(combo_row.grid_row, 1) = Me.GetRelayLanguageString(0)
                        End If
                    Case "FeedCycle"
                        ' Feed cycle entries stop at NofFeedCycleOptions, so this list can be
                        ' shorter than nof_combo_rows + 1.
                        If j < m_objSys_WaterAndFeed.NofFeedCycleOptions Then
                            dg_display.ComboCellList(combo_row.grid_row, 1) = m_objSys_WaterAndFeed.FeedCycleOptions(j)
                        End If
                    Case "Sys_Light_Struct.Signal"
                        Dim str As String = Me.GetRelayLanguageString(increase(relay_num))
                        dg_display.ComboCellList(combo_row.grid_row, 1) = str
                        ' Once relay_num - 1 is zero, relay_num moves to Relays.LIGHT1, so later
                        ' signal entries continue from the light relays.
                        If relay_num - 1 = 0 Then
                            relay_num = Relays.LIGHT1
                        End If
                    ' This indexes m_strListActiveFeeder directly, so nof_combo_rows must stay
                    ' below that list's count of three or five.
                    Case "PP_ActiveFeedBin" : dg_display.ComboCellList(combo_row.grid_row, 1) = m_strListActiveFeeder(j)
                    Case "PP_Out_In" : dg_display.ComboCellList(combo_row.grid_row, 1) = m_listStrInOutAtticText(j)
                    Case Else
                        ' Other rows read language keys formed from the row name plus the entry
                        ' index, such as name0, name1 and so on.
                        dg_display.ComboCellList(combo_row.grid_row, 1) = Language.Item(combo_row.name & j.ToString)
                End Select
            Next
        Next
        ' Header rows are marked in column 0, and rows listed in Decimal_rows get one decimal
        ' place in column 1.
        For i As Integer = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list.Item(i), 0)
        Next
        For i As Integer = 0 To Decimal_rows.Count - 1
            dg_display.CellFormat(Decimal_rows.Item(i), 1) = "{0:0.0}"
        Next
        Return True
    End Function

End Class

Public Class Sys_Light
    Inherits Controller_405_Tables.Sys_Light

    ''' <summary>
    ''' Replaces the inherited light choices with the PP_None text followed by the names of relay
    ''' codes 148 through 151, giving five entries.
    ''' </summary>
    Public Overloads Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_strListLightsComboText.Clear()
        m_strListLightsComboText.AddRange(New String() {Language.Item("PP_None"), Me.GetRelayLanguageString(148), _
                                                        Me.GetRelayLanguageString(149), Me.GetRelayLanguageString(150), _
                                                        Me.GetRelayLanguageString(151)})
    End Sub

End Class

Public Class Sys_VentAndCurtainLevels
    Inherits Controller_405_Tables.Sys_VentAndCurtainLevels

    ''' <summary>
    ''' A stored value of 0 maps to Relays.NONE, and any positive value k maps to
    ''' Relays.RADIANT16IGNITION + k, so 1 names the code just after RADIANT16IGNITION.
    ''' </summary>
    Protected Overrides Function GetAtticStopFanDeviceString() As String
        Dim relay_num As Relays = Relays.NONE
        If m_structSysCurtain.Attic_Stop_Fan > 0 Then
            relay_num = Relays.RADIANT16IGNITION
        End If
        relay_num += CShort(m_structSysCurtain.Attic_Stop_Fan)
        Return Me.GetRelayLanguageString(relay_num)
    End Function

    ''' <summary>
    ''' The combo lists relay code 0 first, then every code from Relays.TUN_FAN1 up to 94.
    ''' </summary>
    Protected Overrides Sub SetAtticStopFanDeviceCombo(ByVal AtticStopFanRow As Integer, ByRef dg_display As datagridDisplay)
        dg_display.ComboCellList(AtticStopFanRow, 1) = Me.GetRelayLanguageString(0)
        For i As Relays = Relays.TUN_FAN1 To 94
            dg_display.ComboCellList(AtticStopFanRow, 1) = Me.GetRelayLanguageString(i)
        Next
    End Sub
End Class

Public Class Sys_StaticPressure
    Inherits Controller_405_Tables.Sys_StaticPressure

    ''' <summary>
    ''' This uses the same mapping as the attic stop fan: 0 gives Relays.NONE, and k &gt; 0 gives
    ''' Relays.RADIANT16IGNITION + k.
    ''' </summary>
    Protected Overrides Function Get2ndPressureString() As String
        Dim relay_num As Relays = Relays.NONE
        If m_structSysPressure.SecondPressureFan > 0 Then
            relay_num = Relays.RADIANT16IGNITION
        End If
        relay_num += CShort(m_structSysPressure.SecondPressureFan)
        Return Me.GetRelayLanguageString(relay_num)
    End Function

    ''' <summary>
    ''' The second pressure fan combo always sits in grid row 10 and lists relay code 0, then
    ''' TUN_FAN1 through 94.
    ''' </summary>
    Protected Overrides Sub SetScondPressureDeviceCombo(ByRef dg_display As datagridDisplay)
        dg_display.ComboCellList(10, 1) = Me.GetRelayLanguageString(0)
        For i As Relays = Relays.TUN_FAN1 To 94
            dg_display.ComboCellList(10, 1) = Me.GetRelayLanguageString(i)
        Next
    End Sub
End Class

Public Class Sys_NippleFlushing
    Inherits Controller_405_Tables.Sys_NippleFlushing

    ''' <summary>
    ''' The setter ignores the assigned value and always stores the PP_Flushing_Order0 text.
    ''' </summary>
    Overrides Property TableCaption() As String
        Get
            Return m_strTableCaption
        End Get
        Set(ByVal Value As String)
            m_strTableCaption = Language.Item("PP_Flushing_Order0")
        End Set
    End Property

    ''' <summary>
    ''' Fills rows 0 and 1 with --- in every column and then writes labels in column 0. For relay
    ''' codes 165 to 174, column j (1 to 10) is filled only when that code is in _RelaysLayout, so
    ''' absent codes keep --- there.
    ''' </summary>
    Overrides Sub UpdateDataGridVer7(ByRef dg_table As datagridTable)
        For i As Integer = 0 To m_intTableTotalColumns - 1
            dg_table.Item(0, i) = "---"
            dg_table.Item(1, i) = "---"
        Next
        dg_table.Item(0, 0) = Language.Item("PP_Nipple_Set0")
        dg_table.Item(1, 0) = Language.Item("PP_Nipple_Set1")
        Dim j As Integer = 1
        For i As Integer = 165 To 174
            ' Utilities.SearchedValue is shared state read by FindItemInArray, so it must be set
            ' before each Array.Exists call.
            Utilities.SearchedValue = i
            If Array.Exists(_RelaysLayout, AddressOf Utilities.FindItemInArray) Then
                dg_table.Item(0, j) = j
                dg_table.Item(1, j) = m_structNippleFlush.Order(j - 1)
            End If
            ' j advances even when a code is absent, keeping each code in a fixed column: code 167
            ' always uses column 3 and Order(2).
            j += 1
        Next
        ' Snapshots the filled grid into help_array for later validation.
        Call Me.UpdateHelpArray(dg_table)
    End Sub
End Class
