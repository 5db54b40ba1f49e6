' Keeps a humidity treatment table of rows holding a day, a target, a duration and an on value,
' and moves it between a binary buffer, an editable grid and a chart. CopyData converts between
' conv_buf and the hum_treat array, while ConvertDataFromStructureToDataTable and UpdateStruct
' copy that array to and from the grid. ValueValidation checks each edited cell against its
' column's range and falls back to help_array when the entry is rejected. LoadChart plots the grid
' and hooks mouse-up so that dragged points are written back into the same grid through that
' validation. The overrides that check Table_Version do nothing unless it is 1.
Option Explicit On
Imports System.Windows.Forms

Public Class HumidityTreatment
    Inherits SolnoLio.cTable
    Private Const ARRAY_SIZE As Short = 20
    ''' <summary>
    ''' Declared with upper bound ARRAY_SIZE, so it has 21 slots, indices 0 to 20.
    ''' </summary>
    Private hum_treat(ARRAY_SIZE) As HumidityTreatment_Struct
    ''' <summary>
    ''' Taken from the related objects in InitializeTable.
    ''' </summary>
    Private m_objInstall_setup As Setup
    ''' <summary>
    ''' Grid handed to LoadChart, kept so ChangeChartValues can write dragged chart values back into
    ''' it.
    ''' </summary>
    Private my_dt As DalnoMex.datagridTable



#Region "Injection values variables"
    Private Structure HumidityTreatment_Struct
        Dim Day As Short
        Dim Target As Short
        Dim Duration As Short
        Dim _On As Short
    End Structure
#End Region
    Public Sub New()
        m_intTableCommandID = 34
        _ShowColumnsHeader = True
        m_strTableName = "Menu_1_3P"
        enable_send_to = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Matches on the runtime type name only, so any class named Setup is accepted, and if
        ' several are present the last one wins.
        For index As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(index).GetType.Name
                Case "Setup"
                    m_objInstall_setup = _RelatedObjects(index)
            End Select
        Next
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Only version 1 has a layout; for any other version the buffer and structure are left
        ' untouched.
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer = 1
        Dim header_index As Integer = 0
        If data_direction = DalnoMex.DataDirection.DataToStruct Then
            ReDim conv_buf(m_intTotalTableDataSize)
        End If
        ' Each pass handles one record of four Shorts, 8 bytes by Len, so a total size of 160
        ' gives passes at 1, 9, ..., 153, which is 20 records.
        For i As Integer = 1 To m_intTotalTableDataSize Step Len(hum_treat(1))
            ' Fields are converted in the order Day, Target, Duration, _On, and that order fixes
            ' the record layout in conv_buf.
            DalnoMex.Utilities.ElementConverter(conv_buf, hum_treat(header_index).Day, data_direction, index, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, hum_treat(header_index).Target, data_direction, index, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, hum_treat(header_index).Duration, data_direction, index, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, hum_treat(header_index)._On, data_direction, index, IsBigEndian)
            header_index += 1
        Next
        header_index = 0
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' For any other version the function falls through and returns False.
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.CaptionText = m_strTableCaption
        For i As Integer = 0 To (m_intTableTotalColumns - 1)
            ' Header texts come from the language keys PPE_Humidity_Treat0 to PPE_Humidity_Treat3,
            ' one per column.
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("PPE_Humidity_Treat" + i.ToString()).ToString()
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            dg_display.ColumnFormat(i) = "{0:0}"
        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            ' Four columns, one for each structure field in the same order used by the grid copy
            ' methods.
            m_intTableTotalColumns = 4
            m_intTableTotalRows = 20

        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        For i As Integer = 1 To m_intTableTotalRows Step 1
            ' Array element i goes to grid row i - 1, so elements 1 to 20 fill rows 0 to 19 and
            ' element 0 is not shown.
            dg_table.AddData(hum_treat(i).Day, i - 1, 0)
            dg_table.AddData(hum_treat(i).Target, i - 1, 1)
            dg_table.AddData(hum_treat(i).Duration, i - 1, 2)
            dg_table.AddData(hum_treat(i)._On, i - 1, 3)
        Next

        ' Runs after every cell is filled, so it sees the values just loaded.
        UpdateHelpArray(dg_table)
    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table)
        End If
    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable)

        For i As Integer = 1 To m_intTableTotalRows Step 1
            ' The grid values are assigned to Short fields through implicit conversion.
            hum_treat(i).Day = dg_table(i - 1, 0)
            hum_treat(i).Target = dg_table(i - 1, 1)
            hum_treat(i).Duration = dg_table(i - 1, 2)
            hum_treat(i)._On = dg_table(i - 1, 3)
        Next
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim MinValue As Object = Nothing
        Dim MaxValue As Object = Nothing
        Dim temp As Object = dg_table(row_num, col_num)
        ' An emptied cell is restored from help_array rather than being checked.
        If temp.ToString() = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Or evaluates both checks even when the first one already fails; either failure restores
        ' the previous value without showing a message.
        If Not DalnoMex.Utilities.CheckMinus(temp) Or Not (IsNumeric(temp)) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        Select Case col_num
            Case 0, 2, 3
                MinValue = 0
                MaxValue = 999


                ' For example, 1200 in the Day column is out of range, so the 0 to 999 message is
                ' shown and the cell reverts.
                If (Not DalnoMex.Utilities.CheckMinMaxValue(temp, MinValue, MaxValue)) Then
                    DalnoMex.Utilities.ShowMinMaxMsg(Language("PPE_Message3"), MinValue, MaxValue)
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                Else
                    ' An accepted value becomes the new fallback for this cell.
                    help_array(row_num, col_num) = temp
                End If
                Exit Select
            Case 1
                MinValue = 00
                MaxValue = 100
                ' Target is limited to 0 to 100, so a value of 150 shows the message and reverts.
                If (Not DalnoMex.Utilities.CheckMinMaxValue(temp, MinValue, MaxValue)) Then
                    DalnoMex.Utilities.ShowMinMaxMsg(Language("PPE_Message3"), MinValue, MaxValue)
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                Else
                    help_array(row_num, col_num) = temp
                End If
                Exit Select
        End Select
    End Sub
    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        m_objChart = Nothing
        Dim num_of_charts As Integer
        Dim dt As New DataTable
        num_of_charts = 0
        dt = dg_table.GetDataTable.Copy
        ' Counts the leading rows whose Day strictly increases and stops at the first row that
        ' does not; Days 1, 3, 5, 2 give 3, and an empty table gives 0.
        For i As Integer = 0 To dt.Rows.Count - 1
            If i = 0 Then
                num_of_charts += 1
            Else
                If Val(dt.Rows(i)(0)) > Val(dt.Rows(i - 1)(0)) Then
                    num_of_charts += 1
                Else
                    Exit For
                End If
            End If
        Next

        m_objChart = New ZalviNo.Chart(dt, form_title, num_of_charts, file_path, TableCaption, table_index.HumidityTreatment, 0)
        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = True
        m_objChart.MaxYAxis = 999
        m_objChart.AxisYInterval = 50
        m_objChart.InitializeChart()

        For i As Integer = 0 To m_objChart.NumberOfSeries - 1
            m_objChart.SeriesFormat(i) = "0"
        Next
        ' Lets the mouse handler edit the same grid object that was passed in.
        my_dt = dg_table
        AddHandler m_objChart.ActiveChart.MouseUp, AddressOf ChangeChartValues
        m_objChart.ShowChart()
        Return True

    End Function
    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim xObj As Dundas.Charting.WinControl.Chart = sender
        Dim xDataPoints As Dundas.Charting.WinControl.DataPointCollection
        Dim xPoint As Dundas.Charting.WinControl.DataPoint
        Dim changed As Boolean = False
        Dim value() As Double
        ' Series number ser maps to grid column ser + 1.
        For ser As Integer = 0 To xObj.Series.Count - 1
            If xObj.Series(ser).Enabled Then
                xDataPoints = xObj.Series(ser).Points
                For i As Integer = 0 To xDataPoints.Count - 1
                    xPoint = xDataPoints(i)
                    value = xPoint.YValues
                    ' Compares the grid cell with the point's Y value formatted the way the series
                    ' is displayed, so a point dragged to 512.4 under format 0 compares as 512.
                    If my_dt(i, ser + 1) <> String.Format("{0:" & m_objChart.SeriesFormat(ser) & "}", value(0)) Then
                        my_dt(i, ser + 1) = String.Format("{0:" & m_objChart.SeriesFormat(ser) & "}", value(0))
                        ' The new text is validated like a typed entry, so 512 in the Target
                        ' column is rejected and reverted to the help_array value.
                        ValueValidation(i, ser + 1, my_dt)
                        changed = True
                        ' Only the first differing point is taken per mouse-up.
                        Exit For
                    End If
                Next
            End If
            If changed = True Then Exit For
        Next
        ' Every point is reloaded from the grid, so values that validation reverted snap back on
        ' the chart as well.
        For i As Integer = 0 To xObj.Series.Count - 1
            For j As Integer = 0 To xObj.Series(i).Points.Count - 1
                xPoint = xObj.Series(i).Points(j)
                xPoint.YValues(0) = my_dt(j, i + 1)
            Next
        Next
        If changed = True Then
            xObj.Invalidate()
        End If
    End Sub

End Class
