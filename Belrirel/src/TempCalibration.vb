' Holds thirteen temperature calibration offsets as Single values in hundredths, moves them to and
' from conv_buf, and shows them in a 13-row grid of sensor number, current reading from
' MainScreen.TempSensor, and editable offset. Shown values pass through TempToView and DiffToView.
' Edited offsets pass through DiffToTransmit before being scaled back to hundredths. A sensor
' whose reading equals 10000 is shown as not available, and its offset cell is locked. Only table
' version 5 is handled; other versions do nothing, and PrepareGridForDisplay returns False for
' them.
Option Strict Off
Option Explicit On
Imports SolnoLio
Imports DalnoMex.Utilities

Public Class TempCalibration
    Inherits cTable

    Const ARRAY_SIZE As Short = 13

    ''' <summary>
    ''' One offset per sensor, in hundredths; index i matches grid row i and TempSensor(i).
    ''' </summary>
    Dim temp_calib(ARRAY_SIZE - 1) As Single

    Dim m_objMainScreen As MainScreen

    Sub New()

        m_intTableCommandID = 17

        _ShowColumnsHeader = True
        m_strTableName = "Menu_7_1P"

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Dim i As Integer

        ' Only an object whose runtime type name is MainScreen is kept; without one,
        ' m_objMainScreen stays Nothing, yet both the display and fill steps read it.
        For i = 0 To _RelatedObjects.Count - 1

            Select Case _RelatedObjects(i).GetType.Name
                Case "MainScreen"
                    m_objMainScreen = _RelatedObjects(i)
            End Select
        Next
    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        If Table_Version = 5 Then
            CopyDataVer5(data_direction)
        End If

    End Sub


    Private Sub CopyDataVer5(ByVal data_direction As DalnoMex.DataDirection)

        Dim j As Integer

        Dim index As Integer

        ' Offsets are converted in index order starting at position 1 of conv_buf, so the buffer
        ' order matches the sensor rows.
        index = 1
        For j = 0 To temp_calib.Length - 1
            DalnoMex.Utilities.ElementConverter(conv_buf, temp_calib(j), data_direction, index, IsBigEndian)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim res As Boolean

        Select Case Table_Version
            Case 5
                res = DisplayDataGridVer5(dg_display)
            Case Else
        End Select

        Return res

    End Function

    Private Function DisplayDataGridVer5(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Dim i As Integer

        For i = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next i

        dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language.Item("PPE_Servic_Temp_Calib0"))
        dg_display.TheDataGrid.Columns(1).HeaderText = CStr(Language.Item("PPE_Servic_Temp_Calib1"))
        dg_display.TheDataGrid.Columns(2).HeaderText = CStr(Language.Item("PPE_Servic_Temp_Calib2"))


        dg_display.ColumnFormat(1) = "{0:0.0}"
        dg_display.ColumnFormat(2) = "{0:0.0}"

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True

        ' The same 10000 test as the fill step locks the offset cell of every sensor shown as not
        ' available.
        For i = 0 To 12

            If m_objMainScreen.TempSensor(i) = 10000 Then
                dg_display.TheDataGrid.Rows(i).Cells(2).ReadOnly = True
                dg_display.TheDataGrid.Rows(i).Cells(2).Style.BackColor = Color.LightGray
            End If

        Next

        ' Any column 2 cell that is not numeric, such as the not-available text, is shown as
        ' dashes.
        For i = 0 To m_intTableTotalRows - 1

            If Not IsNumeric(dg_display.Item(i, 2)) Then
                dg_display.Item(i, 2) = "-----"
            End If
        Next

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        Select Case Table_Version
            Case 5
                m_intTableTotalColumns = 3
                m_intTableTotalRows = 13
        End Select

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        Select Case Table_Version
            Case 5
                UpdateDataGridVer5(dg_table)
        End Select

    End Sub

    Private Sub UpdateDataGridVer5(ByRef dg_table As DalnoMex.datagridTable)

        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1
            ' Column 0 numbers sensors from 1, so row 0 shows sensor 1.
            dg_table.AddData(i + 1, i, 0)
            If m_objMainScreen.TempSensor(i) = 10000 Then
                dg_table.AddData(Language.Item("PP_na"), i, 1)
                dg_table.AddData(Language.Item("PP_na"), i, 2)
            Else
                ' Readings and offsets are both held in hundredths; e.g. a reading of 2350 and an
                ' offset of 150 reach the view functions as 23.5 and 1.5.
                dg_table.AddData(TempToView(m_objMainScreen.TempSensor(i) / 100, False), i, 1)
                dg_table.AddData(DiffToView(temp_calib(i) / 100), i, 2)
            End If
        Next

        ' Taken after every cell is filled, so ValueValidationVer5 has a baseline for each row.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Select Case Table_Version
            Case 5
                UpdateStructVer5(dg_table, dg_display)
        End Select

    End Sub

    Private Sub UpdateStructVer5(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Dim i As Integer

        For i = 0 To 12
            If IsNumeric(dg_table(i, 2)) Then
                ' Reverses the display path: the shown difference goes through DiffToTransmit and
                ' is scaled back to hundredths, while non-numeric rows keep their stored offset.
                temp_calib(i) = DiffToTransmit(CSng(dg_table(i, 2))) * 100
            End If
        Next

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Select Case Table_Version
            Case 5
                ValueValidationVer5(row_num, col_num, dg_table)
        End Select


    End Sub

    Private Sub ValueValidationVer5(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim max As Object = 0
        Dim min As Object = 0

        Dim value As Object

        value = dg_table(row_num, col_num)

        ' Non-numeric input, or input that CheckMinus rejects, restores the last accepted value.
        If CheckMinus(value) = False Or Not IsNumeric(value) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' The accepted range follows the display unit, ±9 in Fahrenheit and ±5 otherwise; 5
        ' Celsius degrees equal 9 Fahrenheit degrees.
        If temp_unit = DalnoMex.TempUnits.Fahrenheit Then
            max = 9
            min = -9
        Else
            max = 5
            min = -5
        End If

        If CheckMinMaxValue(value, min, max) = False Then
            ShowMinMaxMsg(Language.Item("PPE_Message3"), min, max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        'Move the difference to the Air calibration column
        dg_table(row_num, col_num - 1) = Val(dg_table(row_num, col_num - 1)) + (Val(value) - help_array(row_num, col_num))

        ' For example, with a reading of 21.0, raising the offset from 0.5 to 1.5 makes the
        ' reading cell 22.0 before this value becomes the new baseline.
        help_array(row_num, col_num) = value

    End Sub

End Class
