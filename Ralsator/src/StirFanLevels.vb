' Edits a 30-level stir fan table in which each level holds a speed value for each variable speed
' stir fan and one packed integer of per-fan working modes. InitializeTable must run first: it
' finds the existing variable speed fans, which fixes the column layout. CopyData then moves every
' level between the buffer and m_objListAllLevelsData. SetLevelDevicesData unpacks the packed
' modes into per-device arrays. The grid shows level numbers, editable speed columns and clickable
' mode-image columns; speed edits go back to the list through UpdateStruct, and mode clicks go
' back through ChangeImages.
Imports DalnoMex
Imports ZalviNo
Public Class StirFanLevels
    Inherits LevelsOfVentilation

    ''' <summary>
    ''' Stir fan relays that exist, in ascending enum order; each one gets an image column and a
    ''' slot in DeviceFanModes and DeviceID.
    ''' </summary>
    Protected m_listEnumStirFans As New System.Collections.Generic.List(Of modConsts.Relays)
    ''' <summary>
    ''' Only the variable speed outputs that exist; its count is the number of editable speed
    ''' columns.
    ''' </summary>
    Protected m_listEnumVarSpeed As New System.Collections.Generic.List(Of modConsts.Analog_Outputs)
    ''' <summary>
    ''' One flag per candidate output in the searched range, whether or not it exists, so its index
    ''' matches the index into VariableSpeedFan.
    ''' </summary>
    Protected m_ListboolExistVarSpeedFan As New System.Collections.Generic.List(Of Boolean)
    ''' <summary>
    ''' First image column: column 0 is the level number and the speed columns follow, so with two
    ''' speed fans this is 3.
    ''' </summary>
    Protected m_intImagesStartColumn As Integer
    ''' <summary>
    ''' Buffer offset at which level data starts in CopyData.
    ''' </summary>
    Protected m_intCopyDataStartIndex As Integer = 7

    ''' <summary>
    ''' The order must match the helper strings added in SetVentPanelProperties, because values 0 to
    ''' 3 index both.
    ''' </summary>
    Protected Enum StirFanWorkingMode
        None
        Cycle
        CycleOn
        CycleOff
    End Enum
    Public Sub New()
        m_intTableCommandID = 30
        _ShowColumnsHeader = True
        enable_send_to = True
        m_boolShowVentPanel = True
        m_boolShowUpLabel = True
        m_structVentPanelProperties.ShowCapacityHelper = False
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        SetVentPanelProperties()
        GetExistVarSpeedFans(modConsts.Analog_Outputs.VARIABLE_STIR_FAN_1, modConsts.Analog_Outputs.VARIABLE_STIR_FAN_2)
        ' Must follow GetExistVarSpeedFans, because it is derived from the fan count that call
        ' produces.
        m_intImagesStartColumn = m_listEnumVarSpeed.Count + 1
    End Sub
    ''' <summary>
    ''' Each level is laid out in the buffer as one byte per candidate variable speed fan, including
    ''' missing ones, followed by the packed mode integer.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim ind As Integer = m_intCopyDataStartIndex
        Dim lvl As Integer
        Dim index As Integer
        Try
            For lvl = 1 To 30 Step 1
                index = 0
                If data_direction = DalnoMex.DataDirection.Load Then
                    ' On load each level gets fresh arrays; passing Count - 1 as upper bounds
                    ' gives lengths equal to the counts.
                    m_structLevelCompleteInfo = New LevelData_Struct(m_ListboolExistVarSpeedFan.Count - 1, m_listEnumStirFans.Count - 1)
                Else
                    ' When saving, the stored levels are written out in list order, so the list
                    ' must already hold all 30 levels.
                    m_structLevelCompleteInfo = m_objListAllLevelsData.Item(lvl - 1)
                End If
                For index = 0 To m_ListboolExistVarSpeedFan.Count - 1 Step 1
                    Utilities.ElementConverterA(conv_buf, m_structLevelCompleteInfo.VariableSpeedFan(index), data_direction, ind)
                Next index
                Utilities.ElementConverterA(conv_buf, m_structLevelCompleteInfo.LevelStirFanTotalMode, data_direction, ind)
                If data_direction = DataDirection.Load Then
                    ' Unpacks the per-fan modes right after the packed integer is read, so
                    ' DeviceFanModes is ready for the grid.
                    SetLevelDevicesData(m_structLevelCompleteInfo)
                    m_objListAllLevelsData.Add(m_structLevelCompleteInfo)
                End If
            Next lvl
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Try
            Dim col As Integer
            Dim row As Integer
            Dim index As Integer
            dg_display.TheDataGrid.Visible = False
            ' Image columns are added one per existing stir fan before headers are set, so the
            ' column indexes below exist.
            AddImageAndCalculatedDataCellsToGrid(dg_display, m_listEnumStirFans.Count - 1)
            dg_display.TheDataGrid.Refresh()
            dg_display.TheDataGrid.Columns(0).ReadOnly = True
            dg_display.TheDataGrid.Columns(0).Frozen = True
            dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Level")
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
            For col = 1 To m_listEnumVarSpeed.Count Step 1
                ' The header number is the output's offset from VARIABLE_STIR_FAN_1 plus one, so
                ' VARIABLE_STIR_FAN_2 shows as 2 even when fan 1 is absent.
                dg_display.TheDataGrid.Columns(col).HeaderText = Language("StirFanLevelSpeedFan") & " - " & (CType(m_listEnumVarSpeed(col - 1), modConsts.Analog_Outputs) - modConsts.Analog_Outputs.VARIABLE_STIR_FAN_1 + 1)
                dg_display.ColumnFormat(col) = "{0:0}"
                dg_display.ColumnAlignment(col) = DataGridViewContentAlignment.MiddleCenter
                dg_display.TheDataGrid.Columns(col).Frozen = True
            Next col
            col = m_intImagesStartColumn
            For row = 0 To m_listEnumStirFans.Count - 1 Step 1
                dg_display.TheDataGrid.Columns(col).HeaderText = GetDeviceNumber(GetRelayLanguageString(CType(m_listEnumStirFans.Item(row), modConsts.Relays)))
                dg_display.ColumnAlignment(col) = DataGridViewContentAlignment.MiddleCenter
                For index = 0 To m_intTableTotalRows - 1 Step 1
                    m_structLevelCompleteInfo = m_objListAllLevelsData.Item(index)
                    dg_display.TheDataGrid.Rows(index).Cells(col) = PutImages(CType(m_structLevelCompleteInfo, LevelData_Struct).DeviceFanModes(row))
                    ' Levels at or above FirstTunnelLevel are tinted; with FirstTunnelLevel 5, row
                    ' indexes 4 to 29 get a salmon header. A value of 0 marks no tunnel levels.
                    If (m_objSysVentilationLevels.FirstTunnelLevel > 0) Then
                        Me.m_structVentPanelProperties.ShowTunnelHelper = True
                        If index + 1 >= m_objSysVentilationLevels.FirstTunnelLevel Then
                            dg_display.TheDataGrid.Rows(index).HeaderCell.Style.BackColor = Color.LightSalmon
                        End If
                    End If

                Next
                col = col + 1
            Next row
            dg_display.TheDataGrid.Visible = True

            Return True
        Catch ex As Exception
            ' Any failure returns False, and the grid may stay hidden because Visible is set back
            ' to True only on success.
            Return False
        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        Try
            m_intTableTotalRows = 30
            ' Image columns are excluded here; PrepareGridForDisplay adds them afterwards.
            m_intTableTotalColumns = m_listEnumVarSpeed.Count + 1
        Catch ex As Exception
            Throw
        End Try

    End Sub

#Region "Supportive Functions"
    Protected Overrides Sub GetActualDevices()
        ' Scans relay enum values from STIRFAN1 through 109 inclusive and keeps those RelayExist
        ' accepts, so list order follows enum order.
        For stir_fan As modConsts.Relays = modConsts.Relays.STIRFAN1 To CType(109, modConsts.Relays) Step 1
            If RelayExist(stir_fan) = True Then
                m_listEnumStirFans.Add(stir_fan)
            End If
        Next stir_fan
    End Sub
    ''' <summary>
    ''' Each stir fan's mode is taken from the packed integer by its offset from STIRFAN1, and the
    ''' results are stored at consecutive indexes 0, 1, 2 that match the image columns. Nothing is
    ''' written when GetFanMode is False.
    ''' </summary>
    Protected Overrides Sub SetLevelDevicesData(ByRef LevelCompleteInfo As Object, Optional ByVal GetFanMode As Boolean = True)
        Dim fan_device As Integer
        Dim fan_name As Integer
        Dim total_fan_mode As StirFanWorkingMode

        For fan_name = 0 To m_listEnumStirFans.Count - 1 Step 1
            If GetFanMode = True Then
                total_fan_mode = GetDeviceFanMode(LevelCompleteInfo.LevelStirFanTotalMode, CType(m_listEnumStirFans.Item(fan_name) - modConsts.Relays.STIRFAN1, Short))
                LevelCompleteInfo.DeviceFanModes(fan_device) = total_fan_mode
                LevelCompleteInfo.DeviceID(fan_device) = CType(m_listEnumStirFans.Item(fan_name), modConsts.Relays)
                fan_device = fan_device + 1
            End If
        Next fan_name
    End Sub

    ''' <summary>
    ''' A click on a mode image moves that fan to the next mode, writes the change into the packed
    ''' integer, and queues the new image for the grid to apply.
    ''' </summary>
    Protected Overrides Sub ChangeImages(ByVal GridData As GridProperties)
        Dim cellrow As Integer = GridData.EditedCellRow
        Dim cellcolumn As Integer = GridData.EditedCellColumn
        Dim fan_num As Integer = cellcolumn - m_intImagesStartColumn
        Dim new_total_fan_mode As StirFanWorkingMode
        ' The action lists are cleared first, so an ignored click leaves no stale update to apply.
        m_objTableGridEventListObject(0).ActionColumns.Clear()
        m_objTableGridEventListObject(0).ActionRows.Clear()
        CType(m_objTableGridEventListObject(0).ActionData, System.Collections.Generic.List(Of Object)).Clear()
        ' Clicks on headers, the level column or speed columns are ignored.
        If cellrow < 0 Or cellcolumn < 0 Or cellcolumn < m_intImagesStartColumn Then Exit Sub
        m_structLevelCompleteInfo = m_objListAllLevelsData.Item(GridData.EditedCellRow)
        ' The level is removed here and inserted again at the same index below, so row order is
        ' kept.
        m_objListAllLevelsData.RemoveAt(cellrow)
        new_total_fan_mode = CType(m_structLevelCompleteInfo.DeviceFanModes(fan_num), StirFanWorkingMode)
        new_total_fan_mode = new_total_fan_mode + 1
        ' Modes wrap around after the last one: CycleOff (3) plus 1 gives 4, which becomes None
        ' (0).
        If new_total_fan_mode > 3 Then
            new_total_fan_mode = StirFanWorkingMode.None
        End If
        m_structLevelCompleteInfo.DeviceFanModes(fan_num) = new_total_fan_mode
        ' The packed integer is the stored form; DeviceFanModes is derived again from it on the
        ' next line so the two agree.
        UpdateDeviceFanMode(new_total_fan_mode, (m_structLevelCompleteInfo.DeviceID(fan_num) - modConsts.Relays.STIRFAN1), m_structLevelCompleteInfo.LevelStirFanTotalMode)
        SetLevelDevicesData(CType(m_structLevelCompleteInfo, LevelData_Struct))
        m_objListAllLevelsData.Insert(cellrow, m_structLevelCompleteInfo)
        m_objTableGridEventListObject(0).ActionColumns.Add(cellcolumn)
        m_objTableGridEventListObject(0).ActionRows.Add(cellrow)
        CType(m_objTableGridEventListObject(0).ActionData, System.Collections.Generic.List(Of Object)).Add(PutImages(new_total_fan_mode))
    End Sub

    Protected Overrides Sub SetVentPanelProperties()
        ' Cleared before adding so repeated calls do not duplicate the list; the four entries are
        ' added in enum order None, Cycle, CycleOn, CycleOff.
        m_structVentPanelProperties.CycleHelperStrings.Clear()
        m_structVentPanelProperties.TunnelHelperString = Language("PP_TunnelLevel")
        m_structVentPanelProperties.CycleHelperStrings.Add(Language("PP_FanWorkingMode_None"))
        m_structVentPanelProperties.CycleHelperStrings.Add(Language("PP_FanWorkingMode_Continues"))
        m_structVentPanelProperties.CycleHelperStrings.Add(Language("PP_CycleOn"))
        m_structVentPanelProperties.CycleHelperStrings.Add(Language("PP_CycleOff"))
    End Sub

    ''' <summary>
    ''' Checks each analog output in the inclusive range against m_arrayAnalogOutputs. Found outputs
    ''' go into m_listEnumVarSpeed, and a flag for every output goes into
    ''' m_ListboolExistVarSpeedFan.
    ''' </summary>
    Protected Sub GetExistVarSpeedFans(ByVal FromAnalog As modConsts.Analog_Outputs, _
                          ByVal ToAnalog As modConsts.Analog_Outputs)

        Dim counter As modConsts.Analog_Outputs
        Dim ExistVariableSpeedFan As Boolean
        Dim SensorsMax As modConsts.Analog_Outputs = ToAnalog
        For counter = FromAnalog To SensorsMax Step 1
            ' FindItemInArray compares against this shared value, so it must be set before each
            ' Array.Exists call.
            Utilities.SearchedValue = counter
            ExistVariableSpeedFan = Array.Exists(CType(m_arrayAnalogOutputs, Object()), AddressOf Utilities.FindItemInArray)
            If ExistVariableSpeedFan = True Then
                m_listEnumVarSpeed.Add(counter)
            End If
            m_ListboolExistVarSpeedFan.Add(ExistVariableSpeedFan)
        Next counter

    End Sub

#End Region

#Region "Grid-Structure Convert"

    ''' <summary>
    ''' Column 0 gets the 1-based level number. Only fans that exist take consecutive columns from
    ''' 1, so if only fan 2 exists, VariableSpeedFan(1) lands in column 1.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim index As Integer
        Dim col As Integer
        Dim var_speed_fan_index As Integer
        Try
            For index = 0 To m_intTableTotalRows - 1 Step 1
                m_structLevelCompleteInfo = m_objListAllLevelsData.Item(index)
                dg_table.AddData((index + 1), index, 0)
                col = 1
                For var_speed_fan_index = 0 To m_ListboolExistVarSpeedFan.Count - 1 Step 1
                    If m_ListboolExistVarSpeedFan(var_speed_fan_index) = True Then
                        dg_table.AddData(m_structLevelCompleteInfo.VariableSpeedFan(var_speed_fan_index), index, col)
                        col = col + 1
                    End If

                Next var_speed_fan_index
            Next index
            ' Keeps a copy of the shown values, which ValueValidation restores when input is
            ' rejected.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Does the column mapping of ConvertDataFromStructureToDataTable in reverse, reading each
    ''' existing fan's speed from its column back into its candidate index.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, _
                                      ByRef dg_display As DalnoMex.datagridDisplay, _
                                      Optional ByRef AbortTransmit As Boolean = False)
        Dim col As Integer
        Dim var_speed_fan_index As Integer
        Dim row As Integer

        Try
            For row = 0 To m_intTableTotalRows - 1 Step 1
                Try
                    m_structLevelCompleteInfo = m_objListAllLevelsData.Item(row)
                    m_objListAllLevelsData.RemoveAt(row)
                    col = 1
                    For var_speed_fan_index = 0 To m_ListboolExistVarSpeedFan.Count - 1 Step 1
                        If m_ListboolExistVarSpeedFan(var_speed_fan_index) = True Then
                            m_structLevelCompleteInfo.VariableSpeedFan(var_speed_fan_index) = dg_table(row, col, -1)
                            col = col + 1
                        End If

                    Next
                    m_objListAllLevelsData.Insert(row, m_structLevelCompleteInfo)
                Catch ex As Exception
                    Throw
                End Try

            Next row

        Catch ex As Exception
            ' A failure on any row stops the loop, so later rows are not updated; the error is
            ' shown instead of rethrown.
            MessageBox.Show(ex.Message, "VentilationLevels::UpdateStructVer1")
        End Try

    End Sub
#End Region

#Region "Grid validation"

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, _
                               ByVal col_num As Integer, _
                               ByRef dg_table As DalnoMex.datagridTable)

        Dim ValueMin As Object = 0
        Dim ValueMax As Object = 0
        Dim ValueToCheck As Object
        ValueToCheck = dg_table(row_num, col_num, -1)
        ' Only the level column and the speed columns are validated; image columns are skipped.
        If col_num > m_listEnumVarSpeed.Count Then
            Exit Sub
        End If
        Try
            If dg_table(row_num, col_num, -1).ToString = "" Then
                ' Empty input is replaced by the last accepted value from help_array.
                dg_table(row_num, col_num, -1) = CType(help_array, Object(,))(row_num, col_num)
                Exit Sub
            End If
            ' Input rejected by Utilities.CheckMinus, or input that is not numeric, is reverted
            ' the same way.
            If Utilities.CheckMinus(ValueToCheck) = False Or Not IsNumeric(ValueToCheck) Then
                dg_table(row_num, col_num, -1) = CType(help_array, Object(,))(row_num, col_num)
                Exit Sub
            End If
            ValueToCheck = Convert.ToSingle(ValueToCheck)
            ValueMin = 0
            ValueMax = 100
            If Utilities.CheckMinMaxValue(ValueToCheck, ValueMin, ValueMax) Then
                ' Accepted values from 0 to 100 are rounded to whole numbers, so 55.6 is stored as
                ' "56", and the result becomes the new fallback value.
                dg_table(row_num, col_num, -1) = String.Format("{0:0}", ValueToCheck)
                CType(help_array, Object(,))(row_num, col_num) = dg_table(row_num, col_num, -1)
            Else
                Utilities.ShowMinMaxMsg(Language("PB_Message5"), ValueMin, ValueMax)
                dg_table(row_num, col_num, -1) = String.Format("{0:0}", CType(help_array, Object(,))(row_num, col_num))
            End If

        Catch ex As Exception

            MessageBox.Show(ex.Message, "VentilationLevels::ValueValidationVer1")

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Constructor arguments are upper bounds, so ReDim creates one element more than each
    ''' argument; passing -1 gives an empty array.
    ''' </summary>
    Protected Structure LevelData_Struct
        ' The Length of the variable arrays should be total number of variable speed fan 
        Dim VariableSpeedFan() As Byte
        ' The Length of all array is total objects existing in the system 
        Dim DeviceFanModes() As StirFanWorkingMode
        Dim LevelStirFanTotalMode As Integer
        Dim DeviceID() As Integer

        Public Sub New(ByVal TotalVarSpeedFans As Integer, ByVal TotalDevices As Integer)
            ReDim VariableSpeedFan(TotalVarSpeedFans)
            ReDim DeviceFanModes(TotalDevices)
            ReDim DeviceID(TotalDevices)
        End Sub
    End Structure

End Class

''' <summary>
''' Fixed arrays are declared with VBFixedArray upper bounds, so Program holds 15 elements and each
''' level and time array holds 5.
''' </summary>
Public Structure StirFan_struct
    Dim Output As Byte               ' 0=Off ,1=On
    <VBFixedArray(14)> Dim Program() As Byte
    Dim Operate As Byte          ' 00 = Time Trigger 01 = Delta Temperature 10 = Sensor Temperature
    <VBFixedArray(1)> Dim Sensor() As Byte ' 0 - 2 = Num of sensor for trigger function
    <VBFixedArray(4)> Dim From_Level() As Byte
    <VBFixedArray(4)> Dim To_Level() As Byte
    Dim Dummy As Byte
    <VBFixedArray(4)> Dim From_Time() As Short ' 2 letters for Hour 2 letters for Minute
    <VBFixedArray(4)> Dim To_Time() As Short ' 2 letters for Hour 2 letters for Minute
    <VBFixedArray(4)> Dim On_Time() As Short
    <VBFixedArray(4)> Dim Off_Time() As Short
    Dim Delsy_Prog_A As Short
    Dim Sensor_Diff As Single
    Dim Heat_Diff As Single
    ''' <summary>
    ''' Must be called before use, because the array fields of a new structure are Nothing until
    ''' this ReDim allocates them with the declared bounds.
    ''' </summary>
    Public Sub Initialize()
        ReDim Program(14)
        ReDim Sensor(1)
        ReDim From_Level(4)
        ReDim To_Level(4)
        ReDim From_Time(4)
        ReDim To_Time(4)
        ReDim On_Time(4)
        ReDim Off_Time(4)
    End Sub
End Structure
