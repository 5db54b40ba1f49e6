' Shows the most recent weight readings of up to four channels as a read-only grid, newest first.
' CopyData fills per-channel buffers from the device record: 100 readings per channel in version
' 1, or MAX_NOF_WEIGHTS512 weight-and-time entries in any other version, which is then treated as
' 9. InitializeTable picks the related GlobalSetting and WeightPointer objects and the column
' headers, and SetRowsAndColsNum sizes the grid from the channel pointers.
' ConvertDataFromStructureToDataTable then unrolls each circular buffer backwards from its
' pointer. In dual-scale mode all four channels are shown; otherwise only channels 0 and 1, as
' scale 1 and scale 2.
Option Explicit On
Imports System.Windows.Forms
Imports DalnoMex

Public Class Last100Weights
    Inherits SolnoLio.cTable
    ''' <summary>
    ''' Version 9 data: for each of the four channels, a circular buffer of entries holding a weight
    ''' and a time, whose newest entry sits at that channel's pointer minus one.
    ''' </summary>
    Private scale_buffer(3, 511) As Last512Weights_Struct
    ''' <summary>
    ''' Version 1 data: 100 Int16 readings per channel, also circular; each is divided by 1000 to
    ''' get the value shown when the unit is kilograms.
    ''' </summary>
    Private weights_reads(3, 99) As Int16

    ''' <summary>
    ''' Channel indexes into both buffers and into _WeightPointer; in single-scale mode channels 0
    ''' and 1 serve as scale 1 and scale 2, and channels 2 and 3 are not shown.
    ''' </summary>
    Private Const FEMALE_1 As Byte = 0, MALE_1 As Byte = 1
    Private Const FEMALE_2 As Byte = 2, MALE_2 As Byte = 3
    Private Const SCALE_1 As Byte = 0, SCALE_2 As Byte = 1
    ''' <summary>
    ''' Readings per channel in version 1, equal to the second bound of weights_reads plus one.
    ''' </summary>
    Private Const NOF_READ As Byte = 100
    ''' <summary>
    ''' Both are taken from the related objects in InitializeTable; the WeightPointer holds one
    ''' running pointer per channel that can exceed the buffer length.
    ''' </summary>
    Private _GlobalSetting As GlobalSetting
    Private _WeightPointer As WeightPointer

    ''' <summary>
    ''' Set only when a pointer exceeds the buffer length. Version 1 clears it for a channel whose
    ''' pointer does not; version 9 never clears it, so a nonzero value carries over there.
    ''' </summary>
    Private new_weight_pointer(3) As Integer
    ''' <summary>
    ''' Header text per grid column; its count must match m_intTableTotalColumns from
    ''' SetRowsAndColsNum, because PrepareGridForDisplay looks it up by column index.
    ''' </summary>
    Private m_strListColumnHeaderText As New List(Of String)

    Public Sub New()
        MyBase.New()
        ' Fixed command ID for this table, kept in the base-class field.
        m_intTableCommandID = 98
        _ShowColumnsHeader = True
        enable_column_sorting = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Initializing of the object that contained in the list "_RelatedObjects"
        For i As Integer = 0 To _RelatedObjects.Count - 1
            ' Matching is by runtime type name, so an object whose class has another name, a
            ' subclass included, is not picked up and the field stays Nothing.
            Select Case _RelatedObjects.Item(i).GetType().Name
                Case "GlobalSetting"
                    _GlobalSetting = DirectCast(_RelatedObjects.Item(i), GlobalSetting)
                Case "WeightPointer"
                    _WeightPointer = DirectCast(_RelatedObjects.Item(i), WeightPointer)
            End Select
        Next
        ' Remove the un-used related objects
        If m_enumScaleMode <> ScaleMode.ENUM_DEFINED_IN_SETTINGS Then
            RemoveUnUsedRelatedTables("GlobalSetting")
        End If
        ' Headers follow the scale mode as it stands now. Version 1 has rank and weight columns
        ' only; other versions add a time column per scale, and dual mode gives each scale a
        ' female and a male weight column instead of one.
        If (Table_Version = 1) Then
            m_intRecordSize = 2
            m_strListColumnHeaderText.AddRange(New String() {Language.Item("PP_Count") & " 1", Language.Item("PP_Scale") & " 1", Language.Item("PP_Count") & " 2", Language.Item("PP_Scale") & " 2"})
            If (m_enumScaleMode = ScaleMode.ENUM_DUAL_SCALE) Then
                m_strListColumnHeaderText.Clear()
                m_strListColumnHeaderText.AddRange(New String() {Language.Item("PP_Count") & " 1", Language.Item("PP_Female") & " 1", Language.Item("PP_Male") & " 1", Language.Item("PP_Count") & " 2", Language.Item("PP_Female") & " 2", Language.Item("PP_Male") & " 2"})
            End If
        Else
            If (Table_Version <> 1) Then
                ' Any version other than 1 uses the version 9 layout, since CopyData later forces
                ' such a version to 9.
                m_intRecordSize = 4
                m_strListColumnHeaderText.Clear()
                m_strListColumnHeaderText.AddRange(New String() {Language.Item("PP_Count") & " 1", Language.Item("PP_Time") & " 1", Language.Item("PP_Scale") & " 1", Language.Item("PP_Count") & " 2", Language.Item("PP_Time") & " 2", Language.Item("PP_Scale") & " 2"})
                If (m_enumScaleMode = ScaleMode.ENUM_DUAL_SCALE) Then
                    m_strListColumnHeaderText.Clear()
                    m_strListColumnHeaderText.AddRange(New String() {Language.Item("PP_Count") & " 1", Language.Item("PP_Time") & " 1", Language.Item("PP_Female") & " 1", Language.Item("PP_Male") & " 1", Language.Item("PP_Count") & " 2", Language.Item("PP_Time") & " 2", Language.Item("PP_Female") & " 2", Language.Item("PP_Male") & " 2"})
                End If
            End If
        End If
    End Sub ' InitializeTable

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' A mode taken from settings is resolved once: the field is overwritten, so later calls
        ' keep that mode even if the setting changes. Needs _GlobalSetting from InitializeTable.
        If (m_enumScaleMode = ScaleMode.ENUM_DEFINED_IN_SETTINGS) Then
            m_enumScaleMode = _GlobalSetting.ScaleMode
        End If
        If (Table_Version = 1) Then
            CopyDataVer1(data_direction)
        Else
            ' Every version other than 1 becomes 9 so that SetRowsAndColsNum and
            ' ConvertDataFromStructureToDataTable, which test for 9, handle it.
            Table_Version = 9
            CopyDataVer9(data_direction)
        End If
    End Sub 'CopyData

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' j is the position in conv_buf shared by all four loops, starting at 1 and not changed
        ' here, so the order of the loops fixes the record layout: FEMALE_1 readings, then MALE_1,
        ' FEMALE_2 and MALE_2.
        Dim i As Integer, j As Integer = 1
        Try
            For i = 0 To NOF_READ - 1
                Utilities.ElementConverter(conv_buf, weights_reads(FEMALE_1, i), data_direction, j, IsBigEndian)
            Next i
            For i = 0 To NOF_READ - 1
                Utilities.ElementConverter(conv_buf, weights_reads(MALE_1, i), data_direction, j, IsBigEndian)
            Next i
            For i = 0 To NOF_READ - 1
                Utilities.ElementConverter(conv_buf, weights_reads(FEMALE_2, i), data_direction, j, IsBigEndian)
            Next i
            For i = 0 To NOF_READ - 1
                Utilities.ElementConverter(conv_buf, weights_reads(MALE_2, i), data_direction, j, IsBigEndian)
            Next i
        Catch ex As Exception
            ' A conversion error is reported to the user rather than raised, and the remaining
            ' readings are skipped.
            MessageBox.Show(ex.Message, "Last100Weights::CopyDataVer1")
        End Try
    End Sub 'CopyDataVer1

    Private Sub CopyDataVer9(ByVal data_direction As DataDirection)
        ' Layout is channel 0 to 3 in turn, each MAX_NOF_WEIGHTS512 pairs of weight then time;
        ' with no Try here, conversion errors reach the caller.
        Dim i As Integer, j As Integer = 1
        For wp As Integer = 0 To 3           'weight pointer loop
            For i = 0 To MAX_NOF_WEIGHTS512 - 1
                Utilities.ElementConverter(conv_buf, scale_buffer(wp, i).weights, data_direction, j, IsBigEndian)
                Utilities.ElementConverter(conv_buf, scale_buffer(wp, i).time, data_direction, j, IsBigEndian)
            Next i
        Next 'wp
    End Sub 'CopyDataVer9

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Try
            ' Relies on SetRowsAndColsNum having set the column count; an index past the header
            ' list throws, is reported, and the method returns False.
            For i As Integer = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
                dg_display.TheDataGrid.Columns(i).HeaderText = m_strListColumnHeaderText(i)
            Next i

            ' Read-only, matching UpdateStruct, which writes nothing back.
            dg_display.TheDataGrid.ReadOnly = True
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Last100Weights::DisplayDataGrid")
            Return False
        End Try
    End Function 'PrepareGridForDisplay

    ''' <summary>
    ''' Rows equal the largest pointer among the shown channels, capped at the buffer length: single
    ''' mode with pointers 37 and 250 in version 1 gives 100 rows. Single mode reads channels 0 and
    ''' 1 only.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        If (Table_Version = 1) Then
            If (m_enumScaleMode = ScaleMode.ENUM_DUAL_SCALE) Then
                m_intTableTotalColumns = 6
                ' The pointers are read raw here, and the UpdateDataGrid methods later fold them
                ' into range in place; a count taken after conversion would shrink, e.g. a pointer
                ' of 150 becomes 50.
                m_intTableTotalRows = Math.Max(Math.Max(_WeightPointer(FEMALE_1), _WeightPointer(MALE_1)), Math.Max(_WeightPointer(FEMALE_2), _WeightPointer(MALE_2)))
                If (m_intTableTotalRows > 100) Then m_intTableTotalRows = 100
            Else
                m_intTableTotalColumns = 4
                m_intTableTotalRows = Math.Max(_WeightPointer(FEMALE_1), _WeightPointer(MALE_1))
                If (m_intTableTotalRows > 100) Then m_intTableTotalRows = 100
            End If
        End If
        ' Version 9 adds a time column per scale, hence 8 and 6 columns instead of 6 and 4.
        If (Table_Version = 9) Then
            If (m_enumScaleMode = ScaleMode.ENUM_DUAL_SCALE) Then
                m_intTableTotalColumns = 8
                m_intTableTotalRows = Math.Max(Math.Max(_WeightPointer(FEMALE_1), _WeightPointer(MALE_1)), Math.Max(_WeightPointer(FEMALE_2), _WeightPointer(MALE_2)))
                If (m_intTableTotalRows > MAX_NOF_WEIGHTS512) Then m_intTableTotalRows = MAX_NOF_WEIGHTS512
            Else
                m_intTableTotalColumns = 6
                m_intTableTotalRows = Math.Max(_WeightPointer(FEMALE_1), _WeightPointer(MALE_1))
                If (m_intTableTotalRows > MAX_NOF_WEIGHTS512) Then m_intTableTotalRows = MAX_NOF_WEIGHTS512
            End If
        End If
    End Sub 'SetRowsAndColsNum

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' Other version values fill nothing; CopyData has already turned every version other than
        ' 1 into 9.
        If (Table_Version = 1) Then
            UpdateDataGridVer1(dg_table)
        ElseIf (Table_Version = 9) Then
            UpdateDataGridVer9(dg_table)
        End If
    End Sub 'ConvertDataFromStructureToDataTable

    '12/10/05 - add to the table the word PP_lastweight
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        ' Rebuilds each channel's readings newest first as strings in local arrays, then lays them
        ' out in the grid with a rank column per scale.
        Dim i As Integer, j As Integer
        Dim scales_start_buf(3) As Integer
        Dim scale_total_weights(3, 99) As String
        Dim scale_total_w_num_only(1, 99) As String
        Dim res As String
        Dim index_of_max_force(3) As Integer
        ' 2 means single mode, so the channel loops stop at 1; dual mode sets 0 so they reach 3.
        Dim first_scale As Byte = 2
        Dim end_of_wc_pointer As Integer
        'To display last (100) weights
        If m_enumScaleMode = ScaleMode.ENUM_DUAL_SCALE Then first_scale = SCALE_1
        Try
            ' For a pointer p above 100, p=250 gives index_of_max_force 50, new_weight_pointer 50,
            ' p folded to 50 and newest index 49; p=200 gives 0, 100, 100 and 99.
            For i = FEMALE_1 To 3 - first_scale           'update the pointer
                If (_WeightPointer(i) > 100) Then
                    index_of_max_force(i) = _WeightPointer(i) Mod 100
                    new_weight_pointer(i) = 100 - index_of_max_force(i)
                Else
                    new_weight_pointer(i) = 0
                End If
                ' The folded value, 1 to 100, is written back into the shared WeightPointer
                ' object; a pointer of 0 gives start index -1, so that channel adds no rows.
                If (_WeightPointer(i) > 100) Then _WeightPointer(i) = (_WeightPointer(i) - 1) Mod 100 + 1
                scales_start_buf(i) = _WeightPointer(i) - 1
            Next i
            ' Gives 3 in dual mode and 1 in single mode, the same channel range as the loop above.
            end_of_wc_pointer = scales_start_buf.Length - (1 + first_scale)
            For i = 0 To end_of_wc_pointer
                j = 0
                For A As Integer = scales_start_buf(i) To 0 Step -1           'fill from weightPointer to 0
                    ' The value over 1000 is shown as is for kilograms; otherwise it is converted
                    ' for display and given three decimals.
                    res = CStr(weights_reads(i, A) / 1000)
                    If (weight_unit = WeightUnits.ENUM_KG) Then
                        scale_total_weights(i, j) = res
                    Else
                        scale_total_weights(i, j) = String.Format("{0:0.000}", WeightToViewNoFormat(CSng(res)))
                    End If
                    ' And binds tighter than Or: dual mode sends channels 0 and 1 to the scale 1
                    ' rank column and 2 and 3 to scale 2, while single mode sends channel 0 to
                    ' scale 1 and channel 1 to scale 2. The rank is j + 1.
                    If ((first_scale = 0) And (i < 2) Or (first_scale = 2) And (i = 0)) Then
                        scale_total_w_num_only(0, j) = CStr(j + 1)
                    Else
                        scale_total_w_num_only(1, j) = CStr(j + 1)
                    End If
                    j += 1
                Next A
                ' After a wrap the list is rebuilt from rank 1: indexes index_of_max_force - 1
                ' down to 0, then 99 down to index_of_max_force. For p=250 that is 49..0 for ranks
                ' 1 to 50, the same as the first pass, and 99..50 for ranks 51 to 100.
                If (new_weight_pointer(i) <> 0) Then
                    j = 0
                    For A As Integer = index_of_max_force(i) - 1 To 0 Step -1           'fill from 0 until indexOfMaxForce 
                        res = CStr(weights_reads(i, A) / 1000)
                        If (weight_unit = WeightUnits.ENUM_KG) Then
                            scale_total_weights(i, j) = res
                        Else
                            scale_total_weights(i, j) = String.Format("{0:0.000}", WeightToViewNoFormat(CSng(res)))
                        End If
                        If ((first_scale = 0) And (i < 2) Or (first_scale = 2) And (i = 0)) Then
                            scale_total_w_num_only(0, j) = CStr(j + 1)
                        Else
                            scale_total_w_num_only(1, j) = CStr(j + 1)
                        End If
                        j += 1
                    Next A
                    ' These are the readings left from before the wrap, so the oldest comes last.
                    For A As Integer = 99 To index_of_max_force(i) Step -1 'fill from end of buffer until indexOfMaxForce
                        res = CStr(weights_reads(i, A) / 1000)
                        If (weight_unit = WeightUnits.ENUM_KG) Then
                            scale_total_weights(i, j) = res
                        Else
                            scale_total_weights(i, j) = String.Format("{0:0.000}", WeightToViewNoFormat(CSng(res)))
                        End If
                        If ((first_scale = 0) And (i < 2) Or (first_scale = 2) And (i = 0)) Then
                            scale_total_w_num_only(0, j) = CStr(j + 1)
                        Else
                            scale_total_w_num_only(1, j) = CStr(j + 1)
                        End If
                        j += 1
                    Next A
                End If
            Next i
            ' The last-weight label goes on rank 1 only and is cleared for every later row.
            Dim temp_sentence As String = " (" & Language.Item("PP_LastWeight") & ")"
            If (m_enumScaleMode = ScaleMode.ENUM_DUAL_SCALE) Then
                ' Relies on m_intTableTotalRows from SetRowsAndColsNum; rows past a channel's
                ' count get the Nothing still held in the local arrays.
                For j = 0 To m_intTableTotalRows - 1
                    If (j > 0) Then temp_sentence = ""
                    'Show the weights of the 2 scales
                    dg_table(j, 0) = scale_total_w_num_only(0, j) & temp_sentence
                    ' Columns: rank, female and male of scale 1, then rank, female and male of
                    ' scale 2, matching the dual headers.
                    dg_table(j, 1) = scale_total_weights(0, j)
                    dg_table(j, 2) = scale_total_weights(1, j)
                    dg_table(j, 3) = scale_total_w_num_only(1, j) & temp_sentence
                    dg_table(j, 4) = scale_total_weights(2, j)
                    dg_table(j, 5) = scale_total_weights(3, j)
                Next
            Else
                For j = 0 To m_intTableTotalRows - 1
                    If (j > 0) Then temp_sentence = ""
                    'Show the weights of the both scales
                    dg_table(j, 0) = scale_total_w_num_only(0, j) & temp_sentence
                    ' Columns: rank and weight of scale 1 (channel 0), then rank and weight of
                    ' scale 2 (channel 1).
                    dg_table(j, 1) = scale_total_weights(0, j)
                    dg_table(j, 2) = scale_total_w_num_only(1, j) & temp_sentence
                    dg_table(j, 3) = scale_total_weights(1, j)
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Last100Weights::UpdateDataGridVer1")
        End Try
    End Sub 'UpdateDataGridVer1

    '12/10/05
    Private Sub UpdateDataGridVer9(ByRef dg_table As datagridTable)
        ' Unrolls each circular scale_buffer channel into the grid newest first: i walks back from
        ' the newest index in the first pass, and k walks back from the last buffer slot in the
        ' second.
        Dim j As Integer, i As Integer, k As Integer
        Try
            If (m_enumScaleMode = ScaleMode.ENUM_DUAL_SCALE) Then
                For w As Integer = 0 To 1           'display the pointer seperate
                    ' With a pointer of MAX_NOF_WEIGHTS512 + 10, new_weight_pointer becomes
                    ' MAX_NOF_WEIGHTS512 - 10 and the pointer folds to 10, so rows 1 to 10 show
                    ' indexes 9..0 and the later rows show the end of the buffer downwards.
                    If (_WeightPointer(w) > MAX_NOF_WEIGHTS512) Then
                        new_weight_pointer(w) = MAX_NOF_WEIGHTS512 - (_WeightPointer(w) Mod MAX_NOF_WEIGHTS512)
                    End If
                    ' The folded pointer, kept in 1 to MAX_NOF_WEIGHTS512, is written back into
                    ' the shared WeightPointer object.
                    If (_WeightPointer(w) > MAX_NOF_WEIGHTS512) Then _WeightPointer(w) = (_WeightPointer(w) - 1) Mod MAX_NOF_WEIGHTS512 + 1
                    i = _WeightPointer(w) - 1

                    For j = 0 To i
                        dg_table(j, 0) = j + 1
                        ' Row 0 is relabelled on each pass after its numeric rank is written, so
                        ' the label stays.
                        dg_table(0, 0) = "1 (" + Language.Item("PP_LastWeight") + ")"
                        If (weight_unit = WeightUnits.ENUM_KG) Then
                            ' Channel w goes to weight column 2 or 3; time column 1 is shared by
                            ' both channels, so where both have a row the time of channel 1
                            ' remains.
                            dg_table(j, w + 2) = scale_buffer(w, i).weights / 1000
                        Else
                            dg_table(j, w + 2) = String.Format("{0:0.000}", WeightToViewNoFormat(CSng(scale_buffer(w, i).weights / 1000)))
                        End If
                        dg_table(j, 1) = Utilities.FromNumToTime(scale_buffer(w, i).time)
                        i -= 1
                    Next 'j

                    ' k starts at the last buffer slot; the rest fill runs only while
                    ' new_weight_pointer for this channel is nonzero.
                    k = MAX_NOF_WEIGHTS512 - 1
                    'fill rest of buffer
                    If (new_weight_pointer(w) <> 0) Then
                        ' Rows from the folded pointer to the end hold the entries written before
                        ' the wrap, the oldest last.
                        For j = _WeightPointer(w) To MAX_NOF_WEIGHTS512 - 1
                            dg_table(j, 0) = j + 1
                            If (weight_unit = WeightUnits.ENUM_KG) Then
                                dg_table(j, w + 2) = scale_buffer(w, k).weights / 1000
                            Else
                                dg_table(j, w + 2) = String.Format("{0:0.000}", WeightToViewNoFormat(CSng(scale_buffer(w, k).weights / 1000)))
                            End If
                            dg_table(j, 1) = Utilities.FromNumToTime(scale_buffer(w, k).time)
                            k -= 1
                        Next j
                    End If
                Next 'w
                ' Scale 2 uses rank column 4, time column 5 and weight column w + 4, that is 6 or
                ' 7, matching the dual headers.
                For w As Integer = 2 To 3        'display the second scale
                    If (_WeightPointer(w) > MAX_NOF_WEIGHTS512) Then
                        new_weight_pointer(w) = MAX_NOF_WEIGHTS512 - (_WeightPointer(w) Mod MAX_NOF_WEIGHTS512)
                    End If
                    If (_WeightPointer(w) > MAX_NOF_WEIGHTS512) Then _WeightPointer(w) = (_WeightPointer(w) - 1) Mod MAX_NOF_WEIGHTS512 + 1

                    i = _WeightPointer(w) - 1
                    For j = 0 To i
                        dg_table(0, 4) = "(1) " + Language.Item("PP_LastWeight")

                        dg_table(j, 4) = j + 1
                        If (weight_unit = WeightUnits.ENUM_KG) Then
                            dg_table(j, w + 4) = scale_buffer(w, i).weights / 1000
                        Else
                            dg_table(j, w + 4) = String.Format("{0:0.000}", WeightToViewNoFormat(CSng(scale_buffer(w, i).weights / 1000)))
                        End If
                        dg_table(j, 5) = Utilities.FromNumToTime(scale_buffer(w, i).time)
                        i -= 1
                    Next 'j

                    k = MAX_NOF_WEIGHTS512 - 1
                    'fill rest of buffer
                    If (new_weight_pointer(w) <> 0) Then
                        For j = _WeightPointer(w) To MAX_NOF_WEIGHTS512 - 1
                            dg_table(j, 4) = j + 1
                            If (weight_unit = WeightUnits.ENUM_KG) Then
                                dg_table(j, w + 4) = scale_buffer(w, k).weights / 1000
                            Else
                                dg_table(j, w + 4) = String.Format("{0:0.000}", WeightToViewNoFormat(CSng(scale_buffer(w, k).weights / 1000)))
                            End If
                            dg_table(j, 5) = Utilities.FromNumToTime(scale_buffer(w, k).time)
                            k -= 1
                        Next j
                    End If
                Next 'w
            Else
                ' Single mode: channel 0 is scale 1 (rank 0, time 1, weight 2) and channel 1 is
                ' scale 2 (rank 3, time 4, weight 5); channels 2 and 3 are not read.
                If (_WeightPointer(FEMALE_1) > MAX_NOF_WEIGHTS512) Then
                    new_weight_pointer(FEMALE_1) = MAX_NOF_WEIGHTS512 - (_WeightPointer(FEMALE_1) Mod MAX_NOF_WEIGHTS512)
                End If
                If (_WeightPointer(FEMALE_1) > MAX_NOF_WEIGHTS512) Then _WeightPointer(FEMALE_1) = (_WeightPointer(FEMALE_1) - 1) Mod MAX_NOF_WEIGHTS512 + 1

                i = _WeightPointer(FEMALE_1) - 1
                For j = 0 To i
                    dg_table(j, 0) = j + 1
                    dg_table(0, 0) = "(1) " + Language.Item("PP_LastWeight")
                    If (weight_unit = WeightUnits.ENUM_KG) Then
                        dg_table(j, FEMALE_1 + 2) = scale_buffer(FEMALE_1, i).weights / 1000
                    Else
                        dg_table(j, FEMALE_1 + 2) = String.Format("{0:0.000}", WeightToViewNoFormat(CSng(scale_buffer(FEMALE_1, i).weights / 1000)))
                    End If
                    dg_table(j, 1) = Utilities.FromNumToTime(scale_buffer(FEMALE_1, i).time)
                    i -= 1
                Next j

                k = MAX_NOF_WEIGHTS512 - 1
                'fill rest of buffer
                If (new_weight_pointer(FEMALE_1) <> 0) Then
                    For j = _WeightPointer(FEMALE_1) To MAX_NOF_WEIGHTS512 - 1
                        dg_table(j, 0) = j + 1
                        If (weight_unit = WeightUnits.ENUM_KG) Then
                            dg_table(j, FEMALE_1 + 2) = scale_buffer(FEMALE_1, k).weights / 1000
                        Else
                            dg_table(j, FEMALE_1 + 2) = String.Format("{0:0.000}", WeightToViewNoFormat(CSng(scale_buffer(FEMALE_1, k).weights / 1000)))
                        End If
                        dg_table(j, 1) = Utilities.FromNumToTime(scale_buffer(FEMALE_1, k).time)
                        k -= 1
                    Next j
                End If

                ' Same fold and two passes for channel 1, into the scale 2 columns.
                If (_WeightPointer(MALE_1) > MAX_NOF_WEIGHTS512) Then
                    new_weight_pointer(MALE_1) = MAX_NOF_WEIGHTS512 - (_WeightPointer(MALE_1) Mod MAX_NOF_WEIGHTS512)
                End If
                If (_WeightPointer(MALE_1) > MAX_NOF_WEIGHTS512) Then _WeightPointer(MALE_1) = (_WeightPointer(MALE_1) - 1) Mod MAX_NOF_WEIGHTS512 + 1

                i = _WeightPointer(MALE_1) - 1
                For j = 0 To i
                    dg_table(j, 3) = j + 1
                    dg_table(0, 3) = "(1) " + Language.Item("PP_LastWeight")
                    If (weight_unit = WeightUnits.ENUM_KG) Then
                        dg_table(j, MALE_1 + 4) = scale_buffer(MALE_1, i).weights / 1000
                    Else
                        dg_table(j, MALE_1 + 4) = String.Format("{0:0.000}", WeightToViewNoFormat(CSng(scale_buffer(MALE_1, i).weights / 1000)))
                    End If
                    dg_table(j, 4) = Utilities.FromNumToTime(scale_buffer(MALE_1, i).time)
                    i -= 1
                Next j

                k = MAX_NOF_WEIGHTS512 - 1
                'fill rest of buffer
                If (new_weight_pointer(MALE_1) <> 0) Then
                    For j = _WeightPointer(MALE_1) To MAX_NOF_WEIGHTS512 - 1
                        dg_table(j, 3) = j + 1
                        If (weight_unit = WeightUnits.ENUM_KG) Then
                            dg_table(j, MALE_1 + 4) = scale_buffer(MALE_1, k).weights / 1000
                        Else
                            dg_table(j, MALE_1 + 4) = String.Format("{0:0.000}", WeightToViewNoFormat(CSng(scale_buffer(MALE_1, k).weights / 1000)))
                        End If
                        dg_table(j, 4) = Utilities.FromNumToTime(scale_buffer(MALE_1, k).time)
                        k -= 1
                    Next j
                End If
            End If
        Catch ex As Exception
            ' Errors are reported to the user; rows filled before the failure stay in the grid.
            MessageBox.Show(ex.Message, "Last100Weights::UpdateDataGridVer9")
        End Try
    End Sub 'UpdateDataGridVer9

    ''' <summary>
    ''' Nothing in the grid is written back to the buffers, consistent with the read-only grid.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay,
                                      Optional ByRef AbortTransmit As Boolean = False)
        'Do nothing
    End Sub 'UpdateStruct

    ''' <summary>
    ''' No cell checks are made, as the grid is read-only and no value is edited.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        'Do nothing
    End Sub 'ValidateData

End Class 'Last100Weights
