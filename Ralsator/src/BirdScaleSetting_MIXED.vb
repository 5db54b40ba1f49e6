' Edits a six-row, two-column settings table holding a scale time window plus two-byte female and
' male ranges. InitializeTable finds the shared ScaleTimes object among the related objects, and
' that object carries the begin and end times. ConvertDataFromStructureToDataTable fills the grid
' from the structure and ScaleTimes, ValueValidation checks each edited cell, and UpdateStruct
' writes the values back. CopyData then packs or unpacks the bytes, and TransmitData sends this
' table followed by ScaleTimes. Version-specific work runs only when Table_Version is 5.
Imports System.Windows.Forms.DataGridView
Imports System.Runtime.InteropServices


<StructLayout(LayoutKind.Sequential)>
Friend Structure BirdScaleSetting_MIXED_Struct
    ''' <summary>
    ''' VBFixedArray(1) gives an upper bound of 1, so each range has two Byte elements, index 0 and
    ''' 1, each able to hold 0 to 255.
    ''' </summary>
    <VBFixedArray(1)> Public Male_Range() As Byte
    <VBFixedArray(1)> Public Female_Range() As Byte

    ''' <summary>
    ''' The arrays are Nothing in a new structure value, so Initialize must run before any element
    ''' is read or written.
    ''' </summary>
    Public Sub Initialize()
        ReDim Male_Range(1)
        ReDim Female_Range(1)
    End Sub

End Structure

Public Class BirdScaleSetting_MIXED
    Inherits SolnoLio.cTable
    Private scale_mixed As BirdScaleSetting_MIXED_Struct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 133
        _ShowColumnsHeader = False
        ' Allocates both range arrays before CopyData, UpdateDataGridVer5 or UpdateStructVer5
        ' index them.
        scale_mixed.Initialize()
        enable_send_to = True

    End Sub

    ''' <summary>
    ''' Supplied through InitializeTable; it holds the times shown in rows 0 and 1 and is
    ''' transmitted after this table.
    ''' </summary>
    Private _ScaleTimes As ScaleTimes


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The related object is picked by runtime type name, so a later ScaleTimes replaces an
        ' earlier one. If none is passed, _ScaleTimes stays Nothing, and TransmitData, CopyData
        ' and the grid methods all need one to have been supplied.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "ScaleTimes"
                    _ScaleTimes = _RelatedObjects(i)
            End Select
        Next
    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        ' Sends this table first and returns False on failure, so ScaleTimes is sent only after
        ' the base send succeeds; both get the same Primery, Secondery and offset.
        If Not MyBase.TransmitData(Primery, Secondery, offset) Then Return (False)
        If Not _ScaleTimes.TransmitData(Primery, Secondery, offset) Then Return False
        Return (True)
    End Function


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Me.Table_Version = 5 Then CopyDataVer5(data_direction)
        ' ScaleTimes is copied only in the ToStructure direction, and only after this table's own
        ' bytes have been converted.
        If data_direction = DalnoMex.DataDirection.ToStructure Then _ScaleTimes.CopyData(DalnoMex.DataDirection.ToStructure)
    End Sub

    Private Sub CopyDataVer5(ByVal data_direction As DalnoMex.DataDirection)
        Try

            ' Positions 1 to 4 in conv_buf hold Male_Range(0), Male_Range(1), Female_Range(0) and
            ' Female_Range(1). The grid shows the female pair first, so buffer order and row order
            ' differ.
            DalnoMex.Utilities.ElementConverter(conv_buf, scale_mixed.Male_Range(0), data_direction, 1)
            DalnoMex.Utilities.ElementConverter(conv_buf, scale_mixed.Male_Range(1), data_direction, 2)
            DalnoMex.Utilities.ElementConverter(conv_buf, scale_mixed.Female_Range(0), data_direction, 3)
            DalnoMex.Utilities.ElementConverter(conv_buf, scale_mixed.Female_Range(1), data_direction, 4)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdScaleSetting_MIXED::CopyDataVer5")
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

            ' Rows 0 and 1 are the begin and end times; rows 2 to 5 are shown as whole numbers.
            dg_display.RowFormat(0) = "{0:00:00}"
            dg_display.RowFormat(1) = "{0:00:00}"
            dg_display.RowFormat(2) = "{0:0}"
            dg_display.RowFormat(3) = "{0:0}"
            dg_display.RowFormat(4) = "{0:0}"
            dg_display.RowFormat(5) = "{0:0}"
            Return (True)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdScaleSetting_MIXED::DisplayDataGrid5")
            Return (False)
        End Try

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        ' These counts must match the six rows written in UpdateDataGridVer5 and checked in
        ' ValueValidationVer5.
        m_intTableTotalRows = 6

        m_intTableTotalColumns = 2


    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 5 Then UpdateDataGridVer5(dg_table)
    End Sub


    Private Sub UpdateDataGridVer5(ByRef dg_table As DalnoMex.datagridTable)
        Try
            For row_index As Integer = 0 To m_intTableTotalRows - 1

                ' Label keys are built from the row index; for example, row 3 uses the key
                ' PP_Scale_Mixed3.
                dg_table(row_index, 0) = Language("PP_Scale_Mixed" & row_index)

            Next

            dg_table(0, 1) = DalnoMex.Utilities.FromNumToTime(_ScaleTimes.BeginTime)
            dg_table(1, 1) = DalnoMex.Utilities.FromNumToTime(_ScaleTimes.EndTime)
            ' Rows 2 and 3 show the female range and rows 4 and 5 the male range, and
            ' UpdateStructVer5 reads them back with the same mapping.
            dg_table(2, 1) = scale_mixed.Female_Range(0)
            dg_table(3, 1) = scale_mixed.Female_Range(1)
            dg_table(4, 1) = scale_mixed.Male_Range(0)
            dg_table(5, 1) = scale_mixed.Male_Range(1)
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdScaleSetting_MIXED::UpdateDataGridVer5")
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 5 Then UpdateStructVer5(dg_table, dg_display)
    End Sub

    Private Sub UpdateStructVer5(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Try

            ' Time cells go into the shared ScaleTimes object, not scale_mixed. The range cells
            ' are assigned to Byte elements, so a non-numeric value or one outside 0 to 255 throws
            ' and reaches the Catch.
            _ScaleTimes.BeginTime = DalnoMex.Utilities.FromTimeToNum(dg_table(0, 1))
            _ScaleTimes.EndTime = DalnoMex.Utilities.FromTimeToNum(dg_table(1, 1))
            scale_mixed.Female_Range(0) = dg_table(2, 1)
            scale_mixed.Female_Range(1) = dg_table(3, 1)
            scale_mixed.Male_Range(0) = dg_table(4, 1)
            scale_mixed.Male_Range(1) = dg_table(5, 1)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdScaleSetting_MIXED::UpdateStructVer5")
        End Try

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 5 Then ValueValidationVer5(row_num, col_num, dg_table)
    End Sub
    ''' <summary>Rows 0 and 1 are times, rows 2 to 5 the female and male ranges in percent.</summary>
    Private Sub ValueValidationVer5(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Select Case row_num
            ' Rows 0 and 1 go to the time check, and rows 2 to 5 must lie within 0 to 100, with
            ' PB_Message5 passed as the text. Any other row is not checked.
            Case 0, 1 : CheckTimeCell(dg_table, help_array, row_num, col_num)
            Case 2 To 5 : CheckNumberCell(dg_table, help_array, row_num, col_num, 0, 100, CStr(Language.Item("PB_Message5")))
        End Select
    End Sub


End Class
