' Extends the base system-parameters table with more related-table references and with combo,
' header and decimal presentation of its grid. InitializeTable must run first: it lets the base
' class initialize, picks related table objects out of the supplied list by runtime type name, and
' builds the active-feeder choice list sized by the silo count. PrepareGridForDisplay then reads
' those references and that list to fill the combo cells of the value column, so it depends on
' initialization having run.
Imports System.Windows.Forms
Imports DalnoMex
Imports Controller_403_Tables.modConsts

Partial Public Class SystemParameters
    Inherits Controller_403_Tables.SystemParameters

    ''' <summary>
    ''' Set in InitializeTable when a related object of the matching type name is supplied; left
    ''' Nothing otherwise.
    ''' </summary>
    Protected m_objSys_STDFoggers As Sys_STDFoggers
    Protected m_objSys_STDVar_Speed As Sys_STDVar_Speed
    Protected m_objSys_Light As Sys_Light

    Sub New()
        MyBase.New()
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, _
            Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Matching uses the short runtime type name without namespace; unmatched objects are
        ' ignored, and if two objects share a name the later one wins.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "Sys_Temp_Curve"
                    m_objSys_Temp_Curve = _RelatedObjects(i)
                Case "Sys_RadiantHeaters"
                    m_objSys_RadiantHeaters = _RelatedObjects(i)
                    ' Needs m_objSys_Temp_Curve to hold an object by the time this entry is
                    ' reached, because the heaters table is handed to the temperature curve here.
                    m_objSys_Temp_Curve.RadiantHeatersSetPointTable = m_objSys_RadiantHeaters

                Case "Sys_VentilationLevels"
                    m_objSys_VentilationLevels = _RelatedObjects(i)
                Case "Sys_StirFan"
                    m_objSys_StirFan = _RelatedObjects(i)
                Case "Sys_StaticPressure"
                    m_objSys_StaticPressure = _RelatedObjects(i)
                Case "Sys_CoolPad"
                    m_objSys_CoolPad = _RelatedObjects(i)
                Case "Sys_Foggers"
                    m_objSys_Foggers = _RelatedObjects(i)
                Case "Sys_Humidity"
                    m_objSys_Humidity = _RelatedObjects(i)
                Case "Sys_SoftMinMaxLevel"
                    m_objSys_SoftMinMaxLevel = _RelatedObjects(i)
                Case "Sys_VentAndCurtainLevels"
                    m_objSys_VentAndCurtainLevels = _RelatedObjects(i)
                Case "Sys_Light"
                    m_objSys_Light = _RelatedObjects(i)
                Case "FeedQuantityUpdate"
                    m_objFeedQuantityUpdate = _RelatedObjects(i)
                Case "ActiveSilo"
                    m_objActiveSilo = _RelatedObjects(i)
                Case "Sys_EmergencySet"
                    m_objSys_EmergencySet = _RelatedObjects(i)
                Case "Sys_Alarm_Setting"
                    m_objSys_Alarm_Setting = _RelatedObjects(i)
                Case "Sys_MinimumVentTimer"
                    m_objSys_MinimumVentTimer = _RelatedObjects(i)
                Case "Sys_CO2"
                    m_objSys_CO2 = _RelatedObjects(i)
                Case "Sys_WaterAndFeed"
                    m_objSys_WaterAndFeed = _RelatedObjects(i)
                Case "Sys_STDFoggers"
                    m_objSys_STDFoggers = _RelatedObjects(i)
                Case "Sys_STDVar_Speed"
                    m_objSys_STDVar_Speed = _RelatedObjects(i)
            End Select
        Next

        ' Index 0 is the combined choice and index n is bin n, so with two silos the list holds
        ' three entries.
        m_strListActiveFeeder.AddRange(New String() {Language("PP_Both"), Language("PP_ActiveFeedBin") & "1", Language("PP_ActiveFeedBin") & "2"})

        ' Needs a FeedQuantityUpdate object among the related objects; it is used here without a
        ' check.
        m_objFeedQuantityUpdate.SetNumberOfSilos = m_intNumberOfSilos

        ' With four silos the list grows to five entries, and the first entry changes from the
        ' two-bin wording to the all-bins wording.
        If m_intNumberOfSilos = 4 Then
            'for system 4.05 only   
            m_strListActiveFeeder.AddRange(New String() {Language("PP_ActiveFeedBin") & "3", Language("PP_ActiveFeedBin") & "4"})

            m_strListActiveFeeder(0) = Language("PP_All")    'replace 'both' with 'all'
        End If
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim rw As combo_def
        Dim prev_rly As Relays

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        ' Column 0 holds the parameter names, column 1 the editable values.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        'prepare combo presentation
        For i As Integer = 0 To combo_rows.Count - 1
            rw = CType(combo_rows(i), combo_def)

            ' Every combo row gets its cell type set before any list is filled, so the list loop
            ' below writes into combo cells.
            dg_display.CellPresentation(rw.grid_row, 1) = New DataGridViewComboBoxCell
        Next

        'pepare combo values
        For i As Integer = 0 To combo_rows.Count - 1
            rw = CType(combo_rows(i), combo_def)
            ' Each combo row starts its relay sequence from NONE, so relay lists do not carry over
            ' between rows.
            prev_rly = Relays.NONE
            ' The bound is inclusive, giving nof_combo_rows + 1 candidate entries per row.
            For value As Integer = 0 To rw.nof_combo_rows
                If rw.name = "RelayCode_" Then
                    If value > 0 Then
                        ' Value 0 shows NONE; from the first nonzero value on, entries come from
                        ' increase applied to prev_rly, seeded with TUN_FAN1.
                        If prev_rly = Relays.NONE Then prev_rly = Relays.TUN_FAN1

                        dg_display.ComboCellList(rw.grid_row, 1) = GetRelayLanguageString(increase(prev_rly))
                    Else
                        dg_display.ComboCellList(rw.grid_row, 1) = GetRelayLanguageString(Relays.NONE)
                    End If

                ElseIf rw.name = "FeedCycle" Then
                    ' Values at or beyond the feed-cycle option count add no entry, so the list
                    ' can be shorter than nof_combo_rows + 1.
                    If value < m_objSys_WaterAndFeed.NofFeedCycleOptions Then
                        dg_display.ComboCellList(rw.grid_row, 1) = m_objSys_WaterAndFeed.FeedCycleOptions(value)
                    End If
                ElseIf rw.name = "Sys_Light_Struct.Signal" Then
                    Dim s As String = GetRelayLanguageString(CType(increase(prev_rly), Relays))
                    dg_display.ComboCellList(rw.grid_row, 1) = s
                    ' When prev_rly is HEAT1 it is moved to LIGHT1, so the next light signal entry
                    ' is derived from LIGHT1 rather than HEAT1.
                    If prev_rly = Relays.HEAT1 Then prev_rly = Relays.LIGHT1

                ElseIf rw.name = "PP_ActiveFeedBin" Then
                    ' value indexes the feeder list directly, so nof_combo_rows here must not
                    ' exceed the list's last index (2 with two silos, 4 with four).
                    dg_display.ComboCellList(rw.grid_row, 1) = m_strListActiveFeeder(value)

                ElseIf rw.name = "PP_Out_In" Then
                    dg_display.ComboCellList(rw.grid_row, 1) = m_listStrInOutAtticText(value)
                Else
                    'regular (language check) combo
                    dg_display.ComboCellList(rw.grid_row, 1) = Language(rw.name & CStr(value))
                End If
            Next
        Next


        'color groups with different color
        For i As Integer = 0 To header_rows_list.Count - 1
            ' Header rows are marked through column 0, the name column.
            dg_display.SetRowAsHeader(header_rows_list.Item(i), 0)
        Next

        For i As Integer = 0 To Decimal_rows.Count - 1
            ' One decimal place, so 12.34 is shown as 12.3.
            dg_display.CellFormat(Decimal_rows.Item(i), 1) = "{0:0.0}"
        Next

        ' No path returns False.
        Return True
    End Function
End Class
