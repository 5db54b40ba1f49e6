' Shows the last 100 weights recorded by each of two scales as a four-column grid and as a chart.
' A read first fetches and decodes the two pointers held by the related WeightPointer table found
' in InitializeTable. The 200 stored weights are requested only when either pointer is nonzero.
' SetRowsAndColsNum sizes the grid from the larger pointer, and UpdateDataGridVer1 turns each
' scale's ring of 100 slots into rows with the newest reading first. Copying, grid display and
' grid filling handle only table version 1.
Imports System.Windows.Forms
Imports ZalviNo
Imports DalnoMex
Imports SolnoLio
Public Class Last_100_Weights
    Inherits cAC2000Table
    ''' <summary>
    ''' Raw readings indexed by scale (0 or 1) and slot 0 to 99; the grid code treats each scale's
    ''' slots as a ring, with a pointer above 100 meaning the ring has wrapped.
    ''' </summary>
    Private weights_reads(1, 99) As Single
    ''' <summary>
    ''' Per scale, 100 minus the wrap position once the pointer has passed 100, else 0; it is set
    ''' only in UpdateDataGridVer1 and chooses between the plain and the wrapped row order.
    ''' </summary>
    Private new_weight_pointer(1) As Integer
    Private Const SCALE_1 As Byte = 0
    Private Const SCALE_2 As Byte = 1
    Private Const NOF_READ As Byte = 100
    Private m_objWeightPointer As WeightPointer

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 76
        struct_size = 18
        m_intRecordSize = struct_size
        m_strTableName = "AC_Menu_3_10"
        m_boolUseGraph = True

    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Finds the pointer table by its runtime type name; without one, m_objWeightPointer stays
        ' Nothing, and ReadData, CopyData and the grid methods all read it.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Dim item As String = _RelatedObjects(i).GetType().Name
            Select Case item
                Case "WeightPointer"
                    m_objWeightPointer = _RelatedObjects(i)
            End Select
        Next


    End Sub
    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal offset As UShort) As Boolean

        Try
            ' The pointer table is read and decoded first because its values decide whether the
            ' weights table is requested at all.
            If Not m_objWeightPointer.ReadData(Primary, offset) Then
                Return False
            End If
            m_objWeightPointer.CopyData(DataDirection.ConvReadFromBuffer)

            ' When both scales are empty, the method reports success without a request and leaves
            ' conv_buf untouched; CopyData makes the same check, so it never decodes that buffer.
            If Math.Max(m_objWeightPointer(SCALE_1), m_objWeightPointer(SCALE_2)) = 0 Then
                Return True
            End If

            ' VB bounds are inclusive, so the buffer gets m_intTotalTableDataSize + 1 elements.
            ReDim conv_buf(m_intTotalTableDataSize)
            Return MyBase.ReadData(conv_buf, Primary, m_intTableCommandID, m_intTotalTableDataSize, offset, Table_Version)

        Catch ex As Exception

            ' After the message the function falls through and returns the default False.
            MessageBox.Show(ex.Message, "ReadDataVer1::ReadDataVer1")

        End Try


    End Function


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        If Math.Max(m_objWeightPointer(SCALE_1), m_objWeightPointer(SCALE_2)) = 0 Then
            Exit Sub
        End If

        If Not Table_Version = 1 Then
            Exit Sub
        End If

        CopyDataVer1(data_direction)

    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim stm_index As Integer = 1
        Try


            ' The same stm_index, starting at 1, is passed through all 200 conversions, so the
            ' buffer holds the 100 scale-1 values as one block followed by the 100 scale-2 values.
            For i As Integer = 0 To NOF_READ - 1
                Utilities.ElementConverter(conv_buf, weights_reads(SCALE_1, i), data_direction, stm_index, IsBigEndian)

            Next

            For i As Integer = 0 To NOF_READ - 1
                Utilities.ElementConverter(conv_buf, weights_reads(SCALE_2, i), data_direction, stm_index, IsBigEndian)

            Next


        Catch ex As Exception

            MessageBox.Show(ex.Message, "Last100Weights::CopyDataVer1")

        End Try


    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' Rows come from SetRowsAndColsNum, so zero here means both pointers were zero.
        If m_intTableTotalRows = 0 Then
            MessageBox.Show(Language.Item("NoHistoryToView"), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        If Not Table_Version = 1 Then
            Return False
        End If


        Return DisplayDataGridVer1(dg_display)

    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean


        dg_display.TheDataGrid.ReadOnly = True
        For i As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(CShort(i)) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.TheCaption.RightToLeft = RightToLeft.No

        ' Only the caption follows the Hebrew layout; the grid columns keep their fixed order.
        If CType(Language, MyCol).CurrentSelectedLanguage = Lang.HEBREW Then
            dg_display.TheCaption.RightToLeft = RightToLeft.Yes
        End If

        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("AC2_Last_100_Weight_Count1").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("Scale") & " 1"
        dg_display.TheDataGrid.Columns(2).HeaderText = Language.Item("AC2_Last_100_Weight_Count2").ToString
        dg_display.TheDataGrid.Columns(3).HeaderText = Language.Item("Scale") & " 2"
        dg_display.TheDataGrid.ReadOnly = True

        ' Count columns show whole numbers and weight columns show three decimals.
        dg_display.ColumnFormat(0) = "{0:0}"
        dg_display.ColumnFormat(1) = "{0:0.000}"
        dg_display.ColumnFormat(2) = "{0:0}"
        dg_display.ColumnFormat(3) = "{0:0.000}"

        Return True

    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        ' The larger of the two pointers sets the row count. For example, pointers 37 and 250 give
        ' 250, which is capped to 100 rows.
        m_intTableTotalRows = Math.Max(m_objWeightPointer(SCALE_1), m_objWeightPointer(SCALE_2))
        If m_intTableTotalRows > 100 Then
            m_intTableTotalRows = 100
        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If m_intTableTotalRows = 0 Then
            Exit Sub
        End If

        If Not Table_Version = 1 Then
            Exit Sub
        End If
        UpdateDataGridVer1(dg_table)
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        Dim src As Integer
        Dim dest, num_of_rows(3), last_weight As Integer

        Dim weights(1, NOF_READ - 1), scale_count(1, NOF_READ - 1) As String

        Dim sTmp As String

        Dim orig_weight_pointer(1) As Integer

        Try
            ' Reduces each pointer to a slot position. Pointer 250 gives orig 50, new 50, pointer
            ' 50 and last index 49. Pointer 200 gives orig 0, new 100, pointer 0 and last index
            ' -1. Pointers of 100 or 37 stay as they are, with new 0 and last index 99 or 36.
            For sc = 0 To 1
                If m_objWeightPointer(sc) > 100 Then
                    orig_weight_pointer(sc) = m_objWeightPointer(sc) Mod 100
                    new_weight_pointer(sc) = 100 - orig_weight_pointer(sc)
                Else
                    new_weight_pointer(sc) = 0
                End If
                If m_objWeightPointer(sc) Mod 100 <> 0 OrElse m_objWeightPointer(sc) > 100 Then
                    ' This writes back into the shared WeightPointer object, so any later reader
                    ' of it, such as SetRowsAndColsNum or CopyData, sees the reduced value.
                    m_objWeightPointer(sc) = m_objWeightPointer(sc) Mod 100
                End If


                num_of_rows(sc) = m_objWeightPointer(sc) - 1

            Next


            For sc = 0 To 1

                dest = 0
                src = num_of_rows(sc)
                ' Walks from the newest slot down to slot 0 and writes rows newest first; a last
                ' index of -1 writes nothing, which leaves that scale's cells as Nothing.
                While (src >= SCALE_1)

                    ' Stored readings are divided by 1000 for display, so 2450 becomes 2.45; for
                    ' other units the value goes through WeightToViewNoFormat and is fixed to
                    ' three decimals.
                    sTmp = CStr(weights_reads(sc, src) / 1000)
                    If weight_unit = WeightUnits.KILOGRAMS Then
                        weights(sc, dest) = sTmp
                    Else
                        weights(sc, dest) = String.Format("{0:0.000}", WeightToViewNoFormat(sTmp))
                    End If

                    scale_count(sc, dest) = CStr(dest + 1)
                    dest += 1
                    src -= 1
                End While

                ' After a wrap the rows are rebuilt from row 0: first slots orig-1 down to 0, then
                ' slots 99 down to orig. For pointer 250, rows 0 to 49 take slots 49 to 0 and rows
                ' 50 to 99 take slots 99 to 50.
                If new_weight_pointer(sc) <> 0 Then
                    dest = 0
                    src = orig_weight_pointer(sc) - 1
                    While (src >= SCALE_1)
                        sTmp = CStr(weights_reads(sc, src) / 1000)
                        If weight_unit = WeightUnits.KILOGRAMS Then
                            weights(sc, dest) = sTmp
                        Else
                            weights(sc, dest) = String.Format("{0:0.000}", WeightToViewNoFormat(sTmp))
                        End If

                        scale_count(sc, dest) = CStr(dest + 1)
                        dest += 1
                        src -= 1
                    End While

                    last_weight = orig_weight_pointer(sc)
                    src = 99
                    While (src >= last_weight)
                        sTmp = CStr(weights_reads(sc, src) / 1000)
                        If weight_unit = WeightUnits.KILOGRAMS Then
                            weights(sc, dest) = sTmp
                        Else
                            weights(sc, dest) = String.Format("{0:0.000}", WeightToViewNoFormat(sTmp))
                        End If

                        scale_count(sc, dest) = CStr(dest + 1)
                        dest += 1
                        src -= 1
                    End While

                End If

            Next

            ' Only row 0, the newest reading, gets the last-weight label; rows beyond a scale's
            ' own count take its unfilled entries and show empty cells.
            sTmp = " (" & Language.Item("AC2_Last_100_Weight_Last_Weight") & ")"
            For row = 0 To m_intTableTotalRows - 1
                If row > 0 Then
                    sTmp = ""
                End If
                dg_table(row, 0) = scale_count(0, row) & sTmp
                dg_table(row, 1) = weights(0, row)
                dg_table(row, 2) = scale_count(1, row) & sTmp
                dg_table(row, 3) = weights(1, row)
            Next
        Catch ex As Exception

            MessageBox.Show(ex.Message, "Last100Weights::UpdateDataGridVer1")

        End Try
    End Sub
    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

        Dim tbl As DataTable = New DataTable
        ' The chart works on a copy of the grid's DataTable, so later changes to the grid's table
        ' don't reach it; chart updates are switched off below.
        tbl = dg_table.GetDataTable.Copy


        m_objChart = New Chart(tbl, form_title, file_path, TableCaption, table_index.Last100Weight, 0)
        m_objChart.Language = CType(LangCollection, MyCol)
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True
        m_objChart.InitializeChart()
        m_objChart.ShowChart()

        Return True

    End Function

End Class
