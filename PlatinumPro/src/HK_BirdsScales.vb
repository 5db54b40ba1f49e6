' Moves a bird-scale status record between the conv_buf byte buffer and an array-based structure,
' then shows it as a five-column grid plus a one-cell lower grid. InitializeTable must run before
' copying or display, because it alone picks the scale count (two or four) and sizes the
' structure's arrays and the record lengths. CopyData then walks the fields in buffer order
' through one of two layouts chosen by Table_Version. ConvertDataFromStructureToDataTable reads
' the same arrays back into rows, branching on table version, memory version and scale mode, and
' relies on the row count set by SetRowsAndColsNum. The AllowFeed flag goes to the lower grid
' through the shared m_objDtForDownGrid and m_objDownGridProperties.
Imports SolnoLio, DalnoMex, System.Collections.Generic, System.Windows.Forms

Public Class HK_BirdsScales : Inherits cPlatinumProTable

    ''' <summary>
    ''' Holds one record. Each per-scale array except BirdRef has one slot more than the scale
    ''' count. The display puts that last slot on the average row, which has no reference value.
    ''' </summary>
    Private Structure HK_Scales_Struct
        Dim AllowFeed As Byte
        Dim BirdRef() As UShort
        Dim BirdAvg() As UShort
        Dim LastWeight() As UShort
        Dim WeighCount() As UShort
        ''' <summary>
        ''' With Scales = 2, BirdRef gets indexes 0–1 and the other three arrays get 0–2. With
        ''' Scales = 4 they are 0–3 and 0–4. The arrays exist only after this constructor runs, so
        ''' the struct must be built this way before any copy or display.
        ''' </summary>
        Public Sub New(ByVal Scales As Integer)
            ReDim BirdRef(0 To Scales - 1)
            ReDim BirdAvg(0 To Scales)
            ReDim LastWeight(0 To Scales)
            ReDim WeighCount(0 To Scales)
        End Sub
    End Structure
    Private m_structHK As HK_Scales_Struct

    Private m_objDownGridProperties As New GridProperties

    ''' <summary>
    ''' Number of bird scales, set only in InitializeTable to 2 or 4. It bounds the copy loops and
    ''' the Total_Weight row count.
    ''' </summary>
    Private m_intTotalBirdScales As Byte

    ''' <summary>
    ''' True only for the controller types listed in InitializeTable. In the display branches it
    ''' selects the two-scale labelling ("1", "2", average) over the four-scale one.
    ''' </summary>
    Private PlatinumTotalBirdScale As Boolean

    ''' <summary>
    ''' Each read replaces m_objDownGridProperties with a new instance whose Data is the lower-grid
    ''' table. UpdateDownGrid only acts once this has happened at least once.
    ''' </summary>
    Public Overrides ReadOnly Property DownGridProperties As GridProperties
        Get
            m_objDownGridProperties = New GridProperties
            m_objDownGridProperties.TotalColumns = m_objDtForDownGrid.Columns.Count
            m_objDownGridProperties.TotalRows = m_objDtForDownGrid.Rows.Count
            ' Only one alignment entry is added, matching the single column created in
            ' InitializeTable.
            m_objDownGridProperties.ColumnsAlignment = New List(Of DataGridViewContentAlignment)
            m_objDownGridProperties.ColumnsAlignment.Add(DataGridViewContentAlignment.MiddleCenter)
            m_objDownGridProperties.Data = m_objDtForDownGrid
            Return m_objDownGridProperties
        End Get
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTableCommandID = 81 ' a choice, as no file gives its command (README)
        m_boolShowDownGrid = True
        ' The lower grid is a single cell, one column by one row.
        ' ConvertDataFromStructureToDataTable later writes the active/feed text into it.
        m_objDtForDownGrid = New DataTable
        m_objDtForDownGrid.Columns.Add()
        m_objDtForDownGrid.Rows.Add()
        'check if this platinum version has total bird scales
        Select Case m_enumPlatinumType
            ' These controller types always get two scales, whatever Table_Version is. Other types
            ' get two scales only for table version 1 and four otherwise, so version 1 always ends
            ' with two.
            Case ControllerType.Platinum_Pro, ControllerType.Platinum_ProPLUS, ControllerType.Platinum_PROFESSIONAL, _
                 ControllerType.PlatinumPLUS, ControllerType.Platinum_Pro_Touch, ControllerType.Platinum_ProPLUS_Touch, _
                 ControllerType.Platinum_PROFESSIONAL_Touch, ControllerType.PlatinumPLUS_Touch, ControllerType.Platinum_Touch
                PlatinumTotalBirdScale = True
                m_intTotalBirdScales = 2
            Case Else
                PlatinumTotalBirdScale = False
                Select Case Table_Version
                    Case 1
                        m_intTotalBirdScales = 2
                    Case Else
                        m_intTotalBirdScales = 4
                End Select
        End Select

        ' Sizing must follow the scale count, because the record size is measured from the struct
        ' with its arrays already allocated. Two scales and four scales therefore give different
        ' record sizes.
        m_structHK = New HK_Scales_Struct(m_intTotalBirdScales)
        struct_size = Utilities.sizeof(m_structHK)
        m_intRecordSize = struct_size
        ' The total is one byte more than the record. Both copy routines start their buffer index
        ' at 1 rather than 0.
        m_intTotalTableDataSize = m_intRecordSize + 1
    End Sub

    ''' <summary>
    ''' Both layouts share AllowFeed, a spare byte and the three count-plus-one arrays. They differ
    ''' only in how many BirdRef entries are copied.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case Else
                CopyDataVer2(data_direction)
        End Select
    End Sub

    Public Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer
        Dim index As Integer = 1
        Dim spare As Byte
        ' The call order here is the field order in conv_buf. Reordering or skipping a call shifts
        ' every later field.
        Utilities.ElementConverterA(conv_buf, m_structHK.AllowFeed, data_direction, index)

        ' A one-byte gap kept in the layout. On read its value is dropped into a local. On write
        ' it is the Byte default of 0.
        Utilities.ElementConverterA(conv_buf, spare, data_direction, index)

        ' Fixed at two references. This matches the struct, since table version 1 always sizes
        ' BirdRef for two scales.
        For i = 0 To 1
            Utilities.ElementConverterA(conv_buf, m_structHK.BirdRef(i), data_direction, index)
        Next

        ' Inclusive upper bound: with two scales this copies three values, indexes 0–2, filling
        ' the extra average slot.
        For i = 0 To m_intTotalBirdScales
            Utilities.ElementConverterA(conv_buf, m_structHK.BirdAvg(i), data_direction, index)
        Next

        For i = 0 To m_intTotalBirdScales
            Utilities.ElementConverterA(conv_buf, m_structHK.LastWeight(i), data_direction, index)
        Next

        For i = 0 To m_intTotalBirdScales
            Utilities.ElementConverterA(conv_buf, m_structHK.WeighCount(i), data_direction, index)
        Next
    End Sub

    Public Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Dim i As Integer
        Dim index As Integer = 1
        Dim spare As Byte
        Utilities.ElementConverterA(conv_buf, m_structHK.AllowFeed, data_direction, index)

        Utilities.ElementConverterA(conv_buf, spare, data_direction, index)

        ' References run 0 to count − 1 (two or four entries). The three arrays below run one
        ' further, to include the average slot.
        For i = 0 To m_intTotalBirdScales - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.BirdRef(i), data_direction, index)
        Next

        For i = 0 To m_intTotalBirdScales
            Utilities.ElementConverterA(conv_buf, m_structHK.BirdAvg(i), data_direction, index)
        Next

        For i = 0 To m_intTotalBirdScales
            Utilities.ElementConverterA(conv_buf, m_structHK.LastWeight(i), data_direction, index)
        Next

        For i = 0 To m_intTotalBirdScales
            Utilities.ElementConverterA(conv_buf, m_structHK.WeighCount(i), data_direction, index)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' Centres all five data columns. Their count matches the m_intTableTotalColumns value set
        ' in SetRowsAndColsNum.
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(4) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.ColumnHeadersHeight = 27

        ' The label column has a header only in Total_Weight mode. In the other modes its cells
        ' already carry female/male wording.
        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        If m_enumScaleMode = ScaleMode.Total_Weight Then
            dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Scales")
        End If
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("HK_ScalesAndFeedAvg")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("HK_ScalesAndFeedRef")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("HK_ScalesAndFeedLast")
        dg_display.TheDataGrid.Columns(4).HeaderText = Language("HK_ScalesAndFeedNo")

        ' Passing False reattaches the lower-grid table without invoking the update callback. The
        ' callback runs later, from ConvertDataFromStructureToDataTable.
        UpdateDownGrid(False)

        Return True
    End Function

    ''' <summary>
    ''' ScaleMode values not listed leave m_intTableTotalRows unchanged.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        Select Case m_enumScaleMode
            Case ScaleMode.Total_Weight
                ' One row per scale plus the average row: 2 scales give 3 rows, 4 scales give 5.
                ' These bounds match the count-plus-one arrays.
                m_intTableTotalRows = m_intTotalBirdScales + 1
            Case ScaleMode.Male_Female
                m_intTableTotalRows = 3 '2+1
            Case ScaleMode.Male, ScaleMode.Female
                m_intTableTotalRows = 2
        End Select
    End Sub

    ''' <summary>
    ''' In every branch, row i reads index i of the average, last-weight and count arrays, and the
    ''' last row is labelled as the average. Reference weights are filled only on rows below the
    ''' scale count. Weights are divided by 1000 with floating division before formatting, so a
    ''' stored 2350 is passed to WeightToView as 2.35.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim i As Integer

        Select Case Table_Version
            Case 1
                ' Version 1 always has two scales, so rows 0 and 1 are the scales and row 2 is the
                ' average. Male_Female only swaps the labels.
                dg_table(0, 0) = "1"
                dg_table(1, 0) = "2"
                If m_enumScaleMode = ScaleMode.Male_Female Then
                    dg_table(0, 0) = Language("PP_BIRD_INVENTORY_female")
                    dg_table(1, 0) = Language("PP_BIRD_INVENTORY_male")
                End If
                dg_table(2, 0) = Language("HK_ScalesAndFeedAvg")
                For i = 0 To m_intTableTotalRows - 1
                    dg_table(i, 1) = WeightToView(m_structHK.BirdAvg(i) / 1000, False)
                    ' The average row (index 2) gets no reference value; BirdRef has only indexes
                    ' 0 and 1.
                    If i < 2 Then
                        dg_table(i, 2) = WeightToView(m_structHK.BirdRef(i) / 1000, False)
                    End If
                    dg_table(i, 3) = WeightToView(m_structHK.LastWeight(i) / 1000, False)
                    dg_table(i, 4) = m_structHK.WeighCount(i)
                Next
            Case Else
                ' Memory versions 1 to 22 branch only on Male_Female versus anything else. Later
                ' versions branch on each scale mode separately.
                Select Case m_intMemoryVersion
                    Case 1 To 22
                        If m_enumScaleMode = ScaleMode.Male_Female Then
                            dg_table(0, 0) = Language("PP_BIRD_INVENTORY_female")
                            dg_table(1, 0) = Language("PP_BIRD_INVENTORY_male")
                            dg_table(2, 0) = Language("HK_ScalesAndFeedAvg")
                            For i = 0 To m_intTableTotalRows - 1
                                dg_table(i, 1) = WeightToView(m_structHK.BirdAvg(i) / 1000, False)
                                If i < 2 Then
                                    dg_table(i, 2) = WeightToView(m_structHK.BirdRef(i) / 1000, False)
                                End If
                                dg_table(i, 3) = WeightToView(m_structHK.LastWeight(i) / 1000, False)
                                dg_table(i, 4) = m_structHK.WeighCount(i)
                            Next
                        Else
                            ' Chooses the labelling by controller family. The True case has two
                            ' scales and the False case four, as set in InitializeTable.
                            Select Case PlatinumTotalBirdScale
                                Case True
                                    dg_table(0, 0) = "1"
                                    dg_table(1, 0) = "2"
                                    dg_table(2, 0) = Language("HK_ScalesAndFeedAvg")
                                    For i = 0 To m_intTableTotalRows - 1
                                        dg_table(i, 1) = WeightToView(m_structHK.BirdAvg(i) / 1000, False)
                                        If i < 2 Then
                                            dg_table(i, 2) = WeightToView(m_structHK.BirdRef(i) / 1000, False)
                                        End If
                                        dg_table(i, 3) = WeightToView(m_structHK.LastWeight(i) / 1000, False)
                                        dg_table(i, 4) = m_structHK.WeighCount(i)
                                    Next
                                Case False
                                    dg_table(0, 0) = "1"
                                    dg_table(1, 0) = "2"
                                    ' Four scale rows (0–3) then the average on row 4, matching
                                    ' the five rows from SetRowsAndColsNum for four scales.
                                    dg_table(2, 0) = "3"
                                    dg_table(3, 0) = "4"
                                    dg_table(4, 0) = Language("HK_ScalesAndFeedAvg")
                                    For i = 0 To m_intTableTotalRows - 1
                                        dg_table(i, 1) = WeightToView(m_structHK.BirdAvg(i) / 1000, False)
                                        ' Uses the scale count instead of 2, so rows 0–3 get
                                        ' references and row 4 does not.
                                        If i < m_intTotalBirdScales Then
                                            dg_table(i, 2) = WeightToView(m_structHK.BirdRef(i) / 1000, False)
                                        End If
                                        dg_table(i, 3) = WeightToView(m_structHK.LastWeight(i) / 1000, False)
                                        dg_table(i, 4) = m_structHK.WeighCount(i)
                                    Next
                            End Select
                        End If
                    Case Else
                        Select Case m_enumScaleMode
                            Case ScaleMode.Total_Weight
                                Select Case PlatinumTotalBirdScale
                                    Case True
                                        dg_table(0, 0) = "1"
                                        dg_table(1, 0) = "2"
                                        dg_table(2, 0) = Language("HK_ScalesAndFeedAvg")
                                        For i = 0 To m_intTableTotalRows - 1
                                            dg_table(i, 1) = WeightToView(m_structHK.BirdAvg(i) / 1000, False)
                                            If i < 2 Then
                                                dg_table(i, 2) = WeightToView(m_structHK.BirdRef(i) / 1000, False)
                                            End If
                                            dg_table(i, 3) = WeightToView(m_structHK.LastWeight(i) / 1000, False)
                                            dg_table(i, 4) = m_structHK.WeighCount(i)
                                        Next
                                    Case False
                                        dg_table(0, 0) = "1"
                                        dg_table(1, 0) = "2"
                                        dg_table(2, 0) = "3"
                                        dg_table(3, 0) = "4"
                                        dg_table(4, 0) = Language("HK_ScalesAndFeedAvg")
                                        For i = 0 To m_intTableTotalRows - 1
                                            dg_table(i, 1) = WeightToView(m_structHK.BirdAvg(i) / 1000, False)
                                            If i < m_intTotalBirdScales Then
                                                dg_table(i, 2) = WeightToView(m_structHK.BirdRef(i) / 1000, False)
                                            End If
                                            dg_table(i, 3) = WeightToView(m_structHK.LastWeight(i) / 1000, False)
                                            dg_table(i, 4) = m_structHK.WeighCount(i)
                                        Next
                                End Select
                            Case ScaleMode.Male_Female
                                dg_table(0, 0) = Language("PP_BIRD_INVENTORY_female")
                                dg_table(1, 0) = Language("PP_BIRD_INVENTORY_male")
                                dg_table(2, 0) = Language("HK_ScalesAndFeedAvg")
                                For i = 0 To m_intTableTotalRows - 1
                                    dg_table(i, 1) = WeightToView(m_structHK.BirdAvg(i) / 1000, False)
                                    If i < 2 Then
                                        dg_table(i, 2) = WeightToView(m_structHK.BirdRef(i) / 1000, False)
                                    End If
                                    dg_table(i, 3) = WeightToView(m_structHK.LastWeight(i) / 1000, False)
                                    dg_table(i, 4) = m_structHK.WeighCount(i)
                                Next
                            ' Two rows: the single scale on row 0 and the average on row 1. The
                            ' guard limits the reference to row 0, read from BirdRef(0).
                            Case ScaleMode.Female
                                dg_table(0, 0) = Language("PP_BIRD_INVENTORY_female")
                                dg_table(1, 0) = Language("HK_ScalesAndFeedAvg")
                                For i = 0 To m_intTableTotalRows - 1
                                    dg_table(i, 1) = WeightToView(m_structHK.BirdAvg(i) / 1000, False)
                                    If i < m_intTableTotalRows - 1 Then
                                        dg_table(i, 2) = WeightToView(m_structHK.BirdRef(i) / 1000, False)
                                    End If
                                    dg_table(i, 3) = WeightToView(m_structHK.LastWeight(i) / 1000, False)
                                    dg_table(i, 4) = m_structHK.WeighCount(i)
                                Next
                            Case ScaleMode.Male
                                dg_table(0, 0) = Language("PP_BIRD_INVENTORY_male")
                                dg_table(1, 0) = Language("HK_ScalesAndFeedAvg")
                                ' Average, last weight and count come from indexes 0 and 1. The
                                ' reference for row 0 is read from BirdRef(1).
                                For i = 0 To m_intTableTotalRows - 1
                                    dg_table(i, 1) = WeightToView(m_structHK.BirdAvg(i) / 1000, False)
                                    If i < m_intTableTotalRows - 1 Then
                                        dg_table(i, 2) = WeightToView(m_structHK.BirdRef(i + 1) / 1000, False)
                                    End If
                                    dg_table(i, 3) = WeightToView(m_structHK.LastWeight(i) / 1000, False)
                                    dg_table(i, 4) = m_structHK.WeighCount(i)
                                Next
                        End Select
                End Select
        End Select

        ' The resource key is built by appending the numeric AllowFeed, so a value of 1 looks up
        ' "PP_Yes_No1" and 0 looks up "PP_Yes_No0".
        m_objDtForDownGrid.Rows(0).Item(0) = Language("PP_Active") & " : " & Language("PP_Yes_No" & m_structHK.AllowFeed.ToString)
        ' Called with the default True, so the lower-grid callback runs with the refreshed table.
        UpdateDownGrid()

    End Sub

    ''' <summary>
    ''' This reads m_objDownGridProperties, which the DownGridProperties getter builds anew. The
    ''' refresh only goes ahead once that instance has a data table attached (by the getter).
    ''' </summary>
    Private Sub UpdateDownGrid(Optional ByVal UpdateGrid As Boolean = True)
        ' Before the getter has run, the properties object has never had Data set, so nothing is
        ' pushed.
        If Not IsNothing(m_objDownGridProperties.Data) Then
            m_objDownGridProperties.Data = m_objDtForDownGrid
            ' False is used from PrepareGridForDisplay to refresh the Data reference without
            ' triggering a redraw.
            If UpdateGrid = True Then
                ' Hands the same properties instance the getter built to the callback held in the
                ' base class.
                m_objUpdateLowerGridMethod(m_objDownGridProperties)
            End If
        End If
    End Sub

End Class
