' Keeps a ventilation controller's control-mode settings in one structure and lets the user edit
' them in a two-column grid. CopyData moves the settings between that structure and the raw buffer
' conv_buf. DisplayDataGridVer5 and UpdateDataGridVer5 fill the grid from the structure, and
' UpdateStructVer5 reads the grid back into it. The rows shown depend on m_enumVentMode: RVT_1C
' uses four rows, any other mode uses six. Only table versions 5 and above are handled; for older
' versions each override does nothing.
Imports DalnoMex
Imports SolnoLio
Imports Ralsator.modConsts
Imports System.Runtime.InteropServices

Public Class ControlMode
    Inherits cPlatinumTable

    ''' <summary>
    ''' Holds the seven settings; CopyData fills it from or writes it to conv_buf, and the grid
    ''' methods read and write it.
    ''' </summary>
    Private control_mode As ControlMode_Struct

    ''' <summary>
    ''' These two lists are parallel and both are indexed by control_mode.Min_Max, so a Min_Max
    ''' outside 0 to 2 throws when either list is indexed.
    ''' </summary>
    Private LevelControlStrings As New List(Of String)({"LevelControlByDays", "LevelControlByTime", "LevelControlSoftMin"})
    Private Level_Control As New List(Of LevelControl)({DalnoMex.LevelControl.CM_ByDay, DalnoMex.LevelControl.CM_ByTime, DalnoMex.LevelControl.CM_SoftMin})

    Const ByDaysCurveIndex As Short = 1


#Region "Class Properties"

    ''' <summary>
    ''' Maps the stored index through Level_Control, e.g. Min_Max 1 gives CM_ByTime.
    ''' </summary>
    Public ReadOnly Property MinMaxLevel() As LevelControl
        Get
            Return Level_Control(control_mode.Min_Max)
        End Get
    End Property

    Public ReadOnly Property EmptyHouseMode() As Byte
        Get
            Return control_mode.Empty_House
        End Get
    End Property

#End Region

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 43
        _ShowColumnsHeader = False

        m_strTableName = "TableName_ControlMode"

        ' This parameter set has ENABLE/DISABLE option in "SEND TO PARAMETER SET"
        enable_send_to = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    ''' <summary>
    ''' Convert the byte buffer to class fields or class fields to byte buffer
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Version 5 and every later version share one layout; for older versions the structure is
        ' left unchanged.
        If Me.Table_Version = 5 Or Me.Table_Version >= 6 Then
            CopyDataVer5(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer5(ByVal data_direction As DataDirection)
        Dim ind As Integer

        ' The same ind is handed to every call, so the order of the calls below fixes the field
        ' order in conv_buf for both directions; reordering or inserting a call shifts every later
        ' field.
        ind = 1

        ElementConverterA(conv_buf, control_mode.House_Mode, data_direction, ind)
        ElementConverterA(conv_buf, control_mode.Temp_Curve, data_direction, ind)
        ElementConverterA(conv_buf, control_mode.Min_Vent, data_direction, ind)
        ElementConverterA(conv_buf, control_mode.Ntrl_Vent, data_direction, ind)
        ElementConverterA(conv_buf, control_mode.Tunnel, data_direction, ind)
        ElementConverterA(conv_buf, control_mode.Min_Max, data_direction, ind)
        ElementConverterA(conv_buf, control_mode.Empty_House, data_direction, ind)

        ' This casts the raw Min_Max number, while UpdateVariables maps it through the
        ' Level_Control list.
        m_enumLevelControl = CType(control_mode.Min_Max, LevelControl)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' For older versions the function falls through and returns Visual Basic's default False.
        If (Me.Table_Version = 5 Or Me.Table_Version >= 6) Then

            Return DisplayDataGridVer5(dg_display)
        Else

        End If

    End Function

    Public Function DisplayDataGridVer5(ByRef dg_display As datagridDisplay) As Boolean
        Dim mode_ind As Integer
        Dim s_mode As String

        ' Column 0 holds the fixed captions; only column 1 is editable, through combo cells.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell

        Select Case m_enumVentMode
            Case DalnoMex.VentMode.RVT_1C

                ' The option order must match the decoding in UpdateDataGridVer5: House_Mode 0 is
                ' PP_CONTROL_MODE6, and n is "PP_CONTROL_MODE1" & n.
                dg_display.ComboCellList(0, 1) = Language.Item("PP_CONTROL_MODE6")
                ' With m_intGrowingZone 3 this adds PP_CONTROL_MODE11 and PP_CONTROL_MODE12; with
                ' 1 or less the loop never runs and only the first option is offered.
                For mode_ind = 1 To m_intGrowingZone - 1
                    dg_display.ComboCellList(0, 1) = Language.Item("PP_CONTROL_MODE1" & mode_ind)
                Next
                ' These two options correspond to Empty_House 0 and 1, which UpdateDataGridVer5
                ' turns into keys by adding 4.
                dg_display.ComboCellList(1, 1) = Language.Item("PP_CONTROL_MODE14")
                dg_display.ComboCellList(1, 1) = Language.Item("PP_CONTROL_MODE15")
                dg_display.ComboCellList(2, 1) = Language.Item("PP_CONTROL_MODE10")
                dg_display.ComboCellList(2, 1) = Language.Item("PP_ONN")

                ' Listed in LevelControlStrings order so that the option position equals the
                ' Min_Max value stored for row 3.
                For Each s_mode In LevelControlStrings
                    dg_display.ComboCellList(3, 1) = Language.Item(s_mode)
                Next

            Case Else
                dg_display.ComboCellList(0, 1) = Language.Item("PP_CONTROL_MODE6")
                For mode_ind = 1 To m_intGrowingZone - 1
                    dg_display.ComboCellList(0, 1) = Language.Item("PP_CONTROL_MODE1" & mode_ind)
                Next
                dg_display.ComboCellList(1, 1) = Language.Item("PP_CONTROL_MODE14")
                dg_display.ComboCellList(1, 1) = Language.Item("PP_CONTROL_MODE15")
                dg_display.ComboCellList(2, 1) = Language.Item("PP_CONTROL_MODE10")
                dg_display.ComboCellList(2, 1) = Language.Item("PP_ONN")

                ' In this branch row 3 is Min_Vent, not level control, so Min_Max is not offered
                ' here.
                dg_display.ComboCellList(3, 1) = Language.Item("PP_CONTROL_MODE10")
                dg_display.ComboCellList(3, 1) = Language.Item("PP_ONN")

                If m_enumNaturalVentilation = YES_NO.Yes Then
                    dg_display.ComboCellList(4, 1) = Language.Item("PP_CONTROL_MODE7")
                    dg_display.ComboCellList(4, 1) = Language.Item("PP_CONTROL_MODE8")
                Else
                    ' The row still exists, but its cell is locked with no options when natural
                    ' ventilation is off.
                    dg_display.TheDataGrid.Rows(4).Cells(1).ReadOnly = True

                End If

                If m_enumTunnelVentilation = YES_NO.Yes Then
                    dg_display.ComboCellList(5, 1) = Language.Item("PP_CONTROL_MODE7")
                    dg_display.ComboCellList(5, 1) = Language.Item("PP_CONTROL_MODE8")
                Else
                    dg_display.TheDataGrid.Rows(5).Cells(1).ReadOnly = True
                End If
        End Select

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        If (Me.Table_Version = 5 Or Me.Table_Version >= 6) Then
            SetRowsAndColsNumVer5()
        End If
    End Sub

    Private Sub SetRowsAndColsNumVer5()
        m_intTableTotalColumns = 2

        ' Row counts must match the row indices used by the display, update and read-back methods:
        ' RVT_1C has no Min_Vent, natural or tunnel rows.
        Select Case m_enumVentMode
            Case DalnoMex.VentMode.RVT_1C
                m_intTableTotalRows = 4
            Case Else
                m_intTableTotalRows = 6
        End Select
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If (Me.Table_Version = 5 Or Me.Table_Version >= 6) Then
            UpdateDataGridVer5(dg_table)
        Else

        End If
    End Sub

    Private Sub UpdateDataGridVer5(ByRef dg_table As datagridTable)
        Dim II As Integer

        Select Case m_enumVentMode
            Case DalnoMex.VentMode.RVT_1C
                For II = 1 To 4
                    ' Captions PP_P_CONTROL_MODE_CAP1 to 4 go to rows 0 to 3 of column 0; the
                    ' other branch uses the PP_CONTROL_MODE_CAP prefix.
                    dg_table.AddData(Language("PP_P_CONTROL_MODE_CAP" & II), II - 1, 0)
                Next
                If (control_mode.House_Mode = 0) Then
                    dg_table.AddData(Language("PP_CONTROL_MODE6"), 0, 1)
                Else
                    dg_table.AddData(Language("PP_CONTROL_MODE1" & control_mode.House_Mode), 0, 1)
                End If

                ' Because & binds looser than +, Empty_House + 4 is computed first: 0 gives
                ' "PP_CONTROL_MODE14" and 1 gives "PP_CONTROL_MODE15".
                dg_table.AddData(Language("PP_CONTROL_MODE1" & control_mode.Empty_House + 4), 1, 1)

                If (control_mode.Temp_Curve = 0) Then
                    dg_table.AddData(Language("PP_CONTROL_MODE10"), 2, 1)
                Else
                    dg_table.AddData(Language("PP_ONN"), 2, 1)

                End If

                ' Min_Max picks the localization key directly, e.g. 2 gives "LevelControlSoftMin".
                dg_table.AddData(Language(LevelControlStrings.Item(control_mode.Min_Max)), 3, 1)

            Case Else
                For II = 1 To 6
                    dg_table.AddData(Language("PP_CONTROL_MODE_CAP" & II), II - 1, 0)
                Next
                If (control_mode.House_Mode = 0) Then
                    dg_table.AddData(Language("PP_CONTROL_MODE6"), 0, 1)
                Else
                    dg_table.AddData(Language("PP_CONTROL_MODE1" & control_mode.House_Mode), 0, 1)
                End If

                dg_table.AddData(Language("PP_CONTROL_MODE1" & control_mode.Empty_House + 4), 1, 1)

                If control_mode.Temp_Curve = 0 Then
                    dg_table.AddData(Language("PP_CONTROL_MODE10"), 2, 1)
                Else
                    dg_table.AddData(Language("PP_ONN"), 2, 1)

                End If

                If control_mode.Min_Vent = 0 Then
                    dg_table.AddData(Language("PP_CONTROL_MODE10"), 3, 1)
                Else
                    dg_table.AddData(Language("PP_ONN"), 3, 1)

                End If

                ' Ntrl_Vent 0 gives PP_CONTROL_MODE7 and 1 gives PP_CONTROL_MODE8, matching the
                ' two options offered for row 4; Tunnel on the next line works the same way for
                ' row 5.
                dg_table.AddData(Language("PP_CONTROL_MODE" & control_mode.Ntrl_Vent + 7), 4, 1)
                dg_table.AddData(Language("PP_CONTROL_MODE" & control_mode.Tunnel + 7), 5, 1)

        End Select

        ' The help array is refreshed after either branch has filled the rows.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If (Me.Table_Version = 5 Or Me.Table_Version >= 6) Then
            UpdateStructVer5(dg_table, dg_display)
        Else

        End If
    End Sub

    Public Sub UpdateStructVer5(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        Select Case m_enumVentMode
            Case DalnoMex.VentMode.RVT_1C
                ' Each cell value read through dg_display(row, 1) is assigned straight to its
                ' field, so the row order here must match the display order.
                control_mode.House_Mode = dg_display(0, 1)
                control_mode.Empty_House = dg_display(1, 1)
                control_mode.Temp_Curve = dg_display(2, 1)
                control_mode.Min_Max = dg_display(3, 1)

            Case Else
                ' Min_Max is not written in this branch, so it keeps whatever value CopyData last
                ' loaded.
                control_mode.House_Mode = dg_display(0, 1)
                control_mode.Empty_House = dg_display(1, 1)
                control_mode.Temp_Curve = dg_display(2, 1)
                control_mode.Min_Vent = dg_display(3, 1)
                control_mode.Ntrl_Vent = dg_display(4, 1)
                control_mode.Tunnel = dg_display(5, 1)

        End Select


    End Sub

    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As datagridTable)
        If (Me.Table_Version = 5 Or Me.Table_Version >= 6) Then
        Else

        End If
    End Sub

    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        ' The stored index is mapped through Level_Control before being published; Empty_House is
        ' added first and the level control second, so consumers rely on that order.
        m_enumLevelControl = CType(Level_Control(control_mode.Min_Max), LevelControl)

        VariablesList.Add(control_mode.Empty_House)
        VariablesList.Add(m_enumLevelControl)

    End Sub


End Class
