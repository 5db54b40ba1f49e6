
''' <summary>
''' Vent and curtain positions per ventilation level (command 55): one column per vent device
''' (curtains, tunnel, attic, inlet), whose header each controller version gives through
''' GetGridColumnHeaderString, and one row per level 1 to 30 with the opening in percent.
''' </summary>
Public Class VentAndCurtainLevels
    Inherits SolnoLio.cPlatinumTable

    Protected Const NOF_LEVELS As Integer = 30
    Protected Const MAX_DEVICES As Integer = 6

    Protected Structure VentAndCurtain
        Dim VentType As Short
        <VBFixedArray(NOF_LEVELS)> Dim Levels() As Byte
    End Structure

    Protected m_structVentAndCurtain(MAX_DEVICES - 1) As VentAndCurtain

    Public Sub New()
        m_intTableCommandID = 55
        _ShowColumnsHeader = True
        enable_send_to = True
        For i As Integer = 0 To MAX_DEVICES - 1
            ReDim m_structVentAndCurtain(i).Levels(NOF_LEVELS)
        Next
    End Sub

    ''' <summary>Per device its type, then its position at levels 0 to 30 (level 0 is not shown).</summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        For i As Integer = 0 To MAX_DEVICES - 1
            ElementConverterA(conv_buf, m_structVentAndCurtain(i).VentType, data_direction, index)
            For j As Integer = 0 To NOF_LEVELS
                ElementConverterA(conv_buf, m_structVentAndCurtain(i).Levels(j), data_direction, index)
            Next
        Next
    End Sub

    ''' <summary>The installed devices, in table order; a type of 0 ends the list.</summary>
    Protected Function NofDevices() As Integer
        Dim intCount As Integer = 0
        While intCount < MAX_DEVICES AndAlso m_structVentAndCurtain(intCount).VentType <> 0
            intCount += 1
        End While
        Return intCount
    End Function

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language("PP_Level"))
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        For i As Integer = 0 To NofDevices() - 1
            dg_display.TheDataGrid.Columns(i + 1).HeaderText = GetGridColumnHeaderString(i)
        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = NOF_LEVELS
        m_intTableTotalColumns = NofDevices() + 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = i + 1
            For j As Integer = 1 To m_intTableTotalColumns - 1
                dg_table(i, j) = m_structVentAndCurtain(j - 1).Levels(i + 1)
            Next
        Next
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        For i As Integer = 0 To m_intTableTotalRows - 1
            For j As Integer = 1 To m_intTableTotalColumns - 1
                m_structVentAndCurtain(j - 1).Levels(i + 1) = CByte(dg_table(i, j))
            Next
        Next
    End Sub

    ''' <summary>Openings are 0 to 100 percent; anything else keeps the shown value.</summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If IsNumeric(dg_table(row_num, col_num)) AndAlso CheckMinMaxValue(dg_table(row_num, col_num), 0, 100) Then
            help_array(row_num, col_num) = dg_table(row_num, col_num)
        Else
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        End If
    End Sub

    ''' <summary>The device's relay name.</summary>
    Protected Overridable Function GetGridColumnHeaderString(ByVal index As Integer) As String
        Return GetRelayLanguageString(m_structVentAndCurtain(index).VentType) & " (%)"
    End Function
End Class
