' Edits a six-row, two-column scale table made of a time window, an upper and lower range, and two
' reference weights. Only the two range bytes live in this table's own structure. The times and
' weights are read from and written to the ScaleTimes and ReferenceWeight objects found in
' InitializeTable. Values flow from those objects and the structure into the grid, then through
' ValueValidation and UpdateStruct back again. CopyData and TransmitData handle this table first,
' then ReferenceWeight, then ScaleTimes, with version-specific work running only when
' Table_Version is 5.
Imports System.Windows.Forms.DataGridView
Imports System.Runtime.InteropServices
Public Class BirdScaleSetting_SEXED
    Inherits SolnoLio.cTable

    Private scale_sexed As BirdScale_Struct

    Public Sub New()

        MyBase.New()
        m_intTableCommandID = 134
        _ShowColumnsHeader = False
        ' Initialize runs here, before any method indexes Range(0) or Range(1).
        scale_sexed.Initialize()
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' Both are supplied through InitializeTable and stay Nothing if no related object of that type
    ''' name is passed. TransmitData, CopyData and the version-5 grid methods call into them, so
    ''' both must be supplied.
    ''' </summary>
    Private _ReferenceWeight As ReferenceWeight
    Private _ScaleTimes As ScaleTimes


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i As Integer = 0 To _RelatedObjects.Count - 1
            ' Matching is by runtime type name, so a later object of the same type replaces an
            ' earlier one.
            Select Case _RelatedObjects(i).GetType.Name
                Case "ReferenceWeight"
                    _ReferenceWeight = _RelatedObjects(i)
                Case "ScaleTimes"
                    _ScaleTimes = _RelatedObjects(i)
            End Select
        Next
    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        ' Sends in the order this table, ReferenceWeight, then ScaleTimes. The first failure
        ' returns False and skips the later sends.
        If Not MyBase.TransmitData(Primery, Secondery, offset) Then Return (False)
        If Not _ReferenceWeight.TransmitData(Primery, Secondery, offset) Then Return (False)
        If Not _ScaleTimes.TransmitData(Primery, Secondery, offset) Then Return (False)
        Return (True)
    End Function


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Me.Table_Version = 5 Then CopyDataVer5(data_direction)
        ' The related objects are copied only toward the structure, after this table's own range
        ' bytes.
        If data_direction = DalnoMex.DataDirection.ToStructure Then
            _ReferenceWeight.CopyData(DalnoMex.DataDirection.ToStructure)
            _ScaleTimes.CopyData(DalnoMex.DataDirection.ToStructure)
        End If
    End Sub

    Private Sub CopyDataVer5(ByVal data_direction As DalnoMex.DataDirection)
        Try
            ' Only the two range bytes use conv_buf, at positions 1 and 2; the weights and times
            ' are converted by their own objects.
            DalnoMex.Utilities.ElementConverter(conv_buf, scale_sexed.Range(0), data_direction, 1)
            DalnoMex.Utilities.ElementConverter(conv_buf, scale_sexed.Range(1), data_direction, 2)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdScaleSetting_SEXED::CopyDataVer5")
        End Try

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' For any version other than 5 the function ends without a Return and so yields False.
        If Me.Table_Version = 5 Then Return (DisplayDataGridVer5(dg_display))
    End Function


    Private Function DisplayDataGridVer5(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Try
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
            ' Column 0 holds the labels and is read-only; only column 1 values can be edited.
            DirectCast(dg_display.TheDataGrid, DataGridView).Columns(0).ReadOnly = True
            dg_display.RowFormat(0) = "{0:00:00}"
            dg_display.RowFormat(1) = "{0:00:00}"
            dg_display.RowFormat(2) = "{0:0}"
            dg_display.RowFormat(3) = "{0:0}"
            ' Rows 4 and 5 show weights with three decimals when the unit is grams and two
            ' otherwise, so 1.5 shows as 1.500 or 1.50.
            If Me.weight_unit = DalnoMex.WeightUnits.Grams Then
                dg_display.RowFormat(4) = "{0:0.000}"
                dg_display.RowFormat(5) = "{0:0.000}"
            Else
                dg_display.RowFormat(4) = "{0:0.00}"
                dg_display.RowFormat(5) = "{0:0.00}"
            End If

            Return (True)

        Catch ex As Exception
            ' After the message the function falls through without a Return, so it yields False.
            MessageBox.Show(ex.Message, "BirdScaleSetting_SEXED::DisplayDataGrid5")
        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        ' For any other version the row and column counts are left as they were.
        If Table_Version = 5 Then
            m_intTableTotalColumns = 2

            m_intTableTotalRows = 6
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 5 Then UpdateDataGridVer5(dg_table)

    End Sub


    Private Sub UpdateDataGridVer5(ByRef dg_table As DalnoMex.datagridTable)

        Try
            dg_table(0, 0) = Language("BirdScaleSetting_StartTime")
            dg_table(1, 0) = Language("BirdScaleSetting_EndTime")
            dg_table(2, 0) = Language("BirdScaleSetting_UpperRange")
            dg_table(3, 0) = Language("BirdScaleSetting_LowerRange")
            dg_table(4, 0) = Language("BirdScaleSetting_ReferenceWeight1")
            dg_table(5, 0) = Language("BirdScaleSetting_ReferenceWeight2")

            dg_table(0, 1) = DalnoMex.Utilities.FromNumToTime(_ScaleTimes.BeginTime)
            dg_table(1, 1) = DalnoMex.Utilities.FromNumToTime(_ScaleTimes.EndTime)
            dg_table(2, 1) = scale_sexed.Range(0)
            dg_table(3, 1) = scale_sexed.Range(1)
            ' The weights come from indices 1 and 2 of ReferenceWeight, not 0, and pass through
            ' WeightToView with False before display.
            dg_table(4, 1) = WeightToView(_ReferenceWeight.ReferenceWeight(1), False)
            dg_table(5, 1) = WeightToView(_ReferenceWeight.ReferenceWeight(2), False)
            ' Runs after every cell is set; help_array is also passed to the check routines in
            ' ValueValidationVer5.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdScaleSetting_SEXED::UpdateDataGridVer5")
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 5 Then UpdateStructVer5(dg_table, dg_display)
    End Sub

    Private Sub UpdateStructVer5(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        Try
            ' Times go to ScaleTimes, and the weights pass through WeightToTransmit into
            ' ReferenceWeight indices 1 and 2, mirroring UpdateDataGridVer5. Only rows 2 and 3
            ' land in scale_sexed.
            _ScaleTimes.BeginTime = DalnoMex.Utilities.FromTimeToNum(dg_table(0, 1))
            _ScaleTimes.EndTime = DalnoMex.Utilities.FromTimeToNum(dg_table(1, 1))
            scale_sexed.Range(0) = dg_table(2, 1)
            scale_sexed.Range(1) = dg_table(3, 1)
            _ReferenceWeight.ReferenceWeight(1) = WeightToTransmit(dg_table(4, 1))
            _ReferenceWeight.ReferenceWeight(2) = WeightToTransmit(dg_table(5, 1))

        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdScaleSetting_SEXED::UpdateStructVer2")
        End Try
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 5 Then ValueValidationVer5(row_num, col_num, dg_table)
    End Sub
    ''' <summary>Rows 0 and 1 are times, 2 and 3 the range in percent, 4 and 5 the reference weights.</summary>
    Private Sub ValueValidationVer5(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Select Case row_num
            Case 0, 1 : CheckTimeCell(dg_table, help_array, row_num, col_num)
            ' Range rows accept 0 to 100 and weight rows accept 0 to 99.999, and both pass
            ' PB_Message5 as the text. Rows outside 0 to 5 are not checked.
            Case 2, 3 : CheckNumberCell(dg_table, help_array, row_num, col_num, 0, 100, CStr(Language.Item("PB_Message5")))
            Case 4, 5 : CheckNumberCell(dg_table, help_array, row_num, col_num, 0, 99.999, CStr(Language.Item("PB_Message5")))
        End Select
    End Sub

End Class
