Option Explicit On
Imports DalnoMex
Imports SolnoLio
Public Class WeightPointer
    Inherits cTable

    ''' <summary>
    ''' Weighing counter for each of four scales. Last100Weights reads it to find the newest slot
    ''' and how many rows to show.
    ''' </summary>
    Private weight_pointer(3) As Integer

    Public Sub New()
        m_intTableCommandID = 100
        _ShowColumnsHeader = True
    End Sub
    ' *******************************************
    ' * Name: Item
    ' * Purpose: IndexElement
    ' * Parameters:  
    ' * Returns: integer
    ' *******************************************
    Default Public Property Item(ByVal i As Integer) As Integer
        Get
            Try
                ' An index outside 0 to 3 shows the error and returns 0, the default of the unset
                ' result.
                Item = weight_pointer(i)
            Catch exp As Exception
                System.Windows.Forms.MessageBox.Show(exp.Message, "WeightPointer::Property Item")
            End Try
        End Get

        Set(Value As Integer)
            Try
                ' An index outside 0 to 3 shows the error and stores nothing.
                weight_pointer(i) = Value
            Catch exp As Exception
                System.Windows.Forms.MessageBox.Show(exp.Message, "WeightPointer::Property Item")
            End Try
        End Set
    End Property
    ' *******************************************
    ' * Name: CopyData
    ' * Purpose: copy the data from the structure to the buffer / vice versa
    ' * Parameters:  args - copy direction 	
    ' * Returns: void
    ' *******************************************

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' Only version 1 is converted; other versions leave counters and buffer untouched.
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    ' *******************************************
    ' * Name: CopyDataVer1()
    ' * Purpose: copy to byte..
    ' * Parameters: Menu arguments
    ' * Returns: N/D
    ' *******************************************

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim index As Integer
        Dim offset As Integer = 1
        Dim wp_idx As Integer
        Try

            wp_idx = 0

            ' Len of an Integer is 4, so each pass takes one 4-byte counter, starting after byte
            ' 0. A 17-byte buffer gives passes at 1, 5, 9 and 13, one per scale. A longer buffer
            ' drives wp_idx past 3, and the exception is shown after the first four counters.
            For index = 1 To conv_buf.Length - 1 Step Len(weight_pointer(0))
                Utilities.ElementConverter(conv_buf, weight_pointer(wp_idx), data_direction, offset, IsBigEndian)
                wp_idx = wp_idx + 1
            Next index
        Catch exp As Exception
            System.Windows.Forms.MessageBox.Show(exp.Message, "WeightPointer::CopyDataVer1")
        End Try
    End Sub
    ''******************************************
    '* Name : PrepareGridForDisplay
    '* Purpose: prepare the dig_display for presentation
    '* Parameters : N/A
    '* Returns : TRUE
    '*******************************************		
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return True
    End Function
    ' *******************************************
    ' * Name: SetRowsAndColsNum
    ' * Purpose: Set number of rows columns 
    ' * Parameters:  none
    ' * Returns: void
    ' *******************************************	
    Public Overrides Sub SetRowsAndColsNum()
    End Sub
    ' *******************************************
    ' * Name: ConvertDataFromStructureToDataTable
    ' * Purpose: Process and move data from structure array to datagrid array
    ' * Parameters:  args - menu arguments
    ' * Returns: void
    ' *******************************************	

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' Since - no group is updated to the table need to be copied - base data will be updated instead
        '       - the UI can not be updated (Legacy not displaying this data)
    End Sub
    ' *******************************************
    ' * Name: UpdateStruct
    ' * Purpose: update data from the table to the structure
    ' * Parameters:  args - 	
    ' * Returns: void
    ' *******************************************
   
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Since - no group is updated to the table need to be copied - base data will be updated instead
    End Sub
    ' *******************************************
    ' * Name: ValueValidation
    ' * Purpose: 		
    ' * Parameters: args  
    ' * Returns: void
    ' *******************************************
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub
End Class

Public Class Last100Weights
    Inherits cTable

    ''' <summary>
    ''' Four scales by 100 slots, used as a ring per scale. The scale's counter in WeightPointer,
    ''' taken modulo 100, is the slot after the newest.
    ''' </summary>
    Private weights(3, 99) As Short
    Private m_objScaleMode As ScaleGeneralSetting
    Private m_objWeightPointer As WeightPointer
    Private new_weight_pointer(3) As Integer


    Public Sub New()
        m_intTableCommandID = 99
        _ShowColumnsHeader = True
        enable_column_sorting = True
        ' Each weight is one Short, two bytes.
        m_intRecordSize = 2
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Dim i As Integer
        Dim temp_buf As String

        ' Related objects are matched by runtime type name, so renaming ScaleGeneralSetting or
        ' WeightPointer breaks the lookup. If either is missing, its field stays Nothing and
        ' CopyData and SetRowsAndColsNum throw.
        For i = 0 To _RelatedObjects.Count - 1
            temp_buf = _RelatedObjects(i).GetType.Name
            If temp_buf = "ScaleGeneralSetting" Then
                m_objScaleMode = _RelatedObjects(i)
            ElseIf temp_buf = "WeightPointer" Then
                m_objWeightPointer = _RelatedObjects(i)
            End If
        Next
    End Sub

    ' *******************************************
    ' * Name: CopyData
    ' * Purpose: copy the data from the structure to the buffer / vice versa
    ' * Parameters:  args - copy direction 
    ' * Returns: void
    ' *******************************************

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' This is outside any Try, so with no ScaleGeneralSetting related the
        ' NullReferenceException reaches the caller.
        m_enumScaleMode = m_objScaleMode.ScaleMode
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    ' *******************************************
    ' * Name: CopyDataVer1()
    ' * Purpose: Convert from BIUS structure to byte buffer and vice versa
    ' * Parameters: copy_direction - data_to- buffer/data_from buffer
    ' * Returns:
    ' *******************************************

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim index As Integer
        Dim offset As Integer = 1

        Try
            For index = 0 To 99
                ' The buffer holds all 100 weights of scale 0, then scale 1, then 2, then 3, so
                ' the loop order must match. m_intRecordSize of 2 matches the Short elements.
                Utilities.ElementConverter(conv_buf, weights(0, index), data_direction, offset, IsBigEndian)
            Next index

            For index = 0 To 99
                Utilities.ElementConverter(conv_buf, weights(1, index), data_direction, offset, IsBigEndian)
            Next index

            For index = 0 To 99
                Utilities.ElementConverter(conv_buf, weights(2, index), data_direction, offset, IsBigEndian)
            Next index

            For index = 0 To 99
                Utilities.ElementConverter(conv_buf, weights(3, index), data_direction, offset, IsBigEndian)
            Next index
        Catch exp As Exception
            System.Windows.Forms.MessageBox.Show(exp.Message, "Last100Weights::CopyDataVer1")
        End Try
    End Sub
    ''******************************************
    '* Name : PrepareGridForDisplay
    '* Purpose: prepare the dig_display for presentation
    '* Parameters : N/A
    '* Returns : TRUE
    '*******************************************		
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim success As Boolean
        Try
            ' With no counted weighings the grid is not shown: the user gets an information box
            ' and False is returned.
            If m_intTableTotalRows = 0 Then
                MessageBox.Show(Language("PPE_No_Weights"), TableCaption, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If
            success = DisplayDataGridVer1(dg_display)
        Catch exp As Exception
            System.Windows.Forms.MessageBox.Show(exp.Message, "Last100Weights::DisplayDataGrid")
            success = False
        End Try
        Return success
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        Dim col_idx As Integer

        For col_idx = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(col_idx) = DataGridViewContentAlignment.MiddleCenter

            If m_objScaleMode.ScaleMode = ScaleMode.MODE_LEGACY Then
                ' In VB + binds tighter than &, so keys run PPE_Scale_Last1 to PPE_Scale_Last4.
                ' MODE_M keys run PPE_Scale_LastM0 to PPE_Scale_LastM5.
                dg_display.TheDataGrid.Columns(col_idx).HeaderText = Language("PPE_Scale_Last" & col_idx + 1)
            Else
                dg_display.TheDataGrid.Columns(col_idx).HeaderText = Language("PPE_Scale_LastM" & col_idx)
            End If
        Next col_idx
        ' The grid is read-only because UpdateStruct writes nothing back from it.
        dg_display.TheDataGrid.ReadOnly = True

        Return True
    End Function

    ' *******************************************
    ' * Name: SetRowsAndColsNum
    ' * Purpose: Set number of rows columns 
    ' * Parameters:  none
    ' * Returns: void
    ' *******************************************

    Public Overrides Sub SetRowsAndColsNum()

        If Table_Version = 1 Then

            If m_objScaleMode.ScaleMode = ScaleMode.MODE_M Then
                m_intTableTotalColumns = 6
                ' Rows follow the largest counter, capped at the 100 stored slots; counters 37,
                ' 250, 0 and 12 give 100 rows. The six columns are row number and weight for
                ' scales 0 and 1, then row number and weight for scales 2 and 3.
                m_intTableTotalRows = Math.Max(Math.Max(m_objWeightPointer.Item(0), m_objWeightPointer.Item(1)), Math.Max(m_objWeightPointer.Item(2), m_objWeightPointer.Item(3)))

                If m_intTableTotalRows > 100 Then
                    m_intTableTotalRows = 100
                End If
            Else
                m_intTableTotalColumns = 4
                ' Legacy mode shows only scales 0 and 1, as row number and weight pairs in four
                ' columns.
                m_intTableTotalRows = Math.Max(m_objWeightPointer.Item(0), m_objWeightPointer.Item(1))

                If m_intTableTotalRows > 100 Then
                    m_intTableTotalRows = 100
                End If
            End If
        End If
    End Sub
    ' *******************************************
    ' * Name: ConvertDataFromStructureToDataTable
    ' * Purpose: Process and move data from structure array to datagrid array
    ' * Parameters:  args - 	
    ' * Returns: void
    ' *******************************************

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub
    ' *******************************************
    ' * Name: UpdateDataGridVer1()
    ' * Purpose: 		
    ' * Parameters: datagridTable structure
    ' * Returns:
    ' *******************************************

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim forward_index As Integer
        Dim Last_indx As Integer
        Dim j As Integer
        Dim k As Integer
        Dim location As Integer

        Try

            ' copy the last point of data in scale_0 weights
            If m_objScaleMode.ScaleMode = ScaleMode.MODE_M Then

                For j = 0 To 1

                    If m_objWeightPointer.Item(j) > 100 Then
                        ' A counter above 100 means the 100-slot ring for this scale has wrapped.
                        ' This stores how many older slots follow the newest pass, e.g. 237 gives
                        ' 100 - 37 = 63. Elsewhere the value is only tested against zero.
                        new_weight_pointer(j) = 100 - (m_objWeightPointer.Item(j) Mod 100)
                    Else
                        new_weight_pointer(j) = 0
                    End If

                    If m_objWeightPointer.Item(j) > 100 Then
                        ' This overwrites the counter in the shared WeightPointer with its
                        ' remainder, so later readers of that object see 37 rather than 237. A
                        ' multiple of 100 above 100 becomes 100.
                        m_objWeightPointer.Item(j) = ((m_objWeightPointer.Item(j) - 1) Mod 100) + 1
                    End If

                    ' Slot counter - 1 holds the newest weighing, so rows run from there down to
                    ' slot 0. With 37, rows 0 to 36 show slots 36 to 0. A counter of 0 fills no
                    ' rows.
                    Last_indx = m_objWeightPointer.Item(j) - 1

                    For forward_index = 0 To Last_indx
                        dg_table(forward_index, 0) = forward_index + 1
                        ' Row 0 holds the newest weighing, so its number is replaced by a label.
                        ' Scales 0 and 1 share column 0 for row numbers.
                        dg_table(0, 0) = "1 (" + Language("PPE_Scale_Last0") + ")"
                        If weight_unit = WeightUnits.UNITS_LB Then
                            ' Weights are held in thousandths, e.g. 12345 shows as 12.345. The LB
                            ' branch stores a Double, the other branch a text with three decimals.
                            dg_table(forward_index, j + 1) = (weights(j, Last_indx) / 1000.0)
                        Else
                            dg_table(forward_index, j + 1) = String.Format("{0:0.000}", WeightToViewNoFormat(weights(j, Last_indx) / 1000.0))
                        End If
                        Last_indx -= 1
                    Next

                    location = 99

                    If (new_weight_pointer(j) <> 0) Then
                        ' After a wrap, the older pass fills the remaining rows from slot 99
                        ' downward. With 37, rows 37 to 99 show slots 99 to 37, giving 100 rows in
                        ' all.
                        For forward_index = m_objWeightPointer.Item(j) To 99
                            dg_table(forward_index, 0) = forward_index + 1
                            If weight_unit = WeightUnits.UNITS_LB Then
                                dg_table(forward_index, j + 1) = weights(j, location) / 1000.0
                            Else
                                dg_table(forward_index, j + 1) = String.Format("{0:0.000}", WeightToViewNoFormat(weights(j, location) / 1000.0))
                            End If

                            location -= 1
                        Next
                    End If
                Next

                For k = 2 To 3

                    If m_objWeightPointer.Item(k) > 100 Then
                        new_weight_pointer(k) = 100 - (m_objWeightPointer.Item(k) Mod 100)
                    Else
                        new_weight_pointer(k) = 0
                    End If

                    If m_objWeightPointer.Item(k) > 100 Then
                        m_objWeightPointer.Item(k) = ((m_objWeightPointer.Item(k) - 1) Mod 100) + 1
                    End If

                    Last_indx = m_objWeightPointer.Item(k) - 1

                    For forward_index = 0 To Last_indx
                        ' Scales 2 and 3 share column 3 for row numbers and write their weights to
                        ' column k + 2, i.e. columns 4 and 5. This matches the six columns set for
                        ' MODE_M.
                        dg_table(0, 3) = "(1) " + Language("PPE_Scale_Last0")
                        dg_table(forward_index, 3) = forward_index + 1
                        If weight_unit = WeightUnits.UNITS_LB Then
                            dg_table(forward_index, k + 2) = weights(k, Last_indx) / 1000.0
                        Else
                            dg_table(forward_index, k + 2) = String.Format("{0:0.000}", WeightToViewNoFormat(weights(k, Last_indx) / 1000.0))
                        End If

                        Last_indx -= 1
                    Next
                    location = 99

                    If (new_weight_pointer(k) <> 0) Then
                        For forward_index = m_objWeightPointer.Item(k) To 99
                            dg_table(forward_index, 3) = forward_index + 1

                            If weight_unit = WeightUnits.UNITS_LB Then
                                dg_table(forward_index, k + 2) = weights(k, location) / 1000.0
                            Else
                                dg_table(forward_index, k + 2) = String.Format("{0:0.000}", WeightToViewNoFormat(weights(k, location) / 1000.0))
                            End If

                            location -= 1
                        Next
                    End If
                Next
            Else
                ' Legacy mode repeats the same wrap handling for scale 0 alone, with row numbers
                ' in column 0 and weights in column 1.
                If m_objWeightPointer.Item(0) > 100 Then
                    new_weight_pointer(0) = 100 - (m_objWeightPointer.Item(0) Mod 100)
                Else
                    new_weight_pointer(0) = 0
                End If

                If m_objWeightPointer.Item(0) > 100 Then
                    m_objWeightPointer.Item(0) = ((m_objWeightPointer.Item(0) - 1) Mod 100) + 1
                End If

                Last_indx = m_objWeightPointer.Item(0) - 1

                For forward_index = 0 To Last_indx
                    dg_table(forward_index, 0) = forward_index + 1
                    dg_table(0, 0) = "(1) " + Language("PPE_Scale_Last0")
                    If weight_unit = WeightUnits.UNITS_LB Then
                        dg_table(forward_index, 1) = weights(0, Last_indx) / 1000.0
                    Else
                        dg_table(forward_index, 1) = String.Format("{0:0.000}", WeightToViewNoFormat(weights(0, Last_indx) / 1000.0))
                    End If

                    Last_indx -= 1
                Next

                location = 99
                If (new_weight_pointer(0) <> 0) Then
                    For forward_index = m_objWeightPointer.Item(0) To 99
                        dg_table(forward_index, 0) = forward_index + 1
                        If weight_unit = WeightUnits.UNITS_LB Then
                            dg_table(forward_index, 1) = weights(0, location) / 1000.0
                        Else
                            dg_table(forward_index, 1) = String.Format("{0:0.000}", WeightToViewNoFormat(weights(0, location) / 1000.0))
                        End If

                        location -= 1
                    Next
                End If

                ' Scale 1 uses column 2 for row numbers and column 3 for weights.
                If m_objWeightPointer.Item(1) > 100 Then
                    new_weight_pointer(1) = 100 - (m_objWeightPointer.Item(1) Mod 100)
                Else
                    new_weight_pointer(1) = 0
                End If

                If m_objWeightPointer.Item(1) > 100 Then
                    m_objWeightPointer.Item(1) = ((m_objWeightPointer.Item(1) - 1) Mod 100) + 1
                End If

                Last_indx = m_objWeightPointer.Item(1) - 1

                For forward_index = 0 To Last_indx
                    dg_table(forward_index, 2) = forward_index + 1
                    dg_table(0, 2) = "(1) " + Language("PPE_Scale_Last0")
                    If weight_unit = WeightUnits.UNITS_LB Then
                        dg_table(forward_index, 3) = weights(1, Last_indx) / 1000.0
                    Else
                        dg_table(forward_index, 3) = String.Format("{0:0.000}", WeightToViewNoFormat(weights(1, Last_indx) / 1000.0))
                    End If

                    Last_indx -= 1
                Next
                location = 99

                If (new_weight_pointer(1) <> 0) Then
                    For forward_index = m_objWeightPointer.Item(1) To 99
                        dg_table(forward_index, 2) = forward_index + 1
                        If weight_unit = WeightUnits.UNITS_LB Then
                            dg_table(forward_index, 3) = weights(1, location) / 1000.0
                        Else
                            dg_table(forward_index, 3) = String.Format("{0:0.000}", WeightToViewNoFormat(weights(1, location) / 1000.0))
                        End If

                        location -= 1
                    Next
                End If
            End If
        Catch exp As Exception
            System.Windows.Forms.MessageBox.Show(exp.Message, "Last100Weights::UpdateDataGridVer1")
        End Try
    End Sub
    ' *******************************************
    ' * Name: UpdateStruct
    ' * Purpose: 		
    ' * Parameters: dg_table -  data grid table
    ' * Returns:
    ' *******************************************

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Since - no group is updated to the table need to be copied - base data will be updated instead
    End Sub
    ' *******************************************
    ' * Name: ValueValidation
    ' * Purpose: validate the row/col value ( - for future use)	
    ' * Parameters: args  
    ' * Returns: void
    ' *******************************************

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub
End Class

Public Class SiloConst
    Inherits cTable

    Private silo_const(1) As SiloConst_Struct

    Public Sub New()
        m_intTableCommandID = 24
        _ShowColumnsHeader = True
    End Sub
    ' *******************************************
    ' * Name: Item
    ' * Purpose: IndexElement
    ' * Parameters:  
    ' * Returns: integer
    ' *******************************************
    Default Public ReadOnly Property Item(ByVal i As Integer) As UShort
        Get
            Try
                ' An index other than 0 or 1 shows the error and returns 0.
                Item = silo_const(i).zero
            Catch exp As Exception
                System.Windows.Forms.MessageBox.Show(exp.Message, "WeightPointer::Property Item")
            End Try
        End Get
    End Property

    '*******************************************
    '* Name: CopyData
    '* Purpose: copy the data from the structure to the buffer / vice versa
    '* Parameters:  args - copy direction 	
    '* Returns: void
    '*******************************************
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Only table version 6 is converted; any other version leaves buffer and structure
        ' untouched.
        If Table_Version = 6 Then
            CopyDataVer6(data_direction)
        End If
    End Sub
    '******************************************
    '*						Name: CopyDataVer6()
    '*					Purpose: copy to byte..
    '*		  Paramters: Menu arguments
    '*					 Returns: N/D
    '*******************************************
    Private Sub CopyDataVer6(ByVal data_direction As DataDirection)
        Dim offset As Integer

        Try
            offset = 1
            ' Zero of silo 0, then silo 1, starting after byte 0. A failed conversion is swallowed
            ' with no message.
            Utilities.ElementConverter(conv_buf, silo_const(0).zero, data_direction, offset, IsBigEndian)
            Utilities.ElementConverter(conv_buf, silo_const(1).zero, data_direction, offset, IsBigEndian)

        Catch exp As Exception
        End Try

    End Sub
    ''******************************************
    '* Name : PrepareGridForDisplay
    '* Purpose: prepare the dig_display for presentation
    '* Parameters : N/A
    '* Returns : TRUE
    '*******************************************		
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return True
    End Function
    ' *******************************************
    ' * Name: SetRowsAndColsNum
    ' * Purpose: Set number of rows columns 
    ' * Parameters:  none
    ' * Returns: void
    ' *******************************************	
    Public Overrides Sub SetRowsAndColsNum()
    End Sub
    ' *******************************************
    ' * Name: ConvertDataFromStructureToDataTable
    ' * Purpose: Process and move data from structure array to datagrid array
    ' * Parameters:  args - menu arguments
    ' * Returns: void
    ' *******************************************	

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' Since - no group is updated to the table need to be copied - base data will be updated instead
        '       - the UI can not be updated (Legacy not displaying this data)
    End Sub
    ' *******************************************
    ' * Name: UpdateStruct
    ' * Purpose: update data from the table to the structure
    ' * Parameters:  args - 	
    ' * Returns: void
    ' *******************************************

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Since - no group is updated to the table need to be copied - base data will be updated instead
    End Sub
    ' *******************************************
    ' * Name: ValueValidation
    ' * Purpose: check validity of values entered for the settings 		
    ' * Parameters: args  
    ' * Returns: void
    ' *******************************************
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub
End Class
