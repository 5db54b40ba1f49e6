' Holds two humidity calibration offsets, moves them to and from conv_buf, and shows them in a
' two-row grid of label, reading from the ServiceHumidity object, and editable offset. Offsets
' travel as Short values in tenths and appear as one-decimal numbers. Filling the grid first scans
' the AnalogSensors object to set the In_Out flags. Those flags decide whether a row shows values
' or the not-available text, and, in the display step, whether its offset cell is locked. So the
' data table should be filled before the grid is prepared. Edits are range-checked cell by cell
' and written back on UpdateStruct.
Option Strict Off
Option Explicit On

Imports SolnoLio
Imports DalnoMex.Utilities

Public Class HumidityCalibration
    Inherits cTable

    Const ARRAY_SIZE As Short = 2


    ''' <summary>
    ''' Offsets in tenths; grid row i maps to index i.
    ''' </summary>
    Dim hum_calib(ARRAY_SIZE - 1) As Short
    ''' <summary>
    ''' Per-row flag: 1 enables the row, 0 leaves it not available; set to 1 only in
    ''' UpdateDataGridVer1.
    ''' </summary>
    Dim In_Out(ARRAY_SIZE - 1) As Byte

    Dim m_objServiceHumidity As ServiceHumidity
    Dim m_objAnalogSensors As AnalogSensors

    Sub New()
        m_intTableCommandID = 18
        _ShowColumnsHeader = True
        m_strTableName = "Menu_7_2P"
    End Sub

    ''' <summary>
    ''' Related objects are matched by runtime type name and other types are ignored; if no match is
    ''' supplied the field stays Nothing, yet the fill step reads both objects.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Dim i As Integer

        For i = 0 To _RelatedObjects.Count - 1

            Select Case _RelatedObjects(i).GetType.Name
                Case "ServiceHumidity"
                    m_objServiceHumidity = _RelatedObjects(i)
                Case "AnalogSensors"
                    m_objAnalogSensors = _RelatedObjects(i)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Only version 1 has a buffer layout; other versions leave the data untouched.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If

    End Sub


    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)

        Dim j As Integer
        Dim index As Integer

        ' Conversion starts at position 1 of conv_buf, and the two offsets are converted in row
        ' order with the shared index.
        index = 1
        For j = 0 To 1
            ElementConverter(conv_buf, hum_calib(j), data_direction, index, IsBigEndian)
        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim res As Boolean

        Select Case Table_Version
            Case 1
                res = DisplayDataGridVer1(dg_display)
            Case Else
        End Select

        Return res

    End Function

    ''' <summary>
    ''' Column 2 cells of rows whose In_Out flag is 0 are locked and greyed, so no offset can be
    ''' entered for a row shown as not available.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Dim i As Integer

        For i = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next i

        dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language.Item("PPE_Service_Hum_Head0"))
        dg_display.TheDataGrid.Columns(1).HeaderText = CStr(Language.Item("PPE_Service_Hum_Head1"))
        dg_display.TheDataGrid.Columns(2).HeaderText = CStr(Language.Item("PPE_Service_Hum_Head2"))


        dg_display.ColumnFormat(1) = "{0:0.0}"
        dg_display.ColumnFormat(2) = "{0:0.0}"

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True


        For i = 0 To 1

            If In_Out(i) = 0 Then
                dg_display.TheDataGrid.Rows(i).Cells(2).ReadOnly = True
                dg_display.TheDataGrid.Rows(i).Cells(2).Style.BackColor = Color.LightGray
            End If

        Next

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        Select Case Table_Version
            Case 1
                m_intTableTotalColumns = 3
                m_intTableTotalRows = 2
        End Select

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
        End Select

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

        Dim i As Integer
        Dim j As Integer


        ' Scans entries (1 to 2, 0 to 11) of the AnalogSensors object: any entry equal to 15
        ' enables row 0, and any entry equal to 16 enables row 1.
        For i = 1 To 2
            For j = 0 To 11
                If m_objAnalogSensors(i, j) = 15 Then
                    In_Out(0) = 1
                ElseIf m_objAnalogSensors(i, j) = 16 Then
                    In_Out(1) = 1
                End If
            Next j
        Next i


        For i = 0 To m_intTableTotalRows - 1
            dg_table.AddData(Language.Item("PPE_Service_Hum" & CStr(i)), i, 0)

        Next

        For i = 0 To 1
            If In_Out(i) = 1 Then
                dg_table.AddData(m_objServiceHumidity(i), i, 1)
                ' Stored tenths become the shown value, e.g. 25 displays as 2.5.
                dg_table.AddData(hum_calib(i) / 10, i, 2)
            Else
                dg_table(i, 1) = Language.Item("PP_na")
                dg_table(i, 2) = Language.Item("PP_na")
            End If
        Next

        ' Snapshots the freshly filled cells, so validation can restore a rejected edit and
        ' measure an accepted one against it.
        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Select Case Table_Version
            Case 1
                UpdateStructVer1(dg_table, dg_display)
        End Select

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1

            If IsNumeric(dg_table(i, 2)) Then
                ' Grid value goes back to tenths, e.g. 2.5 becomes 25; non-numeric cells such as
                ' the not-available text leave the stored offset unchanged.
                hum_calib(i) = Val(dg_table(i, 2)) * 10
            End If
        Next

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Select Case Table_Version
            Case 1
                ValueValidationVer1(row_num, col_num, dg_table)
        End Select


    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim max As Object = 0
        Dim min As Object = 0

        Dim value As Object

        value = dg_table(row_num, col_num)

        ' Non-numeric input, including an empty cell, or input that CheckMinus rejects restores
        ' the last accepted value.
        If CheckMinus(value) = False Or Not IsNumeric(value) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        max = 25
        min = -25

        ' Accepted offsets lie between -25 and 25; outside that range a message shows the limits
        ' and the cell reverts.
        If CheckMinMaxValue(value, min, max) = False Then
            ShowMinMaxMsg(Language.Item("PPE_Message3"), min, max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        'Move the difference to the Air calibration column
        dg_table(row_num, col_num - 1) = Val(dg_table(row_num, col_num - 1)) + (Val(value) - help_array(row_num, col_num))

        ' Recording the value makes it the base for the next edit; e.g. with a reading of 40,
        ' changing the offset from 1 to 3 sets the reading cell to 40 + (3 - 1) = 42.
        help_array(row_num, col_num) = value

    End Sub


End Class
