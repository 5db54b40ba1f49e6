' GlobalSetting keeps the controller's general scale settings in one structure. CopyData moves
' that structure to and from conv_buf. A two-column grid shows four of the settings: mode and
' curve as combo cells, and the begin and end times as text. Filling the grid also refreshes
' help_array, which CheckTime and CheckRange use to restore a rejected entry. UpdateStruct reads
' the edits back. The scale mode is held in m_enumScaleMode and is copied into the structure
' around every transfer.
Imports DalnoMex

''' <summary>
''' Scale general settings of the Platinum Pro (command 132): scale mode, growth curve, weighing
''' hours and the accepted weight ranges. BirdScaleSetting shows the same buffer in its own grid,
''' and BirdCurve reads CurveSelector and ScaleMode from it as a related table.
''' </summary>
Public Class GlobalSetting
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Buffer order. Ranges are percents around the expected weight; times are hhmm numbers.
    ''' </summary>
    Protected Structure GlobalSetting_Struct
        Dim Sexed_Or_Mixed As Byte
        Dim Curve_select As Byte
        Dim HiRangeForSexed As Byte
        Dim LowRangeForSexed As Byte
        Dim MaleHiRangeForMixed As Byte
        Dim MaleLowRangeForMixed As Byte
        Dim FemaleHiRangeForMixed As Byte
        Dim FemaleLowRangeForMixed As Byte
        ''' <summary>
        ''' The eight Byte fields come before the two Short times. CopyData walks the fields in this
        ''' declaration order, so adding or reordering a field here needs the same change there.
        ''' </summary>
        Dim BeginTime As Short
        Dim EndTime As Short
    End Structure

    ''' <summary>
    ''' CopyData, the grid conversion, UpdateStruct and CurveSelector all use this one instance, so
    ''' a value read from the controller is what the grid and BirdCurve see.
    ''' </summary>
    Protected m_structGlobalSetting As GlobalSetting_Struct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 132
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Public ReadOnly Property CurveSelector() As Byte
        Get
            Return m_structGlobalSetting.Curve_select
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' One running index advances through all ten conversions, so the call order below is the
        ' packed layout.
        Dim index As Integer = 1
        m_structGlobalSetting.Sexed_Or_Mixed = CByte(m_enumScaleMode)
        With m_structGlobalSetting
            Utilities.ElementConverterA(conv_buf, .Sexed_Or_Mixed, data_direction, index)
            Utilities.ElementConverterA(conv_buf, .Curve_select, data_direction, index)
            Utilities.ElementConverterA(conv_buf, .HiRangeForSexed, data_direction, index)
            Utilities.ElementConverterA(conv_buf, .LowRangeForSexed, data_direction, index)
            Utilities.ElementConverterA(conv_buf, .MaleHiRangeForMixed, data_direction, index)
            Utilities.ElementConverterA(conv_buf, .MaleLowRangeForMixed, data_direction, index)
            Utilities.ElementConverterA(conv_buf, .FemaleHiRangeForMixed, data_direction, index)
            Utilities.ElementConverterA(conv_buf, .FemaleLowRangeForMixed, data_direction, index)
            Utilities.ElementConverterA(conv_buf, .BeginTime, data_direction, index)
            Utilities.ElementConverterA(conv_buf, .EndTime, data_direction, index)
        End With
        m_enumScaleMode = CType(m_structGlobalSetting.Sexed_Or_Mixed, ScaleMode)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
        ' The two mode texts and three curve texts use the same key-plus-index scheme that
        ' ConvertDataFromStructureToDataTable uses to show the stored byte.
        For i As Integer = 0 To 1
            dg_display.ComboCellList(0, 1) = Language("PP_Sexed_Mixed" & i)
        Next
        For i As Integer = 0 To 2
            dg_display.ComboCellList(1, 1) = Language("PP_Curve_Selector" & i)
        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Only mode, curve and the two times are shown here; the range bytes are carried through
        ' CopyData untouched by this grid.
        m_intTableTotalRows = 4
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        dg_table(0, 0) = Language("PP_Scale_General0")
        dg_table(1, 0) = Language("PP_Scale_General4")
        dg_table(2, 0) = Language("BirdScaleSetting_StartTime")
        dg_table(3, 0) = Language("BirdScaleSetting_EndTime")
        ' The text key is built from the stored byte, so mode 1 reads key PP_Sexed_Mixed1.
        dg_table(0, 1) = Language("PP_Sexed_Mixed" & m_structGlobalSetting.Sexed_Or_Mixed)
        dg_table(1, 1) = Language("PP_Curve_Selector" & m_structGlobalSetting.Curve_select)
        dg_table(2, 1) = Utilities.FromNumToTime(m_structGlobalSetting.BeginTime)
        dg_table(3, 1) = Utilities.FromNumToTime(m_structGlobalSetting.EndTime)
        ' This runs after the cells are filled, so help_array starts with the shown values for the
        ' validators to restore.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Mode and curve come from the display grid's combo cells and the times from the table.
        ' The mode goes to m_enumScaleMode, not the structure, and reaches the buffer through
        ' CopyData.
        m_enumScaleMode = CType(CByte(dg_display(0, 1)), ScaleMode)
        m_structGlobalSetting.Curve_select = CByte(dg_display(1, 1))
        m_structGlobalSetting.BeginTime = Utilities.FromTimeToNum(CStr(dg_table(2, 1)))
        m_structGlobalSetting.EndTime = Utilities.FromTimeToNum(CStr(dg_table(3, 1)))
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' Rows 0 and 1 are combo cells and get no check.
        If row_num >= 2 Then CheckTime(row_num, col_num, dg_table)
    End Sub

    ''' <summary>
    ''' A time cell must read as hh:mm within a day; otherwise the last accepted value comes back.
    ''' </summary>
    Protected Sub CheckTime(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' For example, 7:45 splits into 7 and 45, which are within 0..23 and 0..59, so it is
        ' accepted. 24:00 fails the hour range, and 7:45:10 gives three parts, so both restore the
        ' old value.
        Dim parts() As String = CStr(dg_table(row_num, col_num)).Split(":"c)
        ' AndAlso keeps CInt from running on a part that failed IsNumeric.
        If parts.Length = 2 AndAlso IsNumeric(parts(0)) AndAlso IsNumeric(parts(1)) AndAlso
           Utilities.CheckMinMaxValue(CInt(parts(0)), 0, 23) AndAlso Utilities.CheckMinMaxValue(CInt(parts(1)), 0, 59) Then
            help_array(row_num, col_num) = dg_table(row_num, col_num)
        Else
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        End If
    End Sub

    ''' <summary>
    ''' A numeric cell outside min..max shows the range message and gets its last accepted value
    ''' back.
    ''' </summary>
    Protected Sub CheckRange(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable, ByVal min_val As Object, ByVal max_val As Object)
        Dim v As Object = dg_table(row_num, col_num)
        ' An empty or non-numeric entry is restored silently, while an out-of-range number also
        ' shows the min..max message.
        If CStr(v) = "" OrElse Not IsNumeric(v) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        ElseIf Utilities.CheckMinMaxValue(v, min_val, max_val) Then
            help_array(row_num, col_num) = v
        Else
            Utilities.ShowMinMaxMsg(CStr(Language("PPE_Message3")), min_val, max_val)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        End If
    End Sub
End Class
