' Builds a read-only feed conversion table with four columns: day number, average weight, daily
' feed and feed conversion. Rows come from one of two sources. The first is the scale history this
' class inherits, plus the feed and mortality histories found in InitializeTable. The second, used
' by Collect_UpdateGrid, is the tbl_SCALE, tbl_FEED and tbl_MORTALITY database tables. Both paths
' keep a running feed total indexed from 1 and divide it by a mortality value times the same row's
' weight. InitializeTable must run before ConvertDataFromStructureToDataTable, and ReadFromDB
' before Collect_UpdateGrid, because each later step reads what the earlier one stored.
Imports DalnoMex
Imports ZalviNo
Public Class FeedConversion
Inherits ScaleHistory

    ''' <summary>
    ''' Both histories are set from the related objects in InitializeTable and are read by
    ''' ConvertDataFromStructureToDataTable, so they must be supplied as related objects before the
    ''' table is converted.
    ''' </summary>
    Dim m_objHisMortality As HistoryMortality
    Dim m_objHisFeed As HistoryFeed

    Public Sub New()
        _ShowColumnsHeader = True
        select_last_row = True
    End Sub

    ''' <summary>
    ''' Chooses which scale data fills column 1: Unsorted takes the Sexed average and any other mode
    ''' the Mixed average. In Collect_UpdateGrid the mode picks two or four database columns
    ''' instead.
    ''' </summary>
    Public Property BirdScaleMode() As ScaleMode
        Get
            Return m_enumScaleMode
        End Get
        Set(ByVal Value As ScaleMode)
            m_enumScaleMode = Value
        End Set
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Matching is on the runtime type name, so an object of a derived type is not picked up,
        ' and a later object of the same type replaces an earlier one.
        For i As Int32 = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects.Item(i).GetType.Name
                Case "HistoryMortality"
                    m_objHisMortality = CType(_RelatedObjects.Item(i), HistoryMortality)
                Case "HistoryFeed"
                    m_objHisFeed = CType(_RelatedObjects.Item(i), HistoryFeed)
            End Select
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        '' Prepare the Table columns for display
        For i As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns.Item(i).HeaderText = CType(Language("PPE_Feed_Conversion" & i), String)
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        ' Weight shows two decimals for pounds and three for kilograms, while feed is shown whole
        ' and conversion to two decimals.
        If Me.WeightUnit = WeightUnits.lbs Then
            dg_display.ColumnFormat(1) = "{0:0.00}"
        Else    'kg
            dg_display.ColumnFormat(1) = "{0:0.000}"
        End If

        dg_display.ColumnFormat(2) = "{0:0}"
        dg_display.ColumnFormat(3) = "{0:0.00}"

        dg_display.TheDataGrid.ReadOnly = True

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        ' There is one row per growth day, capped at 80: day 95 gives 80 rows, day 30 gives 30,
        ' and day 0 gives none.
        If m_intGrowthDay > 80 Then
            m_intTableTotalRows = 80
        Else
            m_intTableTotalRows = m_intGrowthDay
        End If
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' Temp_long_feed(k) holds the running feed total through day k. Index 0 stays unused so
        ' day k lines up with element k, which is why the array has one more slot than there are
        ' rows.
        Dim Temp_long_feed(m_intTableTotalRows) As Long
        Dim i As Integer


        For i = 0 To m_intTableTotalRows - 1
            dg_table(i, 0, -1) = (i + 1)
        Next

        If m_enumScaleMode = ScaleMode.Unsorted Then
            For i = 0 To m_intTableTotalRows - 1
                dg_table(i, 1, -1) = Me.GetSexedData(i, Sexed_Devices.Avarage).Weight
            Next
        Else
            For i = 0 To m_intTableTotalRows - 1
                dg_table(i, 1, -1) = Me.GetMixedData(i, Mixed_Devices.Avarage).Weight
            Next
        End If

        '----------------------------------

        'write feed data Secondery table
        For i = 1 To m_intTableTotalRows
            dg_table(i - 1, 2, -1) = Me.WeightToViewNoFormat(m_objHisFeed.his_feed(i - 1).Daily_Feed(0))
            If i > 1 Then
                ' Each total adds the day's feed as read back from the table and is rounded to a
                ' whole number by CLng: daily feeds 10, 12 and 15 give totals 10, 22 and 37.
                Temp_long_feed(i) = CLng(Temp_long_feed(i - 1) + Val(dg_table(i - 1, 2, -1)))
            Else
                Temp_long_feed(i) = CLng(Val(dg_table(i - 1, 2, -1)))
            End If
        Next

        '----------------------------------
        'Feed Conversion

        For i = 0 To m_intTableTotalRows - 1
            ' A zero or blank weight shows the PP_na language text instead of being used as a
            ' divisor.
            If Val(dg_table(i, 1, -1)) = 0 Then    'no data 
                dg_table(i, 3, -1) = Language("PP_na")
            Else
                ' Conversion is the feed total to date over the mortality history's Update(0)
                ' value times the row's weight. A total of 37, Update(0) of 10 and a weight of
                ' 1.85 give 37 / 18.5 = 2.0.
                dg_table(i, 3, -1) = Temp_long_feed(i + 1) / (m_objHisMortality.his_mortality(i).Update(0) * Val(dg_table(i, 1, -1)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Averages only the nonzero weights, counting each by Math.Sign. Weights 2, 3, 0, 0 give num 2
    ''' and a result of 2.5, and all zeros return 0. A negative weight counts as -1, so weights 2
    ''' and -1 give num 0 and return 0.
    ''' </summary>
    Private Function Scale_Math_FC(ByVal Weight1 As Single, ByVal Weight2 As Single, ByVal Weight3 As Single, ByVal Weight4 As Single) As Single
        Dim num As Single
        Dim ans As Single = 0

        num = System.Math.Sign(Weight1) + System.Math.Sign(Weight2) + System.Math.Sign(Weight3) + System.Math.Sign(Weight4)

        If num = 0 Then
            Return 0
        End If

        ans = (Weight1 + Weight2 + Weight3 + Weight4) / num
        Return ans
    End Function

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        'There is no update structure option here
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Int32, ByVal col_num As Int32, ByRef dg_table As datagridTable)
        'There is no value validation option here
    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

        Dim dt As New DataTable

        ' Works on a copy so the zeros written into column 3 below reach only the chart, not the
        ' displayed table.
        dt = dg_table.GetDataTable.Copy

        For i As Int32 = 0 To dt.Rows.Count - 1
            ' Non-numeric conversion cells, such as the PP_na text, are charted as 0.
            If Not IsNumeric(dt.Rows(i).Item(3)) Then
                dt.Rows(i).Item(3) = 0
            End If
        Next

        m_objChart = New Chart(dt, form_title, file_path, TableCaption, table_index.FeedConversion, 0)
        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = False
        m_objChart.AxisYInterval = 0

        m_objChart.InitializeChart()
        m_objChart.AddAreasToChart(1)
        m_objChart.ShowChart()
        m_objChart.SetYAxisType(Dundas.Charting.WinControl.AxisType.Secondary, 1)
        Return True
    End Function

    Public Overrides Sub ReadFromDB()

        Try
            ' The connection is closed on both success and failure, and any exception is rethrown.
            ' The rows stay in m_objCollectDatabase.DataTable for Collect_UpdateGrid to use.
            m_objCollectDatabase.OpenConnection("")
            m_objCollectDatabase.Read("SELECT * FROM tbl_SCALE")
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try

    End Sub

    Public Overrides Sub Collect_UpdateGrid(ByRef grid As System.Windows.Forms.DataGridView)

        Try
            Dim i As Int32

            'Read data from DB
            '------------------
            Dim dtbl_scale As DataTable = m_objCollectDatabase.DataTable
            m_objCollectDatabase.OpenConnection("")
            ' Read(query) refills the one DataTable, which ReadFromDB left holding tbl_SCALE, so the
            ' feed and mortality queries each read into a table of their own.
            Dim dtbl_feed As New DataTable
            m_objCollectDatabase.Read("SELECT * FROM tbl_FEED", dtbl_feed)
            m_objCollectDatabase.OpenConnection("")
            Dim dtbl_mortality As New DataTable
            m_objCollectDatabase.Read("SELECT * FROM tbl_MORTALITY", dtbl_mortality)
            m_objCollectDatabase.CloseConnection()

            'Clean table
            '----------
            grid.Rows.Clear()
            grid.Columns.Clear()

            For i = 0 To 3
                grid.Columns.Add(CType(i, String), CType(i, String))
            Next

            ' The scale table sets the row count, and feed and mortality rows are read at the same
            ' index, so those tables need at least as many rows.
            For i = 0 To dtbl_scale.Rows.Count - 1
                grid.Rows.Add()
            Next

            ' List one column only
            Dim Temp_long_feed(grid.Rows.Count) As Long

            For i = 0 To dtbl_scale.Rows.Count - 1
                grid.Item(0, i).Value = dtbl_scale.Rows(i).Item(0).ToString.Trim

            Next

            '----------------------------------
            'write scale data
            If m_enumScaleMode = ScaleMode.Unsorted Then
                For i = 0 To dtbl_scale.Rows.Count - 1
                    grid.Item(1, i).Value = Me.WeightToView(Scale_Math_FC(CSng(dtbl_scale.Rows(i).Item(1).ToString.Trim), CSng(dtbl_scale.Rows(i).Item(6).ToString.Trim), 0, 0), False)
                Next
            Else
                For i = 0 To dtbl_scale.Rows.Count - 1
                    grid.Item(1, i).Value = Me.WeightToView(Scale_Math_FC(CSng(dtbl_scale.Rows(i).Item(1).ToString.Trim), CSng(dtbl_scale.Rows(i).Item(6).ToString.Trim), CSng(dtbl_scale.Rows(i).Item(11).ToString.Trim), CSng(dtbl_scale.Rows(i).Item(16).ToString.Trim)), False)
                Next
            End If

            '----------------------------------

            'write feed data
            For i = 1 To dtbl_scale.Rows.Count
                ' Feed is rounded to a whole-number string before it is summed, so the running
                ' total adds the values shown rather than the unrounded ones.
                grid.Item(2, i - 1).Value = String.Format("{0:0}", Me.WeightToViewNoFormat(CSng(dtbl_feed.Rows(i - 1).Item(1).ToString.Trim)))
                If i > 1 Then
                    Temp_long_feed(i) = CLng(Temp_long_feed(i - 1) + Val(grid.Item(2, i - 1).Value))
                Else
                    Temp_long_feed(i) = CLng(Val(grid.Item(2, i - 1).Value))
                End If
            Next

            '----------------------------------
            'Feed Conversion

            For i = 0 To dtbl_scale.Rows.Count - 1
                If Val(grid.Item(1, i).Value) = 0 Then    'no data 
                    grid.Item(3, i).Value = Language("PP_na")
                Else
                    ' This is the same ratio as in ConvertDataFromStructureToDataTable, but the
                    ' divisor takes column 5 of tbl_MORTALITY and the result is formatted to two
                    ' decimals here.
                    grid.Item(3, i).Value = String.Format("{0:0.00}", Temp_long_feed(i + 1) / (CDbl(dtbl_mortality.Rows(i).Item(5).ToString.Trim) * Val(grid.Item(1, i).Value)))
                End If
            Next


            '---------------

            For i = 0 To 3
                grid.Columns.Item(i).HeaderText = CType(Language("PPE_Feed_Conversion" & i), String)
                grid.Columns.Item(i).Width = 100
            Next

            ' The first column is narrowed only after the loop has set every column to 100.
            grid.Columns.Item(0).Width = 80
            grid.ReadOnly = True

        Catch ex As Exception
            Throw
        End Try

    End Sub

End Class
