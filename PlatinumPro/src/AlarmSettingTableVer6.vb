' Reads a list of alarm-setting records from the controller buffer, turns each displayed one into
' a grid row, and writes edited grid values back into the records for sending. CopyDataForReceive
' fills m_listStructAlarmSetting. ConvertDataFromStructureToDataTableAll builds the rows and
' stamps each shown record with its grid row. PrepareGridForDisplay then styles the combo, header
' and decimal rows from lists that the conversion filled, UpdateStruct reads values back through
' the stamped rows, and CopyDataForTransmit writes the list out. The record count comes from the
' TableSize setter, so until it has run with a nonzero record size, receive reads no records. On
' Platinum_Intech_t and Platinum_PkPlus a fixed set of types is hidden, and both conversion and
' read-back consult IsRowSkipped for that set.
Imports DalnoMex
Imports System.Data
Imports DalnoMex.TableStyle
Imports DalnoMex.DAL
Imports ControllerConfiguration


 
''' <summary>
''' Alarm settings table. It holds the alarm records received from the controller, builds
''' grid rows from them and writes edited values back.
''' </summary>
Public Class AlarmSettingTableVer6

    Inherits cPlatinumProTable


    ''' <summary>
    ''' Records in controller order. Receive and transmit both walk this list front to back, so a
    ''' record's list index is its position among the records in conv_buf.
    ''' </summary>
    Protected m_listStructAlarmSetting As New List(Of AlarmSetting_Struct)
    Private m_objSysAlarmSetting As Ralsator.Sys_Alarm_Setting
    ''' <summary>
    ''' One alarm record. Title picks how it is shown and read back: 0 a numeric value, 1 a section
    ''' header, 2 a combo choice, 3 a time, 4 a temperature, 5 a difference. The row field is set by
    ''' the grid conversion and is never converted to or from conv_buf.
    ''' </summary>
    Structure AlarmSetting_Struct
        Dim Type As EnumAlarmSettingTableVer6
        Dim Num As Integer
        Dim Value As Single
        Dim Title As Short
        Dim IsDisplay As Short
        Dim row As Byte
    End Structure

    ''' <summary>
    ''' Scratch copy shared by every method here. AlarmSetting_Struct is a value type, so edits
    ''' reach m_listStructAlarmSetting only when the copy is assigned back to its list index.
    ''' </summary>
    Private m_objAlarmSettingParameters As AlarmSetting_Struct

    Private header_rows() As Byte
    ''' <summary>
    ''' Grid rows of Title 1 headers; PrepareGridForDisplay marks them as header rows.
    ''' </summary>
    Private header_rows_list As New List(Of Integer)
    ''' <summary>
    ''' Combo definitions that Utilities.define_grid_cell_combo adds during conversion.
    ''' PrepareGridForDisplay reads a Nothing entry as a default combo_def.
    ''' </summary>
    Private combo_rows As New List(Of Object)
    ''' <summary>
    ''' Grid row numbers whose value cell gets the one-decimal format in PrepareGridForDisplay.
    ''' </summary>
    Private Decimal_rows As New List(Of Object)
    ''' <summary>
    ''' Grid row numbers whose value cell gets the two-decimal format; the conversion fills it for
    ''' pressure rows.
    ''' </summary>
    Private LongDecimal_rows As New List(Of Object)
    Private m_intRowIndexForCombo As Integer = 0
    Private m_intRowIndexForHeader As Integer = 0
    Private m_intRowIndexForDecimal As Integer = 0
    Private m_listIntTypesCount As New List(Of EnumAlarmSettingTableVer6)
    ' The records given a grid row by the last conversion; UpdateStruct reads back only these.
    Private m_listShownRecords As New List(Of Integer)

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    Private Structure combo_def
        Dim grid_row As Integer
        Dim nof_combo_rows As Integer
        Dim type As String
        Dim name As String
    End Structure
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Number of records to receive, set in the TableSize setter; it keeps the Integer default of 0
    ''' until then.
    ''' </summary>
    Private m_intMaxAlarmsParameter As Integer
    Private Local_Total_Row As Integer
    Sub New()

        ' Because m_boolReadTableSizeFromController is set, the TableSize setter derives the
        ' record count from the size it is given.
        m_intTableCommandID = 59

        _ShowColumnsHeader = False
        enable_send_to = True
        m_boolReadTableSizeFromController = True

    End Sub

    Public Overrides Property TableSize As Integer
        Get
            Return MyBase.TableSize
        End Get
        Set(value As Integer)
            m_intTotalTableDataSize = value
            ' The record count is total bytes divided by record size, e.g. 150 / 15 = 10. CInt
            ' rounds a quotient that is not whole to the nearest integer, so 157 / 15 = 10.47
            ' gives 10. The m_intRecordSize > 0 test keeps a zero record size from being divided
            ' into.
            If m_boolReadTableSizeFromController And m_intRecordSize > 0 Then m_intMaxAlarmsParameter = CInt(m_intTotalTableDataSize / m_intRecordSize)
        End Set
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objAlarmSettingParameters = New AlarmSetting_Struct()
        ' The record size is one less than sizeof gives for the structure. The row field, its
        ' single Byte member, is not one of the fields the converters move.
        m_intRecordSize = sizeof(m_objAlarmSettingParameters) - 1

    End Sub
    Protected Overrides Sub CopyDataForReceive()
        ' Reading starts at index 1 of conv_buf. The same startPos variable is handed to all five
        ' conversions of every record, and this method does not change it inside the loop.
        Dim startPos As Integer = 1
        ' Clearing first makes a repeated receive replace the records instead of appending to
        ' them.
        m_listStructAlarmSetting.Clear()
        Try
            ' One record is read for each expected slot; with a count of 0 the list stays empty.
            For j = 0 To m_intMaxAlarmsParameter - 1
                m_objAlarmSettingParameters = New AlarmSetting_Struct
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.FromControllerToPlatinumPro, startPos)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.FromControllerToPlatinumPro, startPos)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.FromControllerToPlatinumPro, startPos)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.FromControllerToPlatinumPro, startPos)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.FromControllerToPlatinumPro, startPos)
                ' Every record is kept, hidden ones included, so m_listStructAlarmSetting holds the
                ' parameters in controller order.
                m_listStructAlarmSetting.Add(m_objAlarmSettingParameters)
            Next
            startPos = 67
        Catch ex As Exception
            ' Errors are logged and rethrown, so the caller sees the receive fail; records
            ' converted before the failure stay in the list.
            WriteErrorToFile("NewAlaramSetting", "CopyDataForReceive", Me.m_intControllerID, 0, ex.ToString)
            Throw

        End Try
    End Sub

    Protected Overrides Sub CopyDataForTransmit()
        ' Fields are written from index 1 of conv_buf in the same order the receive reads them, so
        ' the layout matches. The count comes from the list, not from m_intMaxAlarmsParameter, so
        ' exactly what the last receive stored goes out.
        Dim startPos As Integer = 1
        Try
            For j = 0 To m_listStructAlarmSetting.Count - 1
                m_objAlarmSettingParameters = m_listStructAlarmSetting(j)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.FromPlatinumProToController, startPos)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.FromPlatinumProToController, startPos)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.FromPlatinumProToController, startPos)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.FromPlatinumProToController, startPos)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.FromPlatinumProToController, startPos)
            Next
        Catch ex As Exception
            ' As with receive, a failure is logged and rethrown.
            WriteErrorToFile("NewAlaramSetting", "CopyDataForTransmit", Me.m_intControllerID, 0, ex.ToString)
            Throw

        End Try
    End Sub

 
    ''' <summary>
    ''' Styles the display grid from lists that the conversion fills, so it must run after
    ''' ConvertDataFromStructureToDataTableAll. Labels in column 0 are left-aligned and read-only,
    ''' and values in column 1 are centred.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True

        ' The first pass turns each combo row's value cell into a combo box cell and the second
        ' pass fills its choices. A Nothing entry becomes a default combo_def, whose grid_row is
        ' 0.
        For irow As Integer = 0 To combo_rows.Count - 1
            Dim obj = combo_rows.Item(irow)
            Dim combo_row As DalnoMex.combo_def
            If obj Is Nothing Then combo_row = New DalnoMex.combo_def Else combo_row = obj
            dg_display.CellPresentation(combo_row.grid_row, 1) = New DataGridViewComboBoxCell
        Next

        For irow As Integer = 0 To combo_rows.Count - 1
            Dim obj = combo_rows.Item(irow)
            Dim combo_row As DalnoMex.combo_def
            If obj Is Nothing Then combo_row = New DalnoMex.combo_def Else combo_row = obj
            ' The loop bound is inclusive, so nof_combo_rows = 1 gives two choices, indexes 0 and
            ' 1. The Language keys built here match the ones the conversion uses for the cell
            ' text, e.g. PP_Yes_No0 and PP_Yes_No1, so the shown value is one of the choices.
            For ico As Integer = 0 To combo_row.nof_combo_rows
                If combo_row.name = "WeekDays" Then
                    dg_display.ComboCellList(combo_row.grid_row, 1) = Language(combo_row.name & "_" & CType(ico, WeekDays).ToString())
                ElseIf combo_row.name = "COMBO_NO_YES" Then
                    dg_display.ComboCellList(combo_row.grid_row, 1) = Language("PP_Yes_No" & ico)
                ElseIf combo_row.name = "Related" Then
                    dg_display.ComboCellList(combo_row.grid_row, 1) = Language("PP_Related" & ico)
                ElseIf combo_row.name = "PerMinOrHour" Then
                    dg_display.ComboCellList(combo_row.grid_row, 1) = Language("PP_PerMinOrHour" & ico)
                Else
                    dg_display.ComboCellList(combo_row.grid_row, 1) = Language(combo_row.name & ico)
                End If
            Next
        Next

        ' Header rows come from Title 1 records, and both decimal formats apply only to value
        ' column 1.
        For i As Integer = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list(i), 0)
        Next
        For i As Integer = 0 To Decimal_rows.Count - 1
            dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0.0}"
        Next
        For i As Integer = 0 To LongDecimal_rows.Count - 1
            dg_display.CellFormat(LongDecimal_rows(i), 1) = "{0:0.00}"
        Next

        Return True

    End Function
    ''' <summary>
    ''' Five table columns, two of them shown. The conversion writes the label and value into
    ''' columns 0 and 1, and the lookup key and row number into columns 2 and 3.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' Every grid build goes through ConvertDataFromStructureToDataTableAll.
        ConvertDataFromStructureToDataTableAll(dg_table)

    End Sub

    ''' <summary>
    ''' Rule: row must advance exactly once for each AddRow. IsRowSkipped lists every
    ''' type that the first Select skips on Platinum_Intech_t and Platinum_PkPlus, so both lists
    ''' must be changed together or later rows land on the wrong grid line. A choice of a type
    ''' with no choice row listed is passed over with Continue For, taking no row.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableAll(ByRef dg_table As datagridTable)
        ' row is the next free grid line. When the loop ends it equals the number of grid lines
        ' built.
        Dim row As Integer = 0
        Dim combo_rows_index As Integer = 0
        Dim LongDecimal_rows_index As Integer = 0
        ' Rebuilt on every conversion, so UpdateStruct reads back only records that have a row in
        ' the current grid.
        m_listShownRecords.Clear()

        Try
            With dg_table

                For i As Short = 0 To Me.m_listStructAlarmSetting.Count - 1

                    m_objAlarmSettingParameters = m_listStructAlarmSetting(i)
                    If m_listStructAlarmSetting(i).IsDisplay = 1 Then 'Change the way the controller is returning the status, and this control - from is_display for diplay to isActive for not show and just for internal indcation 
                        ' Title decides how the value is shown and how UpdateStruct reads it back.
                        ' Each non-header row puts its label in column 0, its shown value in 1,
                        ' its lookup key in 2 and its own row number in 3.
                        Select Case m_objAlarmSettingParameters.Title
                            Case 0
                                Select Case m_listStructAlarmSetting(i).Type
                                    Case EnumAlarmSettingTableVer6.DoubleAlarm
                                        dg_table.AddRow()
                                        ' The label's # is replaced by Num + 1, so Num 0 shows as
                                        ' 1. The key also carries Num + 1, e.g.
                                        ' "AlarmSetParameters_DoubleAlarm 1", which keeps the keys
                                        ' of several records of this type apart.
                                        dg_table(row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()).ToString.Replace("#", m_objAlarmSettingParameters.Num + 1).ToString
                                        dg_table(row, 1) = WeightToView(m_listStructAlarmSetting(i).Value, True)
                                        dg_table(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString() & " " & m_objAlarmSettingParameters.Num + 1
                                        dg_table(row, 3) = row
                                    Case EnumAlarmSettingTableVer6.DoubleAlarm_HS
                                        dg_table.AddRow()
                                        dg_table(row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                        dg_table(row, 1) = WeightToView(m_listStructAlarmSetting(i).Value, True)
                                        dg_table(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                        dg_table(row, 3) = row
                                    Case EnumAlarmSettingTableVer6.Evap_Super_Heat_Min,
                                         EnumAlarmSettingTableVer6.Evap_Super_Heat_Max,
                                         EnumAlarmSettingTableVer6.Discharge_superheatA,
                                         EnumAlarmSettingTableVer6.Discharge_superheatB,
                                         EnumAlarmSettingTableVer6.Suction_Temp_Stop
                                        ' These types get no row on Platinum_Intech_t or
                                        ' Platinum_PkPlus. IsRowSkipped skips the row
                                        ' advance for the same types.
                                        If Me.m_enumPlatinumType = ControllerType.Platinum_Intech_t Then Exit Select
                                        If Me.m_enumPlatinumType = ControllerType.Platinum_PkPlus Then Exit Select
                                        dg_table.AddRow()
                                        dg_table(row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                        ' String.Format takes the Value as its format text, so the
                                        ' cell gets the number's plain string form, e.g. 12.5
                                        ' gives "12.5".
                                        dg_table(row, 1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                        dg_table(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                        dg_table(row, 3) = row
                                    Case EnumAlarmSettingTableVer6.DoubleAlarm_LS_T,
                                         EnumAlarmSettingTableVer6.DoubleAlarm_LS_TRF,
                                         EnumAlarmSettingTableVer6.DoubleAlarm_HS_T,
                                         EnumAlarmSettingTableVer6.DoubleAlarm2_HS_TRF,
                                         EnumAlarmSettingTableVer6.Superheat_Evap_temp
                                        ' These types are hidden on the same two models. Shown
                                        ' rows also go into Decimal_rows for one-decimal display.
                                        If Me.m_enumPlatinumType = ControllerType.Platinum_Intech_t Then Exit Select '' this is the place of the solution/ quick fix can be used generaly.
                                        If Me.m_enumPlatinumType = ControllerType.Platinum_PkPlus Then Exit Select '' this is the place of the solution/ quick fix can be used generaly.
                                        dg_table.AddRow()
                                        dg_table(row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                        dg_table(row, 1) = String.Format(m_listStructAlarmSetting(i).Value, "0:0.0")
                                        dg_table(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                        Decimal_rows.Insert(increase(combo_rows_index), row)
                                        dg_table(row, 3) = row

                                    Case EnumAlarmSettingTableVer6.CompressorCurrent
                                        dg_table.AddRow()
                                        ' The label and key carry Num + 1, so compressor records
                                        ' with Num 0 and 1 show as 1 and 2.
                                        dg_table(row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()) & " " & m_objAlarmSettingParameters.Num + 1
                                        dg_table(row, 1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                        dg_table(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString() & " " & m_objAlarmSettingParameters.Num + 1
                                        dg_table(row, 3) = row
                                    Case EnumAlarmSettingTableVer6.LowSuctionPresStop_Psi, EnumAlarmSettingTableVer6.OilPressureDiff
                                        dg_table.AddRow()
                                        ' The unit suffix follows length_unit. PsiToView converts
                                        ' the stored value, UpdateStruct reverses it with
                                        ' PsiToTransmit, and the row goes into LongDecimal_rows
                                        ' for two-decimal display.
                                        Dim psistr As String = " (BAR)"
                                        If length_unit = LengthUnits.PSI Then psistr = " (PSI)"
                                        dg_table(row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()) & psistr
                                        dg_table(row, 1) = PsiToView(m_listStructAlarmSetting(i).Value)
                                        dg_table(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                        LongDecimal_rows.Insert(increase(LongDecimal_rows_index), row)
                                        dg_table(row, 3) = row

                                    Case Else
                                        ' Any other value type is shown as plain text, and
                                        ' UpdateStruct assigns the edited cell straight back to
                                        ' Value.
                                        dg_table.AddRow()
                                        dg_table(row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                        dg_table(row, 1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                        dg_table(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                        dg_table(row, 3) = row
                                End Select
                            Case 1
                                Select Case m_listStructAlarmSetting(i).Type
                                    Case EnumAlarmSettingTableVer6.DoubleAlarm_LS_L, EnumAlarmSettingTableVer6.DoubleAlarm_HS_L, EnumAlarmSettingTableVer6.Superheat_EXV
                                        ' Headers write nothing into columns 2 and 3, so the name
                                        ' lookups never find them.
                                        If Me.m_enumPlatinumType = ControllerType.Platinum_Intech_t Then Exit Select
                                        If Me.m_enumPlatinumType = ControllerType.Platinum_PkPlus Then Exit Select
                                        dg_table.AddRow()
                                        header_rows_list.Insert(increase(m_intRowIndexForHeader), row)
                                        dg_table(row, 0) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString())
                                        dg_table(row, 1) = ""

                                    Case Else
                                        dg_table.AddRow()
                                        header_rows_list.Insert(increase(m_intRowIndexForHeader), row)
                                        dg_table(row, 0) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString())
                                        dg_table(row, 1) = ""
                                End Select

                            Case 2
                                Select Case m_objAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer6.HolidayDay1

                                        dg_table.AddRow()
                                        dg_table(row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                        ' The stored Value is cast to WeekDays and its member name
                                        ' builds the Language key. PrepareGridForDisplay builds
                                        ' the WeekDays choices with the same key form.
                                        dg_table(row, 1) = Language("WeekDays_" & CType(m_objAlarmSettingParameters.Value, WeekDays).ToString())
                                        dg_table(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                        dg_table(row, 3) = row
                                        ' Registers column 1 of this row as a combo; the
                                        ' definition goes into combo_rows for
                                        ' PrepareGridForDisplay.
                                        Utilities.define_grid_cell_combo(row, 7, "WeekDays", combo_rows)

                                    Case EnumAlarmSettingTableVer6.Rtype, EnumAlarmSettingTableVer6.Rtype2
                                        dg_table.AddRow()
                                        dg_table(row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                        dg_table(row, 1) = Language("PP_Related" & m_objAlarmSettingParameters.Value)
                                        dg_table(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                        dg_table(row, 3) = row
                                        Utilities.define_grid_cell_combo(row, 2, "Related", combo_rows)

                                    ' Hidden on the two models. Otherwise the row is a yes/no
                                    ' combo keyed by the stored Value, e.g. 1 gives PP_Yes_No1.
                                    Case EnumAlarmSettingTableVer6.No_Liq_Stop, EnumAlarmSettingTableVer6.LeakageDetection
                                        If Me.m_enumPlatinumType = ControllerType.Platinum_Intech_t Then Exit Select
                                        If Me.m_enumPlatinumType = ControllerType.Platinum_PkPlus Then Exit Select
                                        dg_table.AddRow()
                                        dg_table(row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                        dg_table(row, 1) = Language("PP_Yes_No" & m_objAlarmSettingParameters.Value)
                                        ' CStr on an enum gives its underlying number, so this key
                                        ' holds the type's number, while most rows store the
                                        ' member name from ToString.
                                        dg_table(row, 2) = "AlarmSetParameters_" & CStr(m_objAlarmSettingParameters.Type)
                                        dg_table(row, 3) = row
                                        Utilities.define_grid_cell_combo(row, 1, "COMBO_NO_YES", combo_rows)

                                    Case EnumAlarmSettingTableVer6.REFAct1
                                        dg_table.AddRow()
                                        dg_table(row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                        dg_table(row, 1) = Language("PP_Yes_No" & m_objAlarmSettingParameters.Value)
                                        dg_table(row, 2) = "AlarmSetParameters_" & CStr(m_objAlarmSettingParameters.Type)
                                        dg_table(row, 3) = row
                                        Utilities.define_grid_cell_combo(row, 1, "COMBO_NO_YES", combo_rows)

                                    Case EnumAlarmSettingTableVer6.REFSetPont
                                        If Me.m_enumPlatinumType = ControllerType.Platinum_Intech_t Then Exit Select
                                        If Me.m_enumPlatinumType = ControllerType.Platinum_PkPlus Then Exit Select
                                        dg_table.AddRow()
                                        dg_table(row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                        dg_table(row, 1) = Language("PP_PerMinOrHour" & m_objAlarmSettingParameters.Value)
                                        dg_table(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                        dg_table(row, 3) = row
                                        Utilities.define_grid_cell_combo(row, 1, "PerMinOrHour", combo_rows)
                                    Case Else
                                        ' Such records keep their previous row value and are not
                                        ' added to m_listShownRecords, so UpdateStruct leaves
                                        ' their Value alone.
                                        Continue For
                                End Select

                            Case 3
                                Select Case m_listStructAlarmSetting(i).Type
                                    Case EnumAlarmSettingTableVer6.PCP_Klixon_Input, EnumAlarmSettingTableVer6.ExvAlrm,
                                         EnumAlarmSettingTableVer6.LS_Valt_Delay, EnumAlarmSettingTableVer6.HS_Valt_Delay

                                        If Me.m_enumPlatinumType = ControllerType.Platinum_Intech_t Then Exit Select
                                        If Me.m_enumPlatinumType = ControllerType.Platinum_PkPlus Then Exit Select
                                        dg_table.AddRow()
                                        dg_table(row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                        ' FromNumToTime formats the stored number for display, and
                                        ' UpdateStruct reverses it with FromTimeToNum.
                                        dg_table(row, 1) = FromNumToTime(m_listStructAlarmSetting(i).Value)
                                        dg_table(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                        dg_table(row, 3) = row
                                    Case Else
                                        dg_table.AddRow()
                                        dg_table(row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                        dg_table(row, 1) = FromNumToTime(m_listStructAlarmSetting(i).Value)
                                        dg_table(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                        dg_table(row, 3) = row

                                End Select

                            Case 4

                                dg_table.AddRow()
                                dg_table(row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                ' Shown through TempToView and read back through TempToTransmit;
                                ' the row gets the one-decimal format.
                                dg_table(row, 1) = TempToView(m_listStructAlarmSetting(i).Value, True)
                                dg_table(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                Decimal_rows.Insert(increase(combo_rows_index), row)
                                dg_table(row, 3) = row

                            Case 5

                                dg_table.AddRow()
                                dg_table(row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())

                                ' Shown through DiffToView and read back through DiffToTransmit;
                                ' the row also gets the one-decimal format.
                                dg_table(row, 1) = DiffToView(m_listStructAlarmSetting(i).Value)

                                dg_table(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                Decimal_rows.Insert(increase(combo_rows_index), row)
                                dg_table(row, 3) = row

                        End Select
                        ' Example on Platinum_PkPlus: shown records A, B of type ExvAlrm, and C
                        ' get rows 0, none and 1. The row is stamped onto the copy, and the copy
                        ' is written back to its list slot.
                        If Not IsRowSkipped(m_listStructAlarmSetting(i).Type) Then
                            m_objAlarmSettingParameters.row = row
                            m_listStructAlarmSetting(i) = m_objAlarmSettingParameters
                            m_listShownRecords.Add(i)
                            row += 1
                        End If

                    End If
                Next
            End With

            ' m_intTableTotalRows counts the rows advanced above.
            m_intTableTotalRows = row
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' Errors are logged but not rethrown, unlike in receive and transmit, so a failed
            ' build leaves a partly filled table and m_intTableTotalRows not updated.
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", Me.m_intControllerID, 0, ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Tests a value against SearchedValue. Strings match without regard to case, combo_def entries
    ''' match on grid_row, and anything else matches by equality; the runtime type's Name picks the
    ''' case.
    ''' </summary>
    Private Function FindValueIndexInArray(ByVal s As Object) As Boolean
        Select Case s.GetType.Name
            Case "String"
                If s.ToLower = SearchedValue.ToLower Then Return True
            Case "combo_def"
                Dim id As DalnoMex.combo_def = s
                If id.grid_row = SearchedValue Then Return True
            Case Else
                If s = SearchedValue Then Return True
        End Select
        Return False

    End Function

    Private Function GetValueFromGridByName(dg_table As datagridTable, param_name As String, Optional param_index As Integer = 0, Optional ByRef param_row_number As Integer = 0) As Object
        ' Selects rows whose Column3 equals the key, with single quotes doubled for the filter
        ' syntax, so a'b becomes a''b. param_index picks among rows that share a key. The value
        ' comes from index 1 and the stored row number from index 3. With no match, or too high an
        ' index, the array access throws IndexOutOfRangeException.
        Dim rows As DataRow() = dg_table.GetDataTable.Select("Column3='" & Replace(param_name, "'", "''") & "'")
        Dim value As Object = rows(param_index)(1)
        param_row_number = rows(param_index)(3)
        Return value
    End Function

    Private Function GetRowNumFromGridByName(dg_table As datagridTable, param_name As String, Optional param_index As Integer = 0) As Object
        ' Same lookup, returning only the stored row number from index 3.
        Dim rows As DataRow() = dg_table.GetDataTable.Select("Column3='" & Replace(param_name, "'", "''") & "'")
        Dim value As Object = rows(param_index)(3)
        Return value
    End Function

    ''' <summary>
    ''' The types that get no grid row, so no row number, on this controller model.
    ''' </summary>
    Private Function IsRowSkipped(ByVal type As EnumAlarmSettingTableVer6) As Boolean
        ' Other models hide nothing, so every type advances row there. The match is by type alone,
        ' whatever the record's Title, and the listed types span Titles 0 to 3.
        If Me.m_enumPlatinumType <> ControllerType.Platinum_Intech_t AndAlso Me.m_enumPlatinumType <> ControllerType.Platinum_PkPlus Then Return False
        Select Case type
            Case EnumAlarmSettingTableVer6.DoubleAlarm_LS_L,
                 EnumAlarmSettingTableVer6.DoubleAlarm_HS_L,
                 EnumAlarmSettingTableVer6.Superheat_EXV,
                 EnumAlarmSettingTableVer6.No_Liq_Stop,
                 EnumAlarmSettingTableVer6.LeakageDetection,
                 EnumAlarmSettingTableVer6.REFSetPont,
                 EnumAlarmSettingTableVer6.DoubleAlarm_LS_T,
                 EnumAlarmSettingTableVer6.DoubleAlarm_LS_TRF,
                 EnumAlarmSettingTableVer6.DoubleAlarm_HS_T,
                 EnumAlarmSettingTableVer6.DoubleAlarm2_HS_TRF,
                 EnumAlarmSettingTableVer6.Superheat_Evap_temp,
                 EnumAlarmSettingTableVer6.Evap_Super_Heat_Min,
                 EnumAlarmSettingTableVer6.Evap_Super_Heat_Max,
                 EnumAlarmSettingTableVer6.Discharge_superheatA,
                 EnumAlarmSettingTableVer6.Discharge_superheatB,
                 EnumAlarmSettingTableVer6.Suction_Temp_Stop,
                 EnumAlarmSettingTableVer6.PCP_Klixon_Input,
                 EnumAlarmSettingTableVer6.ExvAlrm,
                 EnumAlarmSettingTableVer6.LS_Valt_Delay,
                 EnumAlarmSettingTableVer6.HS_Valt_Delay
                Return True
        End Select
        Return False
    End Function

 

    ''' <summary>
    ''' Reads edited values back into the records through each record's stamped row, so the grid
    ''' must come from the latest conversion. Any record that fails the test below is written back
    ''' unchanged.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Try
            For irow As Short = 0 To m_listStructAlarmSetting.Count - 1
                m_objAlarmSettingParameters = m_listStructAlarmSetting(irow)
                ' The m_listShownRecords test stops records that got no row this time, such as a
                ' Title 2 type passed over with Continue For, from reading the line their stale
                ' row points to, e.g. the default row 0.
                If m_listStructAlarmSetting(irow).IsDisplay = 1 AndAlso Not IsRowSkipped(m_objAlarmSettingParameters.Type) AndAlso m_listShownRecords.Contains(irow) Then 'Change the way the controller is returning the status, and this control - from is_display for diplay to isActive for not show and just for internal indcation 
                    ' There is no branch for Title 1, so header records keep their Value.
                    Select Case m_objAlarmSettingParameters.Title
                        Case 0
                            Select Case m_listStructAlarmSetting(irow).Type
                                Case EnumAlarmSettingTableVer6.DoubleAlarm, EnumAlarmSettingTableVer6.DoubleAlarm_HS

                                    ' Each converter reverses the one used for display:
                                    ' WeightToTransmit for WeightToView, and PsiToTransmit for
                                    ' PsiToView.
                                    m_objAlarmSettingParameters.Value = WeightToTransmit(dg_table(m_objAlarmSettingParameters.row, 1))

                                Case EnumAlarmSettingTableVer6.LowSuctionPresStop_Psi, EnumAlarmSettingTableVer6.OilPressureDiff

                                    m_objAlarmSettingParameters.Value = PsiToTransmit(dg_table(m_objAlarmSettingParameters.row, 1))

                                Case Else
                                    ' Other Title 0 cells are assigned straight to the Single.
                                    ' Text that does not convert throws and sets AbortTransmit.
                                    m_objAlarmSettingParameters.Value = dg_table(m_objAlarmSettingParameters.row, 1)
                            End Select
                        Case 2
                            ' Combo values come from the display grid rather than the table,
                            ' because the table cell holds the translated Language text that the
                            ' conversion wrote.
                            m_objAlarmSettingParameters.Value = (dg_display.Item(m_objAlarmSettingParameters.row, 1))
                        Case 3
                            m_objAlarmSettingParameters.Value = FromTimeToNum(dg_table(m_objAlarmSettingParameters.row, 1))
                        Case 4

                            m_objAlarmSettingParameters.Value = TempToTransmit(dg_table(m_objAlarmSettingParameters.row, 1))

                        Case 5
                            m_objAlarmSettingParameters.Value = DiffToTransmit(dg_table(m_objAlarmSettingParameters.row, 1))
                    End Select

                End If
                ' The write-back is needed because list items are value-type copies. It runs even
                ' when the record was not read.
                m_listStructAlarmSetting(irow) = m_objAlarmSettingParameters
            Next
        Catch ex As Exception
            ' Any conversion failure ends the loop and tells the caller to abort sending. Records
            ' before the failing one are already updated in the list.
            AbortTransmit = True
            WriteErrorToFile("NewAlaramSetting", "UpdateStruct", Me.m_intControllerID, 0, ex.ToString)
        End Try

    End Sub

  
End Class
