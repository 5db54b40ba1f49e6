''' <summary>
''' Table of command 64 that moves four Short values from the controller into one read-only grid
''' row. The constructor sizes the array, and CopyData passes each element through conv_buf in index
''' order. SetRowsAndColsNum picks three or four columns from the controller type and version, and
''' the conversion step copies that many values into the row. The fourth value is always
''' transferred, but it is shown, under the header (P), only for controller type 31, the Alfa model,
''' or major version 8 and above.
''' </summary>
Public Class TestAnalogInput

    Inherits SolnoLio.cAC2000Table

    Structure test_Analog_Struct
        Dim Analog() As Short

        Sub init()
            ' ReDim with upper bound 3 gives four elements, indexes 0 to 3.
            ReDim Analog(3)
        End Sub
    End Structure

    Private m_structAnalog As test_Analog_Struct

    Public Sub New()

        m_boolRefreshTable = True
        m_intTableCommandID = 64
        m_structAnalog.init()

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer
        Dim len As Integer = 1

        For index = 0 To m_structAnalog.Analog.Length - 1
            DalnoMex.Utilities.ElementConverter(conv_buf, m_structAnalog.Analog(index), data_direction, len, IsBigEndian)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Dim col As Integer

        dg_display.TheDataGrid.ReadOnly = True

        For col = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(col).HeaderText = "(" & (col + 1).ToString & ")"
            dg_display.ColumnAlignment(col) = DataGridViewContentAlignment.MiddleCenter
            dg_display.ColumnFormat(col) = "{0.0}"
        Next

        ' Same test as in SetRowsAndColsNum. Columns(3) exists only when that method chose four
        ' columns, so the two conditions must change together.
        If ControllerType = 31 Or ACType = DalnoMex.AC2000Type.AC_Alfa Or ControllerVersionMajor >= 8 Then

            dg_display.TheDataGrid.Columns(3).HeaderText = "(P)"

        End If

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If ControllerType = 31 Or ACType = DalnoMex.AC2000Type.AC_Alfa Or ControllerVersionMajor >= 8 Then
            m_intTableTotalColumns = 4
        Else
            m_intTableTotalColumns = 3
        End If

        m_intTableTotalRows = 1

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        ' Reads only as many elements as there are columns, so Analog(3) stays hidden when three
        ' columns were chosen.
        For col = 0 To m_intTableTotalColumns - 1

            dg_table(0, col, -1) = m_structAnalog.Analog(col)

        Next col

        UpdateHelpArray(dg_table)


    End Sub

End Class
