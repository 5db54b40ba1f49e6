' Keeps nine digital sensor function bytes and moves them between the device buffer and a
' two-column editing grid. CopyData fills or drains the array through conv_buf, and
' ConvertDataFromStructureToDataTable shows slots 1 to 8 as grid rows 0 to 7.
' PrepareGridForDisplay gives every row the same choice list, and UpdateStruct writes the
' selections back. Only table version 1 is handled; other versions leave both the array and the
' grid untouched.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

Public Class DigitalSensors
    Inherits cTable

    Const ARRAY_SIZE As Int16 = 9
    ''' <summary>
    ''' Slot 0 is converted and exported but never shown or edited in the grid.
    ''' </summary>
    Dim digital_sensors(0 To ARRAY_SIZE - 1) As Byte

    Public Sub New()
        m_intTableCommandID = &H40
        _ShowColumnsHeader = True
        m_strTableName = "Menu_8_4P"

        enable_send_to = False

    End Sub

    ''' <summary>
    ''' Sensor(n) for n from 1 to 8 reads element n. Other values show a message and return
    ''' 0.
    ''' </summary>
    Default Public ReadOnly Property Sensor(ByVal index As Integer) As Object
        Get
            If index >= 1 And index <= 8 Then
                Return digital_sensors(index)
            Else
                MessageBox.Show("No sensor " & index)
                Return 0
            End If
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        ' Each element is converted at position sensor + 1, so element 0 goes to position 1 and
        ' element 8 to position 9. No endianness flag is passed.
        For sensor As Integer = 0 To 8
            Utilities.ElementConverter(conv_buf, digital_sensors(sensor), data_direction, sensor + 1)
        Next

    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' For other versions the function ends without a Return, so it yields the default False.
        If Table_Version = 1 Then

            Return DisplayDataGridVer1(dg_display)

        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        Dim index As Integer
        Dim counter As Integer


        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns.Item(0).HeaderText = Language("PPE_Install_Analog0").ToString
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = Language("PPE_Install_Analog1").ToString

        dg_display.TheDataGrid.Columns(0).ReadOnly = True ' actually the grid should be read only

        dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell


        ' Each row gets seventeen entries: keys 0 to 14, then key 15 twice with its '#' replaced
        ' first by 1 and then by 2. Selection codes 15 and 16 therefore share one text pattern.
        For index = 0 To m_intTableTotalRows - 1
            For counter = 0 To 14
                dg_display.ComboCellList(index, 1) = Language("PPE_Install_Digital_Combo" & counter).ToString
            Next

            dg_display.ComboCellList(index, 1) = Language("PPE_Install_Digital_Combo" & 15).ToString.Replace("#", 1)
            dg_display.ComboCellList(index, 1) = Language("PPE_Install_Digital_Combo" & 15).ToString.Replace("#", 2)

        Next

        Return True

    End Function


    Public Overrides Sub SetRowsAndColsNum()

        If Table_Version = 1 Then

            m_intTableTotalColumns = 2
            ' Eight rows, for slots 1 to 8.
            m_intTableTotalRows = ARRAY_SIZE - 1

        End If

    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim index As Integer

        For index = 0 To m_intTableTotalRows - 1
            dg_table.AddData(index + 1, index, 0)

            ' Codes 0 to 14 map to their own key, while 15 and 16 both use key 15 with '#' set to
            ' 1 or 2. For 16 the subtraction binds before &, so 16 - 1 yields key 15. Codes above
            ' 16 leave column 1 empty.
            If digital_sensors(index + 1) < 15 Then

                dg_table.AddData(Language("PPE_Install_Digital_Combo" & digital_sensors(index + 1)), index, 1)

            ElseIf digital_sensors(index + 1) = 15 Then

                dg_table.AddData(Language("PPE_Install_Digital_Combo" & digital_sensors(index + 1)).ToString.Replace("#", 1), index, 1)

            ElseIf digital_sensors(index + 1) = 16 Then
                dg_table.AddData(Language("PPE_Install_Digital_Combo" & digital_sensors(index + 1) - 1).ToString.Replace("#", 2), index, 1)
            End If

        Next

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Table_Version = 1 Then

            UpdateStructVer1(dg_table, dg_display)

        End If

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        Dim index As Integer

        For index = 0 To m_intTableTotalRows - 1
            ' Row index writes slot index+1.
            digital_sensors(index + 1) = dg_display.Item(index, 1)
        Next

    End Sub

    ''' <summary>
    ''' No per-cell checks are made for this table.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub


    ''' <summary>
    ''' All nine slots, slot 0 included, as decimal strings.
    ''' </summary>
    Public Function ToArray() As String()
        Dim retArray As String() = New String(ARRAY_SIZE - 1) {}

        For i As Integer = 0 To ARRAY_SIZE - 1
            retArray(i) = digital_sensors(i)
        Next

        Return retArray

    End Function

End Class
