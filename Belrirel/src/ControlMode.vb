' Maps a six-field control-mode record between the raw table buffer and a two-column, six-row
' grid, for table version 3 only; each overridden entry point checks Table_Version and does
' nothing for other versions. CopyData moves the fields in buffer order,
' ConvertDataFromStructureToDataTable shows them as localized labels, and UpdateStruct writes the
' user's choices back as bytes. The Setup found among the related objects supplies the
' growing-zone count for the house-mode combo, so InitializeTable must run before
' PrepareGridForDisplay.
Imports DalnoMex
Imports SolnoLio

Public Class ControlMode
    Inherits cTable

    ''' <summary>
    ''' Holds the record that CopyData fills from or writes to conv_buf and that the grid methods
    ''' read and update.
    ''' </summary>
    Private m_objControlMode As ControlMode_Struct

    ''' <summary>
    ''' Set by InitializeTable when a related object's runtime type name is Setup and stays Nothing
    ''' otherwise; DisplayDataGridVer3 reads GrowingZones from it.
    ''' </summary>
    Private m_objInstallSetup As Setup

    'Represent the Differences between LevelControl enum and String array
    Private m_strArrayLevelControlStrings As List(Of String) = New List(Of String)(New String() {"LevelControlByDays", "LevelControlByTime", "LevelControlSoftMin", "LevelControlWeight", "LevelControlFlexWeight"})
    ''' <summary>
    ''' Kept in the same order as the string list, so the entry at a given index in one list matches
    ''' the entry at that index in the other.
    ''' </summary>
    Private m_enumArrayLevelControl As List(Of modConsts.LevelControl) = New List(Of modConsts.LevelControl)(New modConsts.LevelControl() {modConsts.LevelControl.CM_ByDay, modConsts.LevelControl.CM_ByTime, modConsts.LevelControl.CM_SoftMin, modConsts.LevelControl.CM_ByWeight, modConsts.LevelControl.CM_ByFlexWeight})


    Public Sub New()

        m_intTableCommandID = 39
        _ShowColumnsHeader = False
        m_strTableName = "Menu_1_8P"
        Me.enable_send_to = True

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Matching uses the simple runtime type name; if several related objects are Setup, the
        ' last one in the list is kept.
        For iIndex As Integer = 0 To _RelatedObjects.Count - 1

            Select Case _RelatedObjects(iIndex).GetType().Name
                Case "Setup"
                    m_objInstallSetup = CType(_RelatedObjects(iIndex), Setup)
            End Select
        Next

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Only version 3 has a layout; for any other version the buffer and the record are left
        ' untouched.
        If (Me.Table_Version = 3) Then
            CopyDataVer3(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer3(ByVal data_direction As DataDirection)

        ' Conversion starts at element 1 of conv_buf. The six calls below run in buffer order,
        ' which is not the grid row order: Empty_House is last here but is row 1 in the grid.
        Dim element_index As Integer = 1

        Utilities.ElementConverter(conv_buf, m_objControlMode.House_Mode, data_direction, element_index, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objControlMode.Temp_Curve, data_direction, element_index, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objControlMode.Min_Vent, data_direction, element_index, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objControlMode.Min_Max_Curve, data_direction, element_index, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objControlMode.Min_Max, data_direction, element_index, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objControlMode.Empty_House, data_direction, element_index, IsBigEndian)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' For any other version no Return is reached, so the function yields False, the Boolean
        ' default.
        If Me.Table_Version = 3 Then

            Return DisplayDataGridVer3(dg_display)
        End If

    End Function

    Public Function DisplayDataGridVer3(ByRef dg_display As datagridDisplay) As Boolean

        ' Column 0 holds the row captions, so only column 1 is editable, and it is made a
        ' combo-box column.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell()

        ' The house-mode texts run from PPE_Control_Mode_H_Combo0 up to Combo(GrowingZones - 1).
        ' With 3 zones the loop assigns the Combo1 and Combo2 texts after Combo0; with 1 zone or
        ' fewer the loop does not run.
        dg_display.ComboCellList(0, 1) = Language.Item("PPE_Control_Mode_H_Combo0")

        For i As Integer = 1 To (m_objInstallSetup.GrowingZones - 1)

            dg_display.ComboCellList(0, 1) = Language.Item("PPE_Control_Mode_H_Combo" & i)

        Next

        ' Rows 1 to 4 are on/off switches and get the PPE_On_Off0 and PPE_On_Off1 texts, the same
        ' keys that UpdateDataGridVer3 builds from the stored byte.
        For j As Integer = 0 To 1

            dg_display.ComboCellList(1, 1) = Language.Item("PPE_On_Off" & j)
            dg_display.ComboCellList(2, 1) = Language.Item("PPE_On_Off" & j)
            dg_display.ComboCellList(3, 1) = Language.Item("PPE_On_Off" & j)
            dg_display.ComboCellList(4, 1) = Language.Item("PPE_On_Off" & j)

        Next

        ' Row 5 takes the five level-control texts, keys 0 to 4, the same count as the two
        ' LevelControl lists.
        dg_display.ComboCellList(5, 1) = Language.Item("PPE_Control_Mode_L_Combo0")
        dg_display.ComboCellList(5, 1) = Language.Item("PPE_Control_Mode_L_Combo1")
        dg_display.ComboCellList(5, 1) = Language.Item("PPE_Control_Mode_L_Combo2")
        dg_display.ComboCellList(5, 1) = Language.Item("PPE_Control_Mode_L_Combo3")
        dg_display.ComboCellList(5, 1) = Language.Item("PPE_Control_Mode_L_Combo4")

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        If (Me.Table_Version = 3) Then
            SetRowsAndColsNumVer3()
        End If

    End Sub

    Private Sub SetRowsAndColsNumVer3()

        ' Two columns (caption and value) by six rows, one row per field of the record.
        Me.m_intTableTotalColumns = 2
        Me.m_intTableTotalRows = 6

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If (Me.Table_Version = 3) Then
            UpdateDataGridVer3(dg_table)
        End If

    End Sub

    Private Sub UpdateDataGridVer3(ByRef dg_table As DalnoMex.datagridTable)

        ' Row captions come from keys PPE_Control_Mode0 to PPE_Control_Mode5.
        For r As Integer = 0 To Me.m_intTableTotalRows - 1

            dg_table(r, 0) = Language.Item("PPE_Control_Mode" & r)

        Next

        ' Each value is shown by appending the stored byte to a key prefix, so a House_Mode of 2
        ' is shown as the text for PPE_Control_Mode_H_Combo2. The row order here must stay in step
        ' with UpdateStructVer3.
        dg_table(0, 1) = Language.Item("PPE_Control_Mode_H_Combo" & Me.m_objControlMode.House_Mode)
        dg_table(1, 1) = Language.Item("PPE_On_Off" & Me.m_objControlMode.Empty_House)
        dg_table(2, 1) = Language.Item("PPE_On_Off" & Me.m_objControlMode.Temp_Curve)
        dg_table(3, 1) = Language.Item("PPE_On_Off" & Me.m_objControlMode.Min_Max_Curve)
        dg_table(4, 1) = Language.Item("PPE_On_Off" & Me.m_objControlMode.Min_Vent)
        dg_table(5, 1) = Language.Item("PPE_Control_Mode_L_Combo" & Me.m_objControlMode.Min_Max)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If (Me.Table_Version = 3) Then
            UpdateStructVer3(dg_table, dg_display)
        End If

    End Sub

    Public Sub UpdateStructVer3(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        ' Reads the chosen values from the display grid, not from dg_table, in the same row order
        ' as UpdateDataGridVer3. CByte throws OverflowException for a value outside 0 to 255 and
        ' fails on text that is not a number.
        Me.m_objControlMode.House_Mode = CByte(dg_display(0, 1))
        Me.m_objControlMode.Empty_House = CByte(dg_display(1, 1))
        Me.m_objControlMode.Temp_Curve = CByte(dg_display(2, 1))
        Me.m_objControlMode.Min_Max_Curve = CByte(dg_display(3, 1))
        Me.m_objControlMode.Min_Vent = CByte(dg_display(4, 1))
        Me.m_objControlMode.Min_Max = CByte(dg_display(5, 1))

    End Sub

    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As datagridTable)

    End Sub

    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        ' Only Empty_House is exposed to the shared variable list, as a boxed Byte.
        VariablesList.Add(Me.m_objControlMode.Empty_House)
    End Sub

    Public ReadOnly Property MinMaxLevel() As modConsts.LevelControl
        Get
            ' The byte is cast without a range check, so a value outside the defined LevelControl
            ' members still comes back as that number.
            Return CType(m_objControlMode.Min_Max, modConsts.LevelControl)
        End Get
    End Property

    Public ReadOnly Property EmptyHouseMode() As Byte
        Get
            Return m_objControlMode.Empty_House
        End Get
    End Property


End Class
