' Three cTable subclasses each hold one table's values for the scale and move them between a byte
' buffer (conv_buf) and an editing grid. CopyData converts fields to and from the buffer in a
' fixed order, with a position counter that starts at 1. ConvertDataFromStructureToDataTable fills
' the grid from the stored values, and UpdateStruct reads edited values back, setting
' AbortTransmit if that fails. Each step is selected by Table_Version and does nothing for any
' other version. ScaleGeneralSetting also checks edits and restores rejected ones from help_array,
' and ScaleTimes holds two Short times that only CopyData and its properties touch.
Option Explicit On

Imports SolnoLio
Imports DalnoMex
Imports ZalviNo
Imports System.Windows.Forms

''' <summary>
''' Stores four layout bytes, one per grid row, shown as a row number and a choice from a combo
''' list.
''' </summary>
Public Class ScaleLayout
    Inherits cTable

    Structure ScaleLayout_Struct
        <CSVfield(1)> Dim s1 As Byte
        <CSVFieldIgnore()> Dim dummy1 As Byte
        <CSVfield(3)> Dim s2 As Byte
        <CSVFieldIgnore()> Dim dummy2 As Byte
    End Structure

    ''' <summary>
    ''' Upper bound 3 gives four elements, indexes 0 to 3, which matches the four rows set in
    ''' SetRowsAndColsNum and the 0 To 3 loop in CopyDataVer1.
    ''' </summary>
    Private scale_layout(3) As Byte

    Public Sub New()
        m_intTableCommandID = CommandDictionary.Table_52_Scale_Layout
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' Default property, so an instance can be indexed directly. An index outside 0 to 3 raises an
    ''' exception, which is shown in a message box, and 0 is returned.
    ''' </summary>
    Default Public ReadOnly Property Times(ByVal i As Integer) As Byte
        Get
            Try
                Return scale_layout(i)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ScaleLayout::UpdateStructVer1")
                Return 0
            End Try
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Only version 1 is handled; any other version leaves both the buffer and scale_layout
        ' untouched.
        If Table_Version = 1 Then CopyDataVer1(data_direction)
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer
        Dim j As Integer = 1
        Try
            ' Converts all four array bytes in index order with the shared position j, so the
            ' buffer order is element 0 first and element 3 last.
            For i = 0 To 3
                Utilities.ElementConverter(conv_buf, scale_layout(i), data_direction, j, IsBigEndian)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ScaleLayout::CopyDataVer1")
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer
        Dim j As Integer
        Try
            ' Header text comes from language keys numbered by column index, PPE_Scale_Layout0 and
            ' PPE_Scale_Layout1 for the two columns.
            For i = 0 To m_intTableTotalColumns - 1
                dg_display.TheDataGrid.Columns(i).HeaderText = CStr(Language.Item("PPE_Scale_Layout" & i.ToString))
            Next
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(0).ReadOnly = True
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
            ' Column 0 holds the read-only row number and column 1 is shown as a combo box.
            dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell

            For i = 0 To m_intTableTotalRows - 1
                ' Each pass assigns one of five language entries, PPE_Scale_Combo0 to
                ' PPE_Scale_Combo4, to the combo list of row i, column 1.
                For j = 0 To 4
                    dg_display.ComboCellList(i, 1) = Language.Item("PPE_Scale_Combo" & j)
                Next
            Next
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ScaleLayout::DisplayDataGrid")
            Return False
        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2 '2 columns
        m_intTableTotalRows = 4
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then UpdateDataGridVer1(dg_table)
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim i As Integer
        Try
            For i = 0 To m_intTableTotalRows - 1
                ' The row number shown is 1-based, so row index 0 displays 1.
                dg_table(i, 0) = i + 1
                ' The stored byte picks the combo text by number; for example, a value of 2
                ' displays the entry PPE_Scale_Combo2.
                dg_table(i, 1) = Language.Item("PPE_Scale_Combo" & scale_layout(i))
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ScaleLayout::UpdateDataGridVer1")
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then UpdateStructVer1(dg_table, dg_display, AbortTransmit)
    End Sub

    ''' <summary>
    ''' Reads each row's value from dg_display rather than dg_table. A failed conversion leaves the
    ''' rest of the array unchanged and sets AbortTransmit so the caller can stop sending.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay, ByRef AbortTransmit As Boolean)
        Dim i As Integer
        Try
            For i = 0 To m_intTableTotalRows - 1
                scale_layout(i) = dg_display(i, 1)
            Next
        Catch ex As Exception
            AbortTransmit = True
            MessageBox.Show(ex.Message, "ScaleLayout::UpdateStructVer1")
        End Try
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub

End Class

''' <summary>
''' Holds five general scale settings, two chosen from combo lists and three numeric, in a
''' two-column grid of label and value.
''' </summary>
Public Class ScaleGeneralSetting
    Inherits cTable

    ''' <summary>
    ''' Declared field order after the dummy matches the order CopyDataVer6 converts them in; the
    ''' dummy is not converted.
    ''' </summary>
    Structure ScaleGeneralSetting_Struct
        <CSVFieldIgnore()> Dim dummy As Byte
        <CSVfield(2)> Public Sexed_Or_Mixed As Byte
        <CSVfield(15)> Public Tare_Sensitivity As Byte
        <CSVfield(40)> Public Weight_Sensitivity As Byte
        <CSVfield(13)> Public Uniformity As Byte
        <CSVfield(2)> Public Curve_select As Byte
    End Structure

    Private general_setting As ScaleGeneralSetting_Struct
    Public Sub New()
        m_intTableCommandID = CommandDictionary.Table_133_Scale_Settings
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Public ReadOnly Property CurveSelector() As Byte
        Get
            Return general_setting.Curve_select
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Only version 6 is handled; other versions leave the buffer and the settings unchanged.
        If Table_Version = 6 Then CopyDataVer6(data_direction)
    End Sub

    Private Sub CopyDataVer6(ByVal data_direction As DataDirection)
        Dim j As Integer
        Try
            j = 1
            Utilities.ElementConverter(conv_buf, general_setting.Sexed_Or_Mixed, data_direction, j, IsBigEndian)
            Utilities.ElementConverter(conv_buf, general_setting.Tare_Sensitivity, data_direction, j, IsBigEndian)
            Utilities.ElementConverter(conv_buf, general_setting.Weight_Sensitivity, data_direction, j, IsBigEndian)
            Utilities.ElementConverter(conv_buf, general_setting.Uniformity, data_direction, j, IsBigEndian)
            Utilities.ElementConverter(conv_buf, general_setting.Curve_select, data_direction, j, IsBigEndian)

            ' The scale mode is refreshed from Sexed_Or_Mixed after every conversion, whichever
            ' direction the data moved.
            m_enumScaleMode = CType(general_setting.Sexed_Or_Mixed, ScaleMode)
        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' For any version other than 6 this returns Nothing, which for a Boolean is False.
        If Table_Version = 6 Then Return DisplayDataGridVer6(dg_display) Else Return Nothing
    End Function

    Private Function DisplayDataGridVer6(ByRef dg_display As datagridDisplay) As Boolean
        Try
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(0).ReadOnly = True 'the first column is not changeable
            ' Rows 0 and 4 are combo cells, and rows 1 to 3 are plain numeric cells with the
            ' format set below.
            dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
            dg_display.CellPresentation(4, 1) = New DataGridViewComboBoxCell
            dg_display.ComboCellList(0, 1) = Language.Item("PPE_Scale_Set_MS_Combo0")
            dg_display.ComboCellList(0, 1) = Language.Item("PPE_Scale_Set_MS_Combo1")
            dg_display.ComboCellList(4, 1) = Language.Item("PPE_Scale_Set_Curve_Combo0")
            dg_display.ComboCellList(4, 1) = Language.Item("PPE_Scale_Set_Curve_Combo1")
            dg_display.ComboCellList(4, 1) = Language.Item("PPE_Scale_Set_Curve_Combo2")

            ' "{0:0}" shows the numeric rows as whole numbers with no decimals.
            dg_display.CellFormat(1, 1) = "{0:0}"
            dg_display.CellFormat(2, 1) = "{0:0}"
            dg_display.CellFormat(3, 1) = "{0:0}"

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 5
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 6 Then UpdateDataGridVer6(dg_table)
    End Sub

    Private Sub UpdateDataGridVer6(ByRef dg_table As datagridTable)
        Dim i As Integer
        Try
            For i = 0 To m_intTableTotalRows - 1
                ' Str puts a leading space before a non-negative number and Trim removes it, so
                ' row 3 uses the key PPE_Scale_Global_Set3.
                dg_table(i, 0) = Language.Item("PPE_Scale_Global_Set" & Trim(Str(i)))
            Next
            ' The combo rows show text picked by the stored number; the numeric rows show the raw
            ' byte values.
            dg_table(0, 1) = Language.Item("PPE_Scale_Set_MS_Combo" & general_setting.Sexed_Or_Mixed)
            dg_table(1, 1) = general_setting.Tare_Sensitivity
            dg_table(2, 1) = general_setting.Weight_Sensitivity
            dg_table(3, 1) = general_setting.Uniformity
            dg_table(4, 1) = Language.Item("PPE_Scale_Set_Curve_Combo" & general_setting.Curve_select)

            ' The help array filled here holds the values that ValueValidationVer6 restores when
            ' an edit is rejected.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GlobalSetting::UpdateDataGridVer5")
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 6 Then UpdateStructVer6(dg_table, dg_display, AbortTransmit)
    End Sub

    Private Sub UpdateStructVer6(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay, ByRef AbortTransmit As Boolean)
        Try
            ' The two combo rows, 0 and 4, are read from dg_display; the numeric rows 1 to 3 are
            ' read from dg_table.
            general_setting.Sexed_Or_Mixed = dg_display(0, 1)
            ' A value that does not fit in a Byte raises an exception. The Catch then leaves this
            ' field and the ones after it unchanged, and stops the send.
            general_setting.Tare_Sensitivity = dg_table(1, 1)
            general_setting.Weight_Sensitivity = dg_table(2, 1)
            general_setting.Uniformity = dg_table(3, 1)
            general_setting.Curve_select = dg_display(4, 1)
        Catch ex As Exception
            AbortTransmit = True
        End Try
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 6 Then ValueValidationVer6(row_num, col_num, dg_table)
    End Sub

    Private Sub ValueValidationVer6(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' Both limits start at 0 and are replaced only for rows 1 to 3 in the Select below.
        Dim the_min As Object = 0
        Dim the_max As Object = 0
        Dim temp As Object
        temp = dg_table(row_num, col_num)
        Try
            ' Combo rows 0 and 4 are not checked here, since their values come from the combo
            ' lists.
            If ((row_num = 0) Or (row_num = 4)) Then Exit Sub ' No change allowed to the row
            ' An emptied cell gets back its last accepted value from help_array.
            If (dg_table(row_num, col_num).ToString = "") Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
            ' A value that Utilities.CheckMinus rejects, or that is not numeric, is also replaced
            ' by the last accepted value.
            If ((Not Utilities.CheckMinus(temp)) Or (Not IsNumeric(temp))) Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
            ' Rows are shifted down by one, so rows 1 and 2 allow 1 to 10 and row 3 allows 5 to
            ' 30.
            Select Case row_num - 1
            Case 0, 1
                the_min = 1
                the_max = 10
            Case 2
                the_min = 5
                the_max = 30
            End Select
            ' An accepted value is also copied into help_array, so it becomes the value restored
            ' on a later bad edit. For example, 12 typed in row 1 is outside 1 to 10, so a range
            ' message is shown and the previous value comes back.
            If (Utilities.CheckMinMaxValue(temp, the_min, the_max)) Then
                dg_table(row_num, col_num) = temp
                help_array(row_num, col_num) = dg_table(row_num, col_num)
            Else
                Utilities.ShowMinMaxMsg(CStr(Language.Item("PPE_Message3")), the_min, the_max)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class

''' <summary>
''' Holds a begin and an end time as Short values. Only the properties and CopyData use them; the
''' grid methods do nothing.
''' </summary>
Public Class ScaleTimes
    Inherits cTable

    Structure ScaleTimes_Struct
        <CSVfield(0)> Public Begin_time As Short
        <CSVfield(0)> Public End_time As Short
        <CSVFieldIgnore()> Dim Last_1 As Byte
    End Structure

    Private scale_times As ScaleTimes_Struct

    ''' <summary>
    ''' Sets the command ID and shows column headers; enable_send_to is not set here.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = CommandDictionary.Table_136_Scale_Times
        _ShowColumnsHeader = True
    End Sub

    Public Property BeginTime() As Short
        Get
            Return scale_times.Begin_time
        End Get
        Set(ByVal veal As Short)
            scale_times.Begin_time = veal
        End Set
    End Property

    Public Property EndTime() As Short
        Get
            Return scale_times.End_time
        End Get
        Set(ByVal veal As Short)
            scale_times.End_time = veal
        End Set
    End Property
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 6 Then CopyDataVer6(data_direction)
    End Sub

    ''' <summary>
    ''' Converts Begin_time and then End_time with the shared position j; Last_1 is not converted.
    ''' </summary>
    Private Sub CopyDataVer6(ByVal data_direction As DataDirection)
        Dim j As Integer
        Try
            j = 1
            Utilities.ElementConverter(conv_buf, scale_times.Begin_time, data_direction, j, IsBigEndian)
            Utilities.ElementConverter(conv_buf, scale_times.End_time, data_direction, j, IsBigEndian)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ScaleTimes::CopyDataVer5")
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub
End Class
