' Defines the parameter tables that move fixed-size records between the shared byte buffer
' conv_buf and a two-column grid of labels and values. CopyData converts each field to or from
' conv_buf in declaration order, so the call order fixes the record layout and must add up to
' m_intTotalTableDataSize. ConvertDataFromStructureToDataTable fills the value column and
' snapshots it with UpdateHelpArray. Where ValueValidation is implemented, it checks edits against
' that snapshot. UpdateStruct then writes grid values back into the fields that CopyData
' serializes. The two reference tables hold one Single weight, WeightingTime holds a from/to time
' pair, and the RangeMode family holds a mode byte plus six limits, showing limit rows only in
' Manual mode.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio
Imports SolnoLio.cRSC2Table

''' <summary>
''' Table for a single reference weight under command ID 30; ReferenceBreScale2Curve below repeats
''' this code exactly except for its command ID.
''' </summary>
Public Class ReferenceBreScale2Auto
    Inherits cRSC2Table

    Public Sub New()
        m_intTableCommandID = 30
        _ShowColumnsHeader = False
        ' The reference is a Single (4 bytes).
        m_intTotalTableDataSize = 4
    End Sub
    ''' <summary>
    ''' Raw weight as exchanged through conv_buf; the grid shows it divided by 1000, and
    ''' UpdateStruct multiplies by 1000 before storing.
    ''' </summary>
    Dim Reference As Single

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' One element is converted, matching the 4-byte table size; the direction decides whether
        ' Reference is read from or written to conv_buf.
        Utilities.ElementConverter(conv_buf, Reference, data_direction, 1, IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnWidth(0) = 150
        dg_display.ColumnWidth(1) = 250
        ' Kilograms get three decimals and other units two, so a shown value of 1.5 appears as
        ' 1.500 in KG and 1.50 otherwise.
        If weight_unit = WeightUnits.KG Then dg_display.ColumnFormat(1) = "{0:0.000}" Else dg_display.ColumnFormat(1) = "{0:0.00}"
        Return True
    End Function
    ''' <summary>
    ''' One row of label plus value.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Try
            ' Column 0 holds the translated label and is made read-only in PrepareGridForDisplay,
            ' so only column 1 is edited.
            dg_table.AddData(Language("RSC2_ReferenceWeight1"), 0, 0)
            ' A stored 1500 becomes 1.5 before WeightToView converts it to the display unit.
            dg_table.AddData(WeightToView(Reference / 1000, False), 0, 1)
            ' Snapshot of the loaded values; ValueValidation restores from it when an edit is
            ' empty or out of range.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "refernce Par:UpdateDataGridVer2")
        End Try
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            ' Reverses the display path: an entry of 1.5 becomes 1500 before WeightToTransmit, so
            ' a load followed by a save keeps the same raw value apart from unit conversion.
            Reference = WeightToTransmit(dg_table(0, 1) * 1000)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "refernce Par::UpdateStruct")
        End Try
    End Sub
    ''' <summary>
    ''' Accepts an edit only if it lies between 0 and 30 after both bounds pass through
    ''' WeightToView, so the limits follow the display unit just as the shown value does.
    ''' </summary>
    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        Dim MinValue As Object = 0
        Dim MaxValue As Object = 30
        Dim CurValue As Object = dg_table(row_num, col_num)
        Try
            ' An emptied cell is not an error; it silently reverts to the last accepted value.
            If dg_table(row_num, col_num).ToString = "" Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

            MaxValue = WeightToView(30, False)
            MinValue = WeightToView(0, False)
            ' An accepted value also becomes the new fallback in help_array, so a later rejected
            ' edit reverts to it, not to the originally loaded value.
            If Utilities.CheckMinMaxValue(CurValue, MinValue, MaxValue) Then
                dg_table(row_num, col_num) = CurValue
                help_array(row_num, col_num) = dg_table(row_num, col_num)
            Else
                ' On rejection the user sees the converted bounds, and then the cell reverts.
                Utilities.ShowMinMaxMsg(Language("PP_Message5"), MinValue, MaxValue)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "refernce::ValueValidationVer1")
        End Try
    End Sub
End Class
''' <summary>
''' Same single-weight table as ReferenceBreScale2Auto, addressed by command ID 31.
''' </summary>
Public Class ReferenceBreScale2Curve
    Inherits cRSC2Table

    Public Sub New()
        m_intTableCommandID = 31
        _ShowColumnsHeader = False
        m_intTotalTableDataSize = 4
    End Sub
    Dim Reference As Single

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' Single element copied in either direction; this accounts for all 4 bytes of the table.
        Utilities.ElementConverter(conv_buf, Reference, data_direction, 1, IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnWidth(0) = 150
        dg_display.ColumnWidth(1) = 250
        If weight_unit = WeightUnits.KG Then dg_display.ColumnFormat(1) = "{0:0.000}" Else dg_display.ColumnFormat(1) = "{0:0.00}"
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Try
            dg_table.AddData(Language("RSC2_ReferenceWeight1"), 0, 0)

            ' Raw value divided by 1000 and converted for display, as in the Auto variant.
            dg_table.AddData(WeightToView(Reference / 1000, False), 0, 1)
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "refernce Par:UpdateDataGridVer2")
        End Try
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            ' Multiplied back by 1000 so the raw value round-trips with
            ' ConvertDataFromStructureToDataTable.
            Reference = WeightToTransmit(dg_table(0, 1) * 1000)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "refernce Par::UpdateStruct")
        End Try
    End Sub
    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        Dim MinValue As Object = 0
        Dim MaxValue As Object = 30
        Dim CurValue As Object = dg_table(row_num, col_num)
        Try
            If dg_table(row_num, col_num).ToString = "" Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

            MaxValue = WeightToView(30, False)
            MinValue = WeightToView(0, False)
            ' Range is 0 to 30 in display units; a passing value becomes the new fallback in
            ' help_array.
            If Utilities.CheckMinMaxValue(CurValue, MinValue, MaxValue) Then
                dg_table(row_num, col_num) = CurValue
                help_array(row_num, col_num) = dg_table(row_num, col_num)
            Else
                Utilities.ShowMinMaxMsg(Language("PP_Message5"), MinValue, MaxValue)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "refernce::ValueValidationVer1")
        End Try
    End Sub
End Class
''' <summary>
''' Table holding a from/to time pair under command ID 36, edited through date-time picker cells.
''' </summary>
Public Class WeightingTime
    Inherits cRSC2Table

    Public Sub New()
        m_intTableCommandID = 36
        _ShowColumnsHeader = False
        ' From and To, two bytes each.
        m_intTotalTableDataSize = 4
    End Sub
    ''' <summary>
    ''' Field order here is the order CopyData uses, so From comes first in conv_buf and To second.
    ''' </summary>
    Protected m_objWeightingTime As WeightingTime_Struct
    Protected Structure WeightingTime_Struct
        Public WeightingTimeFrom As Int16
        Public WeightingTimeTo As UInt16
    End Structure

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' Each call converts one element of its field's own type, giving 2 plus 2 bytes for the
        ' 4-byte table size.
        Dim DataSize As Integer = 1
        Utilities.ElementConverter(conv_buf, m_objWeightingTime.WeightingTimeFrom, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objWeightingTime.WeightingTimeTo, data_direction, DataSize, IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnWidth(0) = 150
        dg_display.ColumnWidth(1) = 250
        ' Row labels are written into the display, so ConvertDataFromStructureToDataTable only
        ' fills column 1.
        dg_display(0, 0) = Language("WeightingTimeFrom")
        dg_display(1, 0) = Language("WeightingTimeTo")
        dg_display.CellFormat(0, 1) = "{0:00:00}"
        dg_display.CellFormat(1, 1) = "{0:00:00}"
        ' Both value cells are pickers, so edits arrive as time values that UpdateStruct converts
        ' back to numbers.
        dg_display.CellPresentation(0, 1) = New DateTimePickerCell
        dg_display.CellPresentation(1, 1) = New DateTimePickerCell

        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 2
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Try
            ' Stored numbers are turned into time values for the pickers, and the snapshot is
            ' taken after both rows are filled.
            dg_table.AddData(Utilities.FromNumToTime(m_objWeightingTime.WeightingTimeFrom), 0, 1)
            dg_table.AddData(Utilities.FromNumToTime(m_objWeightingTime.WeightingTimeTo), 1, 1)
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "WeightingTime::UpdateDataGridVer2")
        End Try
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            ' Reads from dg_display rather than dg_table, so the values come from the picker cells
            ' and go back through FromTimeToNum.
            m_objWeightingTime.WeightingTimeFrom = Utilities.FromTimeToNum(dg_display(0, 1))
            m_objWeightingTime.WeightingTimeTo = Utilities.FromTimeToNum(dg_display(1, 1))
        Catch ex As Exception
            MessageBox.Show(ex.Message, "WeightingTime::UpdateStructVer1")
        End Try
    End Sub
    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)

    End Sub
End Class
''' <summary>
''' Base table for range settings under command ID 37; subclasses add the limit rows that apply to
''' them.
''' </summary>
Public Class RangeMode
    Inherits cRSC2Table

    Public Sub New()
        m_intTableCommandID = 37
        _ShowColumnsHeader = False
        ' The mode byte and six two-byte limits.
        m_intTotalTableDataSize = 13
    End Sub
    Protected m_objRangeMode As RangeMode_Struct
    ''' <summary>
    ''' Every field is always serialized, whichever subclass shows it, so the record size stays 13
    ''' bytes for all range tables.
    ''' </summary>
    Protected Structure RangeMode_Struct
        Public RangeMode As eRangeMode
        Public BroilerUpperRange As Int16
        Public BroilerLowerRange As Int16
        Public Scale1UpperRange As Int16
        Public Scale1LowerRange As Int16
        Public Scale2UpperRange As Int16
        Public Scale2LowerRange As Int16
    End Structure

    ''' <summary>
    ''' Auto is 0 and Manual is 1; the member names also form the language keys used to display the
    ''' mode.
    ''' </summary>
    Protected Enum eRangeMode : Auto : Manual : End Enum

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim DataSize As Integer = 1
        ' The enum goes through a Byte copy so that it occupies one byte in conv_buf; copying back
        ' afterwards lets a read update the mode.
        Dim rObjRange As Byte = m_objRangeMode.RangeMode
        Utilities.ElementConverter(conv_buf, rObjRange, data_direction, DataSize, IsBigEndian)
        m_objRangeMode.RangeMode = rObjRange

        ' The limits follow the mode byte in declaration order: broiler pair, then Scale 1 pair,
        ' then Scale 2 pair.
        Utilities.ElementConverter(conv_buf, m_objRangeMode.BroilerUpperRange, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objRangeMode.BroilerLowerRange, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objRangeMode.Scale1UpperRange, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objRangeMode.Scale1LowerRange, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objRangeMode.Scale2UpperRange, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objRangeMode.Scale2LowerRange, data_direction, DataSize, IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnWidth(0) = 150
        dg_display.ColumnWidth(1) = 250
        dg_display(0, 0) = Language("RangeMode")
        ' Row 0 becomes a drop-down whose entries are the translated Auto and Manual names.
        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
        dg_display.ComboCellList(0, 1) = Language("RangeMode_Auto")
        dg_display.ComboCellList(0, 1) = Language("RangeMode_Manual")

        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Try
            ' The enum formats as its member name, giving the key RangeMode_Auto or
            ' RangeMode_Manual; an unnamed byte value such as 2 would give RangeMode_2.
            dg_table.AddData(Language(String.Format("RangeMode_{0}", m_objRangeMode.RangeMode)), 0, 1)
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "RangeMode::UpdateDataGrid")
        End Try
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            ' The display value is converted into the enum here; if conversion throws,
            ' AbortTransmit is set so the caller can skip sending.
            m_objRangeMode.RangeMode = dg_display(0, 1)
        Catch ex As Exception
            AbortTransmit = True
            MessageBox.Show(ex.Message, "RangeMode::UpdateStruct")
        End Try
    End Sub
End Class
''' <summary>
''' Range table for broiler weighing, with one upper and one lower limit.
''' </summary>
Public Class RangeModeBroiler
    Inherits RangeMode

    ''' <summary>
    ''' The implicit base constructor still runs, so command ID 37 and the 13-byte size come from
    ''' RangeMode.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        MyBase.PrepareGridForDisplay(dg_display)
        dg_display(1, 0) = Language("RSC2_UpperRange")
        dg_display(2, 0) = Language("RSC2_LowerRange")

        Return True
    End Function
    ''' <summary>
    ''' Manual mode shows mode, upper and lower rows (3); Auto shows only the mode row. The count
    ''' comes from the mode stored when this runs.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 3
        If m_objRangeMode.RangeMode = eRangeMode.Auto Then
            m_intTableTotalRows = 1
        End If
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' The base adds the mode in row 0 and takes a first snapshot; the second UpdateHelpArray
        ' below extends the snapshot to the limit rows.
        MyBase.ConvertDataFromStructureToDataTable(dg_table)
        Try
            dg_table.AddData(m_objRangeMode.BroilerUpperRange, 1, 1)
            dg_table.AddData(m_objRangeMode.BroilerLowerRange, 2, 1)
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "RangeMode::ConvertDataFromStructureToDataTable")
        End Try
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            ' The mode is updated first, but the row count tested next is the one computed when
            ' the grid was built, so limits are read only if they were shown.
            MyBase.UpdateStruct(dg_table, dg_display, AbortTransmit)
            If m_intTableTotalRows > 1 Then
                ' In Auto mode these fields keep their previous values and are still sent
                ' unchanged by CopyData.
                m_objRangeMode.BroilerUpperRange = dg_display(1, 1)
                m_objRangeMode.BroilerLowerRange = dg_display(2, 1)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "RangeMode::UpdateStruct")
        End Try
    End Sub
End Class
''' <summary>
''' Range table for breeder weighing, with upper and lower limits for two scales.
''' </summary>
Public Class RangeModeBreeder
    Inherits RangeMode

    Public Sub New()

    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        MyBase.PrepareGridForDisplay(dg_display)
        ' Each label combines a range word and a scale name, for example the upper-range text
        ' followed by the Scale 1 text.
        dg_display(1, 0) = String.Format("{0} {1}", Language("RSC2_UpperRange"), Language("RSC2_Scale1"))
        dg_display(2, 0) = String.Format("{0} {1}", Language("RSC2_LowerRange"), Language("RSC2_Scale1"))
        dg_display(3, 0) = String.Format("{0} {1}", Language("RSC2_UpperRange"), Language("RSC2_Scale2"))
        dg_display(4, 0) = String.Format("{0} {1}", Language("RSC2_LowerRange"), Language("RSC2_Scale2"))

        Return True
    End Function
    ''' <summary>
    ''' Manual mode shows the mode plus four limit rows (5); Auto shows the mode row only.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 5
        If m_objRangeMode.RangeMode = eRangeMode.Auto Then
            m_intTableTotalRows = 1
        End If
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' As with the broiler table, the base fills row 0 first and the snapshot is retaken once
        ' rows 1 to 4 are added.
        MyBase.ConvertDataFromStructureToDataTable(dg_table)
        Try
            dg_table.AddData(m_objRangeMode.Scale1UpperRange, 1, 1)
            dg_table.AddData(m_objRangeMode.Scale1LowerRange, 2, 1)
            dg_table.AddData(m_objRangeMode.Scale2UpperRange, 3, 1)
            dg_table.AddData(m_objRangeMode.Scale2LowerRange, 4, 1)
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "RangeMode::ConvertDataFromStructureToDataTable")
        End Try
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            MyBase.UpdateStruct(dg_table, dg_display, AbortTransmit)
            ' Depends on the row count from SetRowsAndColsNum, so the Scale limits are read from
            ' the grid only when Manual mode was showing them.
            If m_intTableTotalRows > 1 Then
                m_objRangeMode.Scale1UpperRange = dg_display(1, 1)
                m_objRangeMode.Scale1LowerRange = dg_display(2, 1)
                m_objRangeMode.Scale2UpperRange = dg_display(3, 1)
                m_objRangeMode.Scale2LowerRange = dg_display(4, 1)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "RangeMode::UpdateStruct")
        End Try
    End Sub
End Class
