' Builds a read-only daily feed-conversion table, and a chart of it, from scale weights, a feed
' history and a mortality history. InitializeTable picks the two histories out of the related
' objects. SetRowsAndColsNum fixes four columns and up to 80 rows.
' ConvertDataFromStructureToDataTable then fills the average weight, daily feed and ratio columns,
' and LoadChart plots that filled table.
Imports DalnoMex

Public Class FeedConversion
    Inherits ScaleHistory

    Private _HistoryMortality As HistoryMortality
    Private _HistoryFeed As HistoryFeed

    Public Sub New()
        _ShowColumnsHeader = True
        select_last_row = True

        m_intTableCommandID = 96

    End Sub

    ''' <summary>
    ''' Related objects are matched by runtime type name, and each history runs
    ''' Efficiency_CalculateOffset before the table reads it. If a history is absent, its field
    ''' stays Nothing and the conversion below ends in its catch block.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Dim i As Integer
        Dim obj_name As String
        For i = 0 To _RelatedObjects.Count - 1
            obj_name = _RelatedObjects(i).GetType.Name()
            Select Case obj_name
                Case "HistoryMortality"
                    _HistoryMortality = _RelatedObjects(i)
                    _HistoryMortality.Efficiency_CalculateOffset()
                Case "HistoryFeed"
                    _HistoryFeed = _RelatedObjects(i)
                    _HistoryFeed.Efficiency_CalculateOffset()
            End Select
        Next

    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim i As Integer
        For i = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("PP_P_Feed_Conversion" & i)
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next


        ' Weight shows two decimals in pounds and three otherwise.
        If WeightUnit = WeightUnits.lb Then
            dg_display.ColumnFormat(1) = "{0:0.00}"
        Else
            dg_display.ColumnFormat(1) = "{0:0.000}"
        End If
        dg_display.ColumnFormat(2) = "{0:0}"
        dg_display.ColumnFormat(3) = "{0:0.00}"
        dg_display.TheDataGrid.ReadOnly = True

        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        ' Rows follow the growth day but stop at 80, so day 95 gives 80 rows and day 30 gives 30.
        If m_intGrowthDay > 80 Then
            m_intTableTotalRows = 80
        Else
            m_intTableTotalRows = m_intGrowthDay
        End If
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim row_index As Integer
        ' Index n holds the feed summed over rows 0 to n-1, so slot 0 stays unused and the array
        ' needs one slot beyond the row count.
        Dim total_feed(m_intTableTotalRows) As Int64
        For row_index = 0 To m_intTableTotalRows - 1
            dg_table(row_index, 0, -1) = increase(m_intStartDayToDisplay)
        Next
        Try
            ' Sexed mode averages two scales, and mixed mode averages four devices converted to
            ' the view unit.
            If m_enumScaleMode = ScaleMode.Sexed Then
                For row_index = 0 To m_intTableTotalRows - 1
                    dg_table(row_index, 1, -1) = Scale_Math_FC(GetWeight_SEXED(row_index + 1, Sexed_Devices.Scale_1), GetWeight_SEXED(row_index + 1, Sexed_Devices.Scale_2), 0, 0)
                Next
            Else
                For row_index = 0 To m_intTableTotalRows - 1
                    dg_table(row_index, 1, -1) = Scale_Math_FC(WeightToViewNoFormat(GetWeight_MIXED(row_index, Mixed_Devices.Female_1)), WeightToViewNoFormat(GetWeight_MIXED(row_index, Mixed_Devices.Female_2)), WeightToViewNoFormat(GetWeight_MIXED(row_index, Mixed_Devices.Male_1)), WeightToViewNoFormat(GetWeight_MIXED(row_index, Mixed_Devices.Male_2)))
                Next
            End If

            ' Example: feeds 10, 12 and 15 give totals 10, 22 and 37 at indexes 1, 2 and 3. Val
            ' reads each cell back after WeightToView has formatted it.
            For row_index = 1 To m_intTableTotalRows
                dg_table(row_index - 1, 2, -1) = WeightToView(_HistoryFeed(row_index - 1).Daily_Feed(0), False)
                If row_index > 1 Then
                    total_feed(row_index) = total_feed(row_index - 1) + Val(dg_table(row_index - 1, 2, -1))
                Else
                    total_feed(row_index) = Val(dg_table(row_index - 1, 2, -1))
                End If
            Next

            For row_index = 0 To m_intTableTotalRows - 1
                ' A zero average weight shows the not-available text instead of dividing.
                ' Otherwise the ratio is the running total over Update(0) of the mortality row
                ' times the weight, e.g. 37 / (100 * 2.1).
                If Val(dg_table(row_index, 1, -1)) = 0 Then
                    dg_table(row_index, 3, -1) = Language("PP_na")
                Else
                    dg_table(row_index, 3, -1) = total_feed(row_index + 1) / (_HistoryMortality(row_index).Update(0) * (Val(dg_table(row_index, 1, -1))))
                End If
            Next
        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Divides the sum by the sum of signs, so zero weights drop out: 2.0, 2.2, 0 and 0 give 4.2 /
    ''' 2 = 2.1. If the signs cancel, as with all zeros or 2 and -1 with two zeros, it returns 0.
    ''' </summary>
    Private Function Scale_Math_FC(ByVal Weight1 As Single, ByVal Weight2 As Single, ByVal Weight3 As Single, ByVal Weight4 As Single) As Single
        Dim Sign As Single
        Dim tmp_weight As Single = 0
        Sign = Math.Sign(Weight1) + Math.Sign(Weight2) + Math.Sign(Weight3) + Math.Sign(Weight4)
        If Sign = 0 Then
            Return 0
        End If

        tmp_weight = (Weight1 + Weight2 + Weight3 + Weight4) / Sign
        Return tmp_weight
    End Function


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub
    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim dt As New DataTable
        dt = dg_table.GetDataTable.Copy
        ' Non-numeric ratio cells, such as the not-available text, become 0 in the copy, so the
        ' chart gets numbers while the grid keeps its text.
        For j As Integer = 0 To dt.Rows.Count - 1
            If Not IsNumeric(dt.Rows(j).Item(3)) Then
                dt.Rows(j).Item(3) = 0
            End If
        Next
        m_objChart = New ZalviNo.Chart(dt, form_title, file_path, Me.TableCaption, 18, 0)
        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = False
        m_objChart.AxisYInterval = 0
        m_objChart.InitializeChart()
        m_objChart.ShowChart()

        m_objChart.SetYAxisType(Dundas.Charting.WinControl.AxisType.Secondary, 1)
        Return True
    End Function


End Class
