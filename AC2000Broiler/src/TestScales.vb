''' <summary>
''' Table of command 74 holding two Short values, one per scale, shown in two read-only columns. All
''' steps run only when Table_Version is 1. CopyData moves both values through conv_buf. The
''' conversion step writes the translated Error text for a value of zero or below; otherwise it
''' widens the value to Long and passes it through UnSign_to_Unsign_Int. LoadChart charts a snapshot
''' copy of the grid table. SCALES names the two indexes as 0 and 1.
''' </summary>
Public Class TestScales

    Inherits SolnoLio.cAC2000Table

    Structure Scale_Temp_Struct
        Dim Scale() As Short

        Sub init()
            ' Upper bound 1 gives two elements, one per scale.
            ReDim Scale(1)

        End Sub
    End Structure

    Private m_structScale As Scale_Temp_Struct

    Public Sub New()
        m_boolRefreshTable = True
        m_intTableCommandID = 74
        m_structScale.init()
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then CopyDataVer1(data_direction)
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer
        Dim len As Integer = 1

        For index = 0 To m_structScale.Scale.Length - 1
            DalnoMex.Utilities.ElementConverter(conv_buf, m_structScale.Scale(index), data_direction, len, IsBigEndian)
        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' For versions other than 1 the function returns False.
        If Table_Version = 1 Then Return DisplayDataGridVer1(dg_display)
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim col As Integer

        dg_display.TheDataGrid.ReadOnly = True
        For col = 0 To 1
            dg_display.ColumnAlignment(col) = DataGridViewContentAlignment.MiddleCenter
            ' Standard .NET composite format that shows one decimal place, so 12 displays as 12.0.
            dg_display.ColumnFormat(col) = "{0:0.0}"

        Next

        ' Header is the translated word followed by a suffix, so both columns share one
        ' translation and differ only by -1 and -2.
        dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language("Scale") & "-1")
        dg_display.TheDataGrid.Columns(1).HeaderText = CStr(Language("Scale") & "-2")

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)

        End If


    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)


        ' Inclusive bound with m_intTableTotalRows at 1 gives rows 0 and 1, one per Scale element.
        For row = 0 To m_intTableTotalRows

            ' Zero and every negative reading show as Error: -5 shows Error, while 120 goes on to
            ' the conversion.
            If (m_structScale.Scale(row) <= 0) Then
                dg_table(0, row, -1) = Language("Error")
            Else
                ' Only positive values reach this call, widened to Long first.
                dg_table(0, row, -1) = UnSign_to_Unsign_Int(CLng(m_structScale.Scale(row)))
            End If

        Next row

        UpdateHelpArray(dg_table)


    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim my_table As New DataTable

        my_table = dg_table.GetDataTable.Copy

        ' Chart arguments 41 and 0, where the pulse tables pass 40.
        m_objChart = New ZalviNo.Chart(my_table, form_title, file_path, TableCaption, 41, 0)

        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True
        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        Return True
    End Function

End Class

''' <summary>
''' SCALE_1 is 0 and SCALE_2 is 1, the same as the indexes of the Scale array.
''' </summary>
Public Enum SCALES
    SCALE_1
    SCALE_2
End Enum
