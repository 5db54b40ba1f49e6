' Two settings tables built on cTable, each exchanging one fixed record with the device under its
' own command ID and showing it as a two-column grid of label and value. CopyData moves the
' record's fields through conv_buf in a fixed order, and SetRowsAndColsNum sizes the grid.
' ConvertDataFromStructureToDataTable then fills the grid from the record, ValueValidation checks
' each edited cell, and UpdateStruct writes the edited cells back into the record. Only
' Table_Version 1 is handled; for any other version these methods do nothing. The min/max table's
' row count and layout depend on ControlMode.MinMaxLevel, so that mode must not change between
' sizing, filling and reading back.
Option Explicit On
Imports DalnoMex
Imports System.Windows.Forms

''' <summary>
''' Holds the high/low level delays, the software differential and a choice byte; rows 2 and 3
''' appear only in the level-control modes tested below.
''' </summary>
Public Class Sys_MinMaxLevel
    Inherits SolnoLio.cTable

    ''' <summary>
    ''' Both fields stay Nothing until InitializeTable finds a matching object in RelatedObjects, so
    ''' InitializeTable must run before any other member here.
    ''' </summary>
    Private m_objSys_MinMaxLevel_Struct As Sys_MinMaxLevel_Struct
    Private m_objControlMode As ControlMode

    Public Sub New()
        ' Command ID the base class uses to address this table's record on the device.
        m_intTableCommandID = &H6D
        Me._ShowColumnsHeader = False
        Me.m_strTableName = ""
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Objects are matched by runtime type name, so if two objects of the same type are
        ' supplied, the later one in the list is kept.
        For i As Integer = 0 To Me._RelatedObjects.Count - 1
            Select Case Me._RelatedObjects(i).GetType().Name
                Case "Sys_MinMaxLevel_Struct"
                    Me.m_objSys_MinMaxLevel_Struct = CType(Me._RelatedObjects(i), Sys_MinMaxLevel_Struct)
                Case "ControlMode"
                    Me.m_objControlMode = CType(Me._RelatedObjects(i), ControlMode)
            End Select
        Next

    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)

        Select Case Me.Table_Version
            Case 1
                Me.CopyDataVer1(data_direction)
            Case Else

        End Select


    End Sub
    ''' <summary>
    ''' Each call moves one field at the shared conv_buf position, so the order of these calls is
    ''' the record layout. MM_Dummy keeps its slot even though no grid row shows it.
    ''' </summary>
    Private Sub CopyDataVer1(data_direction As DataDirection)
        Dim size As Integer = 1
        ElementConverter(Me.conv_buf, Me.m_objSys_MinMaxLevel_Struct.Temp_Choice, data_direction, size, Me.IsBigEndian)
        ElementConverter(Me.conv_buf, Me.m_objSys_MinMaxLevel_Struct.MM_Dummy, data_direction, size, Me.IsBigEndian)
        ElementConverter(Me.conv_buf, Me.m_objSys_MinMaxLevel_Struct.High_Level_Delay, data_direction, size, Me.IsBigEndian)
        ElementConverter(Me.conv_buf, Me.m_objSys_MinMaxLevel_Struct.Low_Level_Delay, data_direction, size, Me.IsBigEndian)
        ElementConverter(Me.conv_buf, Me.m_objSys_MinMaxLevel_Struct.Soft_Diff, data_direction, size, Me.IsBigEndian)
    End Sub
    ''' <summary>
    ''' For versions other than 1, nothing is returned, so the caller gets the Boolean default,
    ''' False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Select Case Me.Table_Version
            Case 1
                Return Me.DisplayDataGridVer1(dg_display)
            Case Else

        End Select

    End Function
    ''' <summary>
    ''' Rows 0 and 1 (delays) are shown as whole numbers. Row 2 (differential) gets one decimal
    ''' place only in the two modes that show it.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.CellFormat(0, 1) = "{0:0}"
        dg_display.CellFormat(1, 1) = "{0:0}"

        With Me.m_objControlMode
            Select Case .MinMaxLevel
                ' Only the exact sum of both flags matches. A mode holding just one of them falls
                ' through, and the table then stays at the two delay rows.
                Case modConsts.LevelControl.MinMaxSoftware + modConsts.LevelControl.MinMaxSuply
                    dg_display.CellPresentation(3, 1) = New DataGridViewComboBoxCell()
                    ' The two language keys end in 0 and 1, the same suffixes UpdateDataGridVer1
                    ' builds from Temp_Choice to select the shown entry.
                    dg_display.ComboCellList(3, 1) = Me.Language("PPE_Min_Max_Combo0")
                    dg_display.ComboCellList(3, 1) = Me.Language("PPE_Min_Max_Combo1")
                    dg_display.CellFormat(2, 1) = "{0:0.0}"
                Case modConsts.LevelControl.SupplySoftMinMax
                    dg_display.CellFormat(2, 1) = "{0:0.0}"
            End Select
        End With
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        Select Case Me.Table_Version
            Case 1
                m_intTableTotalColumns = 2
                With Me.m_objControlMode
                    Select Case .MinMaxLevel
                        ' Four rows are delays plus differential plus choice, three rows are
                        ' delays plus differential, and two rows are the delays alone. These
                        ' counts must match the rows written in UpdateDataGridVer1.
                        Case modConsts.LevelControl.MinMaxSoftware + modConsts.LevelControl.MinMaxSuply
                            m_intTableTotalRows = 4
                        Case modConsts.LevelControl.SupplySoftMinMax
                            m_intTableTotalRows = 3
                        Case Else
                            m_intTableTotalRows = 2
                    End Select
                End With
            Case Else

        End Select

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Select Case Me.Table_Version
            Case 1
                Call Me.UpdateDataGridVer1(dg_table)
            Case Else

        End Select

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        With Me.m_objControlMode
            ' Labels use keys offset by 14, so a four-row table reads PPE_Set_Point15 through
            ' PPE_Set_Point18, and a two-row table reads only 15 and 16.
            For i As Integer = 1 To Me.m_intTableTotalRows
                dg_table(i - 1, 0) = Me.Language("PPE_Set_Point" & CStr(i + 14))
            Next
            dg_table(0, 1) = Me.m_objSys_MinMaxLevel_Struct.High_Level_Delay
            dg_table(1, 1) = Me.m_objSys_MinMaxLevel_Struct.Low_Level_Delay
            Select Case .MinMaxLevel
                Case modConsts.LevelControl.MinMaxSoftware + modConsts.LevelControl.MinMaxSuply
                    ' The stored differential goes through DiffToView for display.
                    ' UpdateStructVer1 reverses this with DiffToTransmit.
                    dg_table(2, 1) = Me.DiffToView(Me.m_objSys_MinMaxLevel_Struct.Soft_Diff)
                    ' A Temp_Choice of 1 shows the text for key PPE_Min_Max_Combo1, which is the
                    ' second combo entry added in DisplayDataGridVer1.
                    dg_table(3, 1) = Me.Language("PPE_Min_Max_Combo" & CStr(Me.m_objSys_MinMaxLevel_Struct.Temp_Choice))
                Case modConsts.LevelControl.SupplySoftMinMax
                    dg_table(2, 1) = Me.DiffToView(Me.m_objSys_MinMaxLevel_Struct.Soft_Diff)
            End Select
            ' Called after every cell is filled, so help_array has values that ValueValidation can
            ' restore when an edit is rejected.
            Call UpdateHelpArray(dg_table)
        End With

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Me.Table_Version
            Case 1
                Call Me.UpdateStructVer1(dg_table, dg_display)
            Case Else

        End Select

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        With Me.m_objControlMode
            ' Delays are read back as Short. ValueValidation has already held rows 0 and 1 to
            ' 10..300.
            Me.m_objSys_MinMaxLevel_Struct.High_Level_Delay = CShort(dg_table(0, 1))
            Me.m_objSys_MinMaxLevel_Struct.Low_Level_Delay = CShort(dg_table(1, 1))
            Select Case .MinMaxLevel
                Case modConsts.LevelControl.MinMaxSoftware + modConsts.LevelControl.MinMaxSuply
                    Me.m_objSys_MinMaxLevel_Struct.Soft_Diff = Me.DiffToTransmit(CSng(dg_table(2, 1)))
                    ' The choice is read from the display grid's combo cell, not from dg_table.
                    Me.m_objSys_MinMaxLevel_Struct.Temp_Choice = CByte(dg_display.Item(3, 1))
                Case modConsts.LevelControl.SupplySoftMinMax
                    Me.m_objSys_MinMaxLevel_Struct.Soft_Diff = Me.DiffToTransmit(CSng(dg_display.Item(2, 1)))
            End Select
        End With
    End Sub


    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        Select Case Me.Table_Version
            Case 1
                Call Me.ValueValidationVer1(row_num, col_num, dg_table)
            Case Else

        End Select

    End Sub

    Private Sub ValueValidationVer1(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        Dim min As Object = 0
        Dim max As Object = 0
        Dim vali As Object = dg_table(row_num, col_num)
        Select Case row_num
            ' Row 3 is the combo cell; its value comes from the list, so it skips the numeric
            ' checks.
            Case 3
                Exit Sub
        End Select

        ' An emptied cell gets back its last accepted value from help_array.
        If vali.ToString() = "" Then
            dg_table(row_num, col_num) = Me.help_array(row_num, col_num)
            Exit Sub
        End If

        ' Or evaluates both sides, so CheckMinus runs even when the text is not numeric. Failing
        ' either test restores the previous value.
        If Not (CheckMinus(vali)) Or Not IsNumeric(vali) Then
            dg_table(row_num, col_num) = Me.help_array(row_num, col_num)
            Exit Sub
        End If


        ' Bounds for row 2 are converted with DiffToView, so they are in the same display units as
        ' the cell. Example: typing 5 in row 0 fails the 10..300 check, the message shows 10 and
        ' 300, and the old value comes back.
        Select Case row_num
            Case 0, 1
                min = 10
                max = 300
            Case 2
                min = Me.DiffToView(0.0F)
                max = Me.DiffToView(50.0F)
            Case Else
        End Select

        If Not (CheckMinMaxValue(vali, min, max)) Then
            Call ShowMinMaxMsg(CStr(Me.Language("PPE_Message3")), min, max)
            dg_table(row_num, col_num) = Me.help_array(row_num, col_num)
        Else
            ' An accepted value becomes the new restore point for later rejected edits.
            Me.help_array(row_num, col_num) = vali
        End If

    End Sub

End Class

''' <summary>
''' Humidity hysteresis plus two heater differentials, shown as three fixed rows. The record is set
''' through the hum field, as there is no InitializeTable override here.
''' </summary>
Public Class Sys_Humidity
    Inherits SolnoLio.cTable

    ''' <summary>
    ''' Friend so that code in the same assembly can fill or read the record directly around
    ''' CopyData and UpdateStruct.
    ''' </summary>
    Friend hum As Sys_Humidity_struct

    Public Sub New()
        m_intTableCommandID = &H6C
        Me._ShowColumnsHeader = False
        Me.m_strTableName = ""
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)

        Select Case Me.Table_Version
            Case 1
                Me.CopyDataVer1(data_direction)
            Case Else

        End Select


    End Sub
    ''' <summary>
    ''' Four fields are transferred in this order. Humidity_Below_heat moves with the record but has
    ''' no grid row, so it passes through unchanged by edits.
    ''' </summary>
    Private Sub CopyDataVer1(data_direction As DataDirection)
        Dim size As Integer = 1
        ElementConverter(Me.conv_buf, Me.hum.Humidity_Hyst, data_direction, size, Me.IsBigEndian)
        ElementConverter(Me.conv_buf, Me.hum.Humidity_Below_heat, data_direction, size, Me.IsBigEndian)
        ElementConverter(Me.conv_buf, Me.hum.Out_T_Heater_Diff, data_direction, size, Me.IsBigEndian)
        ElementConverter(Me.conv_buf, Me.hum.Stop_Heater_Diff, data_direction, size, Me.IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Select Case Me.Table_Version
            Case 1
                Return Me.DisplayDataGridVer1(dg_display)
            Case Else

        End Select

    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        ' Rows 1 and 2 hold differentials and get one decimal place. Row 0, the hysteresis, is
        ' left unformatted.
        dg_display.CellFormat(1, 1) = "{0:0.0}"
        dg_display.CellFormat(2, 1) = "{0:0.0}"

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        Select Case Me.Table_Version
            Case 1
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 3
            Case Else

        End Select

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Select Case Me.Table_Version
            Case 1
                Call Me.UpdateDataGridVer1(dg_table)
            Case Else

        End Select

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        For i As Integer = 1 To Me.m_intTableTotalRows
            ' The key offset is 19, so rows 0..2 are labelled PPE_Set_Point20 through
            ' PPE_Set_Point22.
            dg_table(i - 1, 0) = Me.Language("PPE_Set_Point" & CStr(i + 19))
        Next
        dg_table(0, 1) = Me.hum.Humidity_Hyst

        dg_table(1, 1) = Me.DiffToView(Me.hum.Out_T_Heater_Diff)
        dg_table(2, 1) = Me.DiffToView(Me.hum.Stop_Heater_Diff)
        Call UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Me.Table_Version
            Case 1
                Call Me.UpdateStructVer1(dg_table, dg_display)
            Case Else

        End Select

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' CByte fits because validation limits row 0 to 1..10.
        Me.hum.Humidity_Hyst = CByte(dg_table(0, 1))
        ' Both differentials go back through DiffToTransmit, which mirrors the DiffToView used
        ' when filling the grid.
        Me.hum.Out_T_Heater_Diff = Me.DiffToTransmit(CSng(dg_table(1, 1)))
        Me.hum.Stop_Heater_Diff = Me.DiffToTransmit(CSng(dg_table(2, 1)))
    End Sub


    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        Select Case Me.Table_Version
            Case 1
                Call Me.ValueValidationVer1(row_num, col_num, dg_table)
            Case Else

        End Select

    End Sub

    Private Sub ValueValidationVer1(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        Dim min As Object = 0
        Dim max As Object = 0
        Dim vali As Object = dg_table(row_num, col_num)

        If vali.ToString() = "" Then
            dg_table(row_num, col_num) = Me.help_array(row_num, col_num)
            Exit Sub
        End If

        If Not (CheckMinus(vali)) Or Not IsNumeric(vali) Then
            dg_table(row_num, col_num) = Me.help_array(row_num, col_num)
            Exit Sub
        End If


        ' There is no Case Else: a row outside 0..2 would keep min and max at 0. Row 2 is the only
        ' range here that allows a negative value, down to DiffToView(-5.5).
        Select Case row_num
            Case 0
                min = 1
                max = 10
            Case 1
                min = Me.DiffToView(0.0F)
                max = Me.DiffToView(55.5F)
            Case 2
                min = Me.DiffToView(-5.5F)
                max = Me.DiffToView(20.0F)
        End Select

        ' On rejection, the message shows the bounds in display units and the cell returns to its
        ' help_array value; otherwise the new value is stored as the restore point.
        If Not (CheckMinMaxValue(vali, min, max)) Then
            Call ShowMinMaxMsg(CStr(Me.Language("PPE_Message3")), min, max)
            dg_table(row_num, col_num) = Me.help_array(row_num, col_num)
        Else
            Me.help_array(row_num, col_num) = vali
        End If

    End Sub

End Class
