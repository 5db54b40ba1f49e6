' Defines controller tables that share one cPlatinumProTable pattern. Each class sets its command
' ID in the constructor. The classes that hold data override four methods: CopyData moves fields
' between conv_buf and a private record, SetRowsAndColsNum sizes the grid,
' ConvertDataFromStructureToDataTable fills the cells, and PrepareGridForDisplay sets headers,
' alignment and formats. The three calibration classes set only a command ID and hide the column
' header. GoldPlug keeps a fixed byte block, shows its first two rows as editable text lines and
' writes edits back through UpdateStruct, while WindCalibration shows one read-only row of
' direction and factor.
Imports DalnoMex
Imports System.Windows.Forms

Public Class CO2Calibration
    Inherits cPlatinumProTable

    Public Sub New()
        m_intTableCommandID = 48
        _ShowColumnsHeader = False
    End Sub
End Class

Public Class StaticPressureCalibration
    Inherits cPlatinumProTable

    Public Sub New()
        m_intTableCommandID = 48
        _ShowColumnsHeader = False
    End Sub
End Class

Public Class LightSensorCalibration
    Inherits cPlatinumProTable

    Public Sub New()
        m_intTableCommandID = 48
        _ShowColumnsHeader = False
    End Sub
End Class

Public Class GoldPlug
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Eight rows of 18 bytes, 144 in all. CopyData moves the whole block, but only rows 0 and 1
    ''' are shown and edited, as zero-terminated text of up to 17 characters.
    ''' </summary>
    Private gold_plug(7, 17) As Byte

    Public Sub New()
        m_intTableCommandID = 70
        _ShowColumnsHeader = True
        m_strTableName = ""
    End Sub
    ''' <summary>
    ''' Walks the block row by row and, within a row, column by column, passing one shared position
    ''' counter that starts at 1. The buffer order is therefore row 0 bytes 0 to 17, then row 1, and
    ''' so on to row 7.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim first As Integer = 1

        For row As Integer = 0 To 7
            For column As Integer = 0 To 17
                Utilities.ElementConverterA(conv_buf, gold_plug(row, column), data_direction, first)
            Next
        Next
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Num")
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Interface")
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        Return True
    End Function
    ''' <summary>
    ''' Two rows, one per text line, and two columns: a 1-based line number and the text.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 2
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim row As Integer
        Dim column As Integer
        Dim line(3) As String

        For row = 0 To m_intTableTotalRows - 1
            dg_table(row, 0) = row + 1
        Next

        ' Builds each line from bytes 0 to 16 only and skips zero bytes rather than stopping at
        ' them, so column 17, which UpdateStruct sets to 0, never adds a character.
        For row = 0 To 1
            line(row) = ""
            For column = 0 To 16
                If gold_plug(row, column) > 0 Then
                    line(row) = line(row) & Chr(gold_plug(row, column))
                End If
            Next
        Next

        For row = 0 To m_intTableTotalRows - 1
            ' Trim removes the space padding that UpdateStruct writes, so a stored "AB" padded to
            ' 17 characters reads back as "AB".
            dg_table(row, 1) = Trim(line(row))
        Next
        UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Writes the edited text of grid rows 0 and 1 back into the same rows of the block. Rows 2 to
    ''' 7 keep whatever CopyData last put there.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim row As Integer
        Dim column As Integer
        For row = 0 To 1
            For column = 0 To 17
                ' Column 17 is always cleared, so each line stays zero-terminated even when all 17
                ' text bytes are used.
                If column = 17 Then
                    gold_plug(row, column) = 0
                Else
                    ' Past the end of the text Mid returns an empty string, so the rest of the row
                    ' is padded with spaces: "AB" becomes 65, 66, fifteen 32s and a final 0.
                    ' Characters beyond the 17th are dropped.
                    If Mid(CStr(dg_table(row, 1)), column + 1, 1) = "" Then
                        gold_plug(row, column) = Asc(" ")
                    Else
                        gold_plug(row, column) = Asc(Mid(CStr(dg_table(row, 1)), column + 1, 1))
                    End If
                End If
            Next
        Next
    End Sub


End Class

''' <summary>
''' Record of the wind calibration table (command 228), in buffer order.
''' </summary>
Friend Structure WindCalibration_Struct
    Dim DeviceID As Byte
    Dim Direction As Short
    Dim Factor As Short
End Structure

Public Class WindCalibration
    Inherits cPlatinumProTable

    ''' <summary>
    ''' The single record that CopyData fills and ConvertDataFromStructureToDataTable reads.
    ''' </summary>
    Private water_calib As WindCalibration_Struct

    Public Sub New()
        m_intTableCommandID = 228
    End Sub

    ''' <summary>
    ''' Fields are moved in structure order, DeviceID, Direction, then Factor, with one shared
    ''' position counter starting at 1. Reordering these calls changes the buffer layout.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim first As Integer = 1
        Utilities.ElementConverterA(conv_buf, water_calib.DeviceID, data_direction, first)
        Utilities.ElementConverterA(conv_buf, water_calib.Direction, data_direction, first)
        Utilities.ElementConverterA(conv_buf, water_calib.Factor, data_direction, first)
    End Sub
    ''' <summary>
    ''' Makes the whole grid and each of its three columns read-only, so this table can only be
    ''' viewed. Both numbers in row 0 are formatted without decimals.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Direction")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_Factor")

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.CellFormat(0, 1) = "{0:0}"
        dg_display.CellFormat(0, 2) = "{0:0}"

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True
        dg_display.TheDataGrid.Columns(2).ReadOnly = True
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 1
        m_intTableTotalColumns = 3
    End Sub
    ''' <summary>
    ''' Fills the single row with a fixed label, the direction and the factor. DeviceID is read from
    ''' the buffer but not displayed.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        dg_table(0, 0) = Language("PP_Wind_Direction")
        dg_table(0, 1) = water_calib.Direction
        dg_table(0, 2) = water_calib.Factor
        UpdateHelpArray(dg_table)
    End Sub

End Class
