' Holds one byte setting, init_curve, for table command 118. CopyData moves it through conv_buf.
' It is edited in a one-row, two-column grid whose value cell is a combo box with localized Yes/No
' texts. SetRowsAndColsNum sizes the grid, ConvertDataFromStructureToDataTable fills it, and
' UpdateStruct reads the chosen value back into init_curve. Each step acts only when Table_Version
' is 1.
Imports DalnoMex

Public Class Sys_BirdCurve

    Inherits cPlatinumProTable

    ' Version 1
    Public init_curve As Byte

    Public Sub New()
        m_intTableCommandID = 118
        enable_send_to = True
        _ShowColumnsHeader = False
        m_strTableName = ""
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' i is the conv_buf position handed to ElementConverterA, starting at 1 for the version 1
        ' layout.
        Dim i As Integer = 1
        'ver 1
        If Table_Version = 1 Then
            ElementConverterA(conv_buf, init_curve, data_direction, i)
        End If
    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean


        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else
            ' Any other version gets no column setup but still reports success.
            Return True ' for version 2 and higher
        End If


    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        ' The value cell becomes a combo box, so the setting is chosen from the Yes/No texts
        ' rather than typed.
        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell

        dg_display.ComboCellList(0, 1) = Language("PP_Yes_No0")
        dg_display.ComboCellList(0, 1) = Language("PP_Yes_No1")
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        If Table_Version = 1 Then ' Version 1
            m_intTableTotalColumns = 2 '0:name 1:settings
            m_intTableTotalRows = 1
        End If

    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Table_Version = 1 Then ' Version 1
            dg_table(0, 0) = Language("PP_S_Set_Points66")
            dg_table(0, 1) = Language("PP_Yes_No0")
        End If

    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        ' structure can be changed here directly
        If Table_Version = 1 Then ' Version 1
            ' The value is read from the display grid cell and assigned to the byte by implicit
            ' conversion.
            init_curve = dg_display(0, 1)
        End If ' version 1

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        If Table_Version = 1 Then
        End If

    End Sub

End Class
