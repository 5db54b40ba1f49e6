' Maps the command 52 table of digital input functions between a nine-byte array and a two-column
' grid of input number and localized function. Array element 0 is moved by CopyData and returned
' by ToArray but is never shown, because grid row i reads and writes element i + 1, which gives
' eight rows.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

Public Class DigitalSensors
    Inherits cPlatinumTable
    Private Const ARRAY_SIZE As Short = 9
    Protected digital_sensors(ARRAY_SIZE - 1) As Byte

    Public Sub New()
        MyBase.m_intTableCommandID = 52
        Me._ShowColumnsHeader = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        For i As Integer = 0 To ARRAY_SIZE - 1
            Utilities.ElementConverter(conv_buf, digital_sensors(i), data_direction, i + 1)
        Next i
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_In").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_in_fun").ToString
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell()

        ' Fill the Combo data grid viwe cell with the data 
        For index As Integer = 0 To MyBase.m_intTableTotalRows - 1
            ' Every row's combo lists the labels for codes None through LowWaterPressure, in enum
            ' order.
            For sensors As DigitalSensorsCodes = DigitalSensorsCodes.None To DigitalSensorsCodes.LowWaterPressure
                dg_display.ComboCellList(index, 1) = Language("DigitalSensorsCodes_" & sensors.ToString)
            Next sensors
        Next index
        Return True
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        For i As Integer = 0 To MyBase.m_intTableTotalRows - 1
            dg_table.AddData(i + 1, i, 0)
            ' The stored byte is cast to DigitalSensorsCodes and its member name forms the label
            ' key; a stored LowWaterPressure code looks up DigitalSensorsCodes_LowWaterPressure.
            dg_table.AddData(Language("DigitalSensorsCodes_" & CType(digital_sensors(i + 1), DigitalSensorsCodes).ToString), i, 1)
        Next i
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        MyBase.m_intTableTotalColumns = 2
        MyBase.m_intTableTotalRows = ARRAY_SIZE - 1
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        For i As Integer = 0 To MyBase.m_intTableTotalRows - 1
            ' Row i lands in element i + 1, which keeps element 0 untouched by edits.
            digital_sensors(i + 1) = dg_display.Item(i, 1)
        Next i
    End Sub

    ''' <summary>
    ''' Edits get no range or type check.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ' There is no validation for input type
    End Sub

    Overloads Function ToArray() As String()
        Dim localCopy(ARRAY_SIZE - 1) As String

        For index As Integer = 0 To ARRAY_SIZE - 1
            ' Each byte becomes its decimal text, so a stored 3 becomes "3", and element 0 is
            ' included.
            localCopy(index) = digital_sensors(index)
        Next index
        Return localCopy
    End Function


End Class
