
''' <summary>
''' Calibration offsets of the temperature sensors. Calib(1) to Calib(6) belong to sensors 1 to 6
''' (TestTemperature adds Calib(i + 1) to sensor row i); all seven values are exchanged in order.
''' </summary>
Public Class CalibrationTemperature
    Inherits cAC2000Table

    Public Calib_Struct As Calib_Temp_Struct

    Structure Calib_Temp_Struct
        Public Calib() As Short
        Sub init()
            ' Bounds 0 to 6 give seven shorts, and CopyData walks Calib.Length, so changing this
            ' bound changes how many values are exchanged.
            ReDim Calib(6)
        End Sub
    End Structure

    Public Sub New()
        m_intTableCommandID = AC_PCCommands.CalibrationTemperature
        ' This must run before CopyData or the grid fill, because both index Calib and it starts
        ' unallocated.
        Calib_Struct.init()
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Field data starts at buffer position 1, and the shared bit_index carries the position
        ' from one element to the next.
        Dim bit_index As Integer = 1
        For i As Integer = 0 To Calib_Struct.Calib.Length - 1
            Utilities.ElementConverter(conv_buf, Calib_Struct.Calib(i), data_direction, bit_index, IsBigEndian)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        For c As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(c) = DataGridViewContentAlignment.MiddleCenter
            ' Header keys come from the column index, so the two columns read
            ' "Ac2_CalibrationTemp_Col0" and "Ac2_CalibrationTemp_Col1".
            dg_display.TheDataGrid.Columns(c).HeaderText = Language("Ac2_CalibrationTemp_Col" & c)
        Next
        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        ' Six rows cover Calib(1) to Calib(6), so Calib(0) is exchanged but never shown.
        m_intTableTotalRows = 6
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table.Value(i, 0) = i + 1
            dg_table.Value(i, 1) = Calib_Struct.Calib(i + 1)
        Next
        UpdateHelpArray(dg_table)
    End Sub

End Class
