''' <summary>
''' Builds and reads back a two-column control-mode settings table whose shape depends on
''' MemoryVersion. InitializeTable fills the heat-mode option list. PrepareGridForDisplay turns
''' column 1 into drop-down cells whose options are added in the same order as the codes that
''' ConvertDataFromStructureToDataTable maps from m_structControlMode. UpdateStruct copies the
''' chosen codes from the display back into that structure. Versions from 11 up add the heat-cycle
''' and heat-mode rows, so the other methods branch on the version too.
''' </summary>
Public Class ControlModePigs : Inherits ControlModeBroiler

    Dim Level_Control As List(Of DalnoMex.LevelControl)

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        ' Base initialization runs before the list is rebuilt, and Clear keeps a repeated call
        ' from appending a second copy of the options.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        HeatModeStrings.Clear()
        ' Versions 1 to 18 offer two heat modes, and any other value, including 0, also gets
        ' "Linear Valve". VarHeatMode indexes this list, so a stored 2 needs the three-entry list.
        Select Case MemoryVersion
            Case 1 To 18
                HeatModeStrings.AddRange(New String() {"Proportional", "Linear"})
            Case Else
                HeatModeStrings.AddRange(New String() {"Proportional", "Linear", "Linear Valve"})
        End Select

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        ' Row 0's two options are added in code order: Empty_House 0 shows PP_CONTROL_MODE14 and 1
        ' shows PP_CONTROL_MODE15.
        dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell
        dg_display.ComboCellList(0, 1) = Language("PP_CONTROL_MODE14")
        dg_display.ComboCellList(0, 1) = Language("PP_CONTROL_MODE15")
        dg_display.ComboCellList(1, 1) = Language("PP_CONTROL_MODE10")
        dg_display.ComboCellList(1, 1) = Language("PP_On_Off1")
        ' Options are upper-cased exactly as ConvertDataFromStructureToDataTable upper-cases the
        ' Min_Max text, so the shown value matches an option.
        For Each s As String In Me.LevelControlStrings
            dg_display.ComboCellList(2, 1) = Language(s).ToString.ToUpper
        Next
        ' Rows 3 and 4 exist only from version 11, matching SetRowsAndColsNum.
        If MemoryVersion >= 11 Then
            dg_display.ComboCellList(3, 1) = Language("PP_Yes_No0")
            dg_display.ComboCellList(3, 1) = Language("PP_Yes_No1")
            For i As Integer = 0 To Me.HeatModeStrings.Count - 1
                dg_display.ComboCellList(4, 1) = Me.HeatModeStrings(i).ToString.ToUpper
            Next
        End If
        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 2
        If MemoryVersion >= 11 Then
            m_intTableTotalRows = 5
        Else
            m_intTableTotalRows = 3
        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        ' Captions CAP2 to CAP4 go to rows 0 to 2, so i = 2 writes row 0.
        For i As Integer = 2 To 4
            dg_table.AddData(Language("PP_P_CONTROL_MODE_CAP" & i), i - 2, 0)
        Next

        Select Case MemoryVersion
            Case 1 To 10
                ' + binds tighter than &, so Empty_House 0 gives the key PP_CONTROL_MODE14 and 1
                ' gives PP_CONTROL_MODE15.
                dg_table.AddData(Language("PP_CONTROL_MODE1" & m_structControlMode.Empty_House + 4), 0, 1)

                ' Any nonzero Temp_Curve shows PP_On_Off1.
                If m_structControlMode.Temp_Curve = 0 Then
                    dg_table.AddData(Language("PP_CONTROL_MODE10"), 1, 1)

                Else
                    dg_table.AddData(Language("PP_On_Off1"), 1, 1)
                End If

                dg_table.AddData(Language(Me.LevelControlStrings(m_structControlMode.Min_Max)).ToString.ToUpper, 2, 1)
            Case Else
                dg_table.AddData(Language("PP_CONTROL_MODE1" & m_structControlMode.Empty_House + 4), 0, 1)

                If m_structControlMode.Temp_Curve = 0 Then
                    dg_table.AddData(Language("PP_CONTROL_MODE10"), 1, 1)

                Else
                    dg_table.AddData(Language("PP_On_Off1"), 1, 1)
                End If

                dg_table.AddData(Language(Me.LevelControlStrings(m_structControlMode.Min_Max)).ToString.ToUpper, 2, 1)
                dg_table.AddData(Language("PP_P_CONTROL_MODE_CAP5"), 3, 0)
                dg_table.AddData(Language("PP_P_CONTROL_MODE_CAP6"), 4, 0)

                ' Heat_Cycle 0 or 1 picks PP_Yes_No0 or PP_Yes_No1. VarHeatMode must be below
                ' HeatModeStrings.Count for this version.
                dg_table.AddData(Language("PP_Yes_No" & m_structControlMode.Heat_Cycle), 3, 1)
                dg_table.AddData(Me.HeatModeStrings(CInt(m_structControlMode.VarHeatMode)).ToString.ToUpper, 4, 1)

        End Select


        ' The help array is refreshed after every cell is set, so it holds the values just loaded.
        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Select Case MemoryVersion
            ' Older versions write only three fields, and Heat_Cycle and VarHeatMode keep whatever
            ' they held.
            Case 1 To 10

                m_structControlMode.Empty_House = dg_display.Item(0, 1)
                m_structControlMode.Temp_Curve = dg_display.Item(1, 1)
                m_structControlMode.Min_Max = dg_display.Item(2, 1)

            Case Else
                m_structControlMode.Empty_House = dg_display.Item(0, 1)
                m_structControlMode.Temp_Curve = dg_display.Item(1, 1)
                m_structControlMode.Min_Max = dg_display.Item(2, 1)
                m_structControlMode.Heat_Cycle = dg_display.Item(3, 1)
                Me.m_structControlMode.VarHeatMode = dg_display.Item(4, 1)

        End Select

    End Sub

End Class

''' <summary>
''' init sizes only MV's arrays, and TUNNEL and ATTIC are left as declared.
''' </summary>
Friend Structure STD_Pressure_Struct

    Public MV As MV_Struct
    Public TUNNEL As Tunnel_Struct
    Public ATTIC As Attic_Struct
    Sub init()
        Me.MV.init()
    End Sub

End Structure

Friend Structure MV_Struct

    Public LowTarget() As Single
    Public HighTarget() As Single
    ''' <summary>
    ''' low alarm MV after open tunnel
    ''' </summary>
    Public LowAlarm As Single
    ''' <summary>
    ''' high alarm MV after open tunnel
    ''' </summary>
    Public HighAlarm As Single

    ''' <summary>
    ''' ReDim to upper bound 1 gives each target array two zero-filled entries and discards earlier
    ''' contents.
    ''' </summary>
    Sub init()
        ReDim LowTarget(1)
        ReDim HighTarget(1)
    End Sub

End Structure
