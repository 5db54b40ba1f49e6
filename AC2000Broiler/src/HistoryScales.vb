' Holds per-day readings from two scales in a fixed record layout and turns them into a 19-column
' history table for display, charting and a local collection database. CopyDataVer2 or
' Collect_CopyData fill the records from conv_buf through ElementConverter. UpdateDataGridVer2 or
' Collect_UpdateValues then derive combined and per-scale average weight, count, SD, uniformity,
' CV and daily gain from those records. Column positions are the same on every path: 0–6 are
' combined values, 7–12 are the first scale and 13–18 the second, which is also the order of the
' tbl_Scale column list in CreateTableInDB. The version-dispatching overrides handle only table
' version 2, and daily gain compares each row with the one before, so rows must stay in day order.
Imports System.Data
Imports AC2000_Broiler.cHisTable
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class HistoryScales
    Inherits cHisTable
    ''' <summary>
    ''' One day's record: index 0 of each array belongs to the first scale and index 1 to the
    ''' second, while std_dev has a third slot that is transferred with the record.
    ''' </summary>
    Public Structure Scalestruct
        Public Weight() As UInt16
        Public Counts() As Int16
        Public std_dev() As Int16
        Public uniformity() As Byte
        ''' <summary>
        ''' Arrays inside a structure start as Nothing, so init must run before any element is read
        ''' or written; ReDim(1) gives two elements and ReDim(2) gives three.
        ''' </summary>
        Public Sub init()
            ReDim Weight(1)
            ReDim Counts(1)
            ReDim std_dev(2)
            ReDim uniformity(1)
        End Sub
    End Structure

    ''' <summary>
    ''' Sized to 501 entries at construction; the constructor measures element 0 with Len, and both
    ''' copy methods replace the array with one sized to the record count.
    ''' </summary>
    Private m_structScale(500) As Scalestruct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = &H4B
        ' The record size is measured from the structure rather than written as a constant, and
        ' m_intRecordSize is set to the same value.
        struct_size = Len(m_structScale(0))
        m_intRecordSize = struct_size
        m_strTableName = "AC_Menu_3_3"
        m_boolUseGraph = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Only version 2 has a layout; any other version leaves m_structScale unchanged.
        If Table_Version = 2 Then
            CopyDataVer2(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Dim len As Integer = 1
        Try
            ' The array is rebuilt on every transfer with m_intGrowthDay elements, so 0 days gives
            ' an empty array and the loop is skipped.
            ReDim m_structScale(m_intGrowthDay - 1)
            For i = 0 To m_intGrowthDay - 1
                m_structScale(i).init()
                ' The nine elements are moved in a fixed order (two weights, two counts, three
                ' SDs, two uniformities) that must match the record layout in conv_buf; reordering
                ' these lines shifts every later field. An exception ends the loop silently, and
                ' records after the failing one keep Nothing arrays.
                ElementConverter(conv_buf, m_structScale(i).Weight(0), data_direction, len, IsBigEndian)
                ElementConverter(conv_buf, m_structScale(i).Weight(1), data_direction, len, IsBigEndian)
                ElementConverter(conv_buf, m_structScale(i).Counts(0), data_direction, len, IsBigEndian)
                ElementConverter(conv_buf, m_structScale(i).Counts(1), data_direction, len, IsBigEndian)
                ElementConverter(conv_buf, m_structScale(i).std_dev(0), data_direction, len, IsBigEndian)
                ElementConverter(conv_buf, m_structScale(i).std_dev(1), data_direction, len, IsBigEndian)
                ElementConverter(conv_buf, m_structScale(i).std_dev(2), data_direction, len, IsBigEndian)
                ElementConverter(conv_buf, m_structScale(i).uniformity(0), data_direction, len, IsBigEndian)
                ElementConverter(conv_buf, m_structScale(i).uniformity(1), data_direction, len, IsBigEndian)
            Next i
        Catch ex As Exception

        End Try
    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' For any other version the function reaches its end without a Return and so yields False.
        If Table_Version = 2 Then
            Return DisplayDataGridVer2(dg_display)
        End If
    End Function
    Private Function DisplayDataGridVer2(ByRef dg_display As datagridDisplay) As Boolean

        ' The suffixes default to " 1" and " 2" for the two scales; breeder mode swaps in the
        ' localized F and M texts.
        Dim f_txt As String = " 1"
        Dim m_txt As String = " 2"
        If IsBreeder Then
            f_txt = " " & Language.Item("F")
            m_txt = " " & Language.Item("M")
        End If
        dg_display.TheDataGrid.ReadOnly = True
        Dim col As Integer = 0
        For col = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(col) = DataGridViewContentAlignment.MiddleCenter
        Next

        ' Combined columns 0–6 take their heading straight from the Ac2_Scale_Col keys, 8–12 and
        ' 14–18 add the per-scale suffix to their own keys, and 7 and 13 are titled from the Scale
        ' key.
        For col = 0 To 6
            dg_display.TheDataGrid.Columns(col).HeaderText = Language.Item("Ac2_Scale_Col" & col).ToString
        Next

        For col = 8 To 12
            dg_display.TheDataGrid.Columns(col).HeaderText = Language.Item("Ac2_Scale_Col" & col).ToString & f_txt
        Next

        For col = 14 To 18
            dg_display.TheDataGrid.Columns(col).HeaderText = Language.Item("Ac2_Scale_Col" & col).ToString & m_txt
        Next

        dg_display.TheDataGrid.Columns(7).HeaderText = Language.Item("Scale").ToString & f_txt
        dg_display.TheDataGrid.Columns(13).HeaderText = Language.Item("Scale").ToString & m_txt

        ' In breeder mode the two weight column headings are replaced whole rather than suffixed.
        If IsBreeder Then
            dg_display.TheDataGrid.Columns(7).HeaderText = Language.Item("Female").ToString
            dg_display.TheDataGrid.Columns(13).HeaderText = Language.Item("Male").ToString
        End If
        ' Every column from 1 upward first gets three decimals, and then the day, count and
        ' uniformity columns are overwritten with whole-number formats. Swapping the two blocks
        ' would leave every column at three decimals.
        For col = 1 To 20
            dg_display.ColumnFormat(col) = "{0:0.000}"
        Next

        dg_display.ColumnFormat(0) = "{0:0}"
        dg_display.ColumnFormat(2) = "{0:0}"
        dg_display.ColumnFormat(4) = "{0:0}"
        dg_display.ColumnFormat(8) = "{0:0}"
        dg_display.ColumnFormat(10) = "{0:0}"
        dg_display.ColumnFormat(14) = "{0:0}"
        dg_display.ColumnFormat(16) = "{0:0}"


        Return True
    End Function


    Public Overrides Sub SetRowsAndColsNum()
        ' 19 matches the column indices 0–18 written by UpdateDataGridVer2 and the 19 names given
        ' to tbl_Scale.
        m_intTableTotalColumns = 19
        m_intTableTotalRows = SetRowsNumber()
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 2 Then
            UpdateDataGridVer2(dg_table)
        End If
    End Sub


    Private Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)
        Dim tmp1 As Single
        Dim tmp2 As Single

        ' Rows are bounded by m_intTableTotalRows, not by m_structScale.Length; a row whose record
        ' cannot be read throws inside the Try below.
        For i = 0 To m_intTableTotalRows - 1
            Dim avg_w1 As Single
            Dim avg_w2 As Single

            Dim sd1 As Single
            Dim sd2 As Single

            Dim uni1 As Single
            Dim uni2 As Single
            Dim cnt1 As Single
            Dim cnt2 As Single
            ' Any exception skips the rest of this row only, and the loop moves on to the next
            ' one.
            Try
                avg_w1 = CSng(m_structScale(i).Weight(0))
                avg_w2 = CSng(m_structScale(i).Weight(1))

                sd1 = CSng(m_structScale(i).std_dev(0))
                sd2 = CSng(m_structScale(i).std_dev(1))

                uni1 = CSng(m_structScale(i).uniformity(0))
                uni2 = CSng(m_structScale(i).uniformity(1))

                cnt1 = CSng(m_structScale(i).Counts(0))
                cnt2 = CSng(m_structScale(i).Counts(1))

                ' The day column counts up from m_intFirst_day, so row 3 with first day 1 shows
                ' day 4.
                dg_table(i, 0, -1) = i + m_intFirst_day
                dg_table(i, 2, -1) = (cnt1 + cnt2)

                ' With no count on either scale, average, SD, uniformity and CV are shown as 0
                ' instead of being divided by zero.
                If (cnt1 + cnt2 = 0) Then
                    dg_table(i, 1, -1) = 0
                    dg_table(i, 3, -1) = 0
                    dg_table(i, 4, -1) = 0
                    dg_table(i, 5, -1) = 0
                Else
                    ' This is the count-weighted mean of the two averages, scaled by 1/1000. For
                    ' example, 50 at 2000 and 150 at 2200 give (100000 + 330000) / 200 = 2150,
                    ' shown as 2.150.
                    dg_table(i, 1, -1) = ((((avg_w1 * cnt1) + (avg_w2 * cnt2)) / (cnt1 + cnt2)) / 1000)
                    ' When one scale has no count, the other scale's SD is shown alone; otherwise
                    ' the two SDs are averaged, weighted by count, rather than pooled as
                    ' variances.
                    If cnt1 = 0 Then 'revcount
                        dg_table(i, 3, -1) = (sd2 / 1000)
                    ElseIf cnt2 = 0 Then
                        dg_table(i, 3, -1) = (sd1 / 1000)
                    Else
                        dg_table(i, 3, -1) = ((((sd1 / 1000) * cnt1 + (sd2 / 1000) * cnt2) / (cnt1 + cnt2)))
                    End If
                    ' Uniformity is weighted by count. For a count from 1 to 100 the raw value is
                    ' divided by the count and multiplied by 100, so the term becomes raw × 100:
                    ' count 50 with raw 40 gives 4000. Above 100 the raw value is used directly:
                    ' count 150 with 85 gives 12750. Together, (4000 + 12750) / 200 = 83.75.
                    tmp1 = (uni1 * cnt1)
                    tmp2 = (uni2 * cnt2)
                    If cnt1 > 0 And cnt1 <= 100 Then
                        tmp1 = uni1 / cnt1 * 100 * cnt1 'revcount
                    End If
                    If cnt2 > 0 And cnt2 <= 100 Then
                        tmp2 = uni2 / cnt2 * 100 * cnt2 'revcount
                    End If
                    dg_table(i, 4, -1) = ((tmp1 + tmp2) / (cnt1 + cnt2))  'revcount
                End If

                ' CV is the combined SD over the combined average times 100, read back from the
                ' cells; a row with average 0 skips it.
                If Val(dg_table(i, 1, -1)) > 0 Then
                    dg_table(i, 5, -1) = (Val(dg_table(i, 3, -1)) / Val(dg_table(i, 1, -1))) * 100
                End If

                ' Daily gain is the change in combined average from the previous row, e.g. 2.150 −
                ' 2.080 = 0.070; the first row and rows with no average show 0.
                If i >= 1 And Val(dg_table(i, 1, -1)) > 0 Then
                    dg_table(i, 6, -1) = Val(dg_table(i, 1, -1)) - Val(dg_table(i - 1, 1, -1))
                Else
                    dg_table(i, 6, -1) = 0
                End If
                ' Columns 7–12 repeat the derivation for the first scale alone, using the same
                ' 1-to-100 count rule for uniformity.
                dg_table(i, 7, -1) = (avg_w1 / 1000)
                dg_table(i, 8, -1) = (cnt1)

                dg_table(i, 9, -1) = (sd1 / 1000)
                dg_table(i, 10, -1) = uni1
                If cnt1 > 0 And cnt1 <= 100 Then
                    dg_table(i, 10, -1) = uni1 / Val(cnt1) * 100 'revcount

                End If
                dg_table(i, 11, -1) = 0
                If (avg_w1 <> 0) Then
                    ' SD and weight are both raw here, so the 1/1000 scaling cancels: 90 over 2000
                    ' gives 4.5.
                    dg_table(i, 11, -1) = (sd1 / avg_w1 * 100)
                End If

                dg_table(i, 12, -1) = 0
                ' Gain subtracts the previous row's column 7 and is computed only when this row's
                ' weight is positive.
                If i >= 1 And Val(dg_table(i, 7, -1)) > 0 Then
                    dg_table(i, 12, -1) = Val(dg_table(i, 7, -1)) - Val(dg_table(i - 1, 7, -1))
                End If

                'scale 2
                dg_table(i, 13, -1) = (avg_w2 / 1000)
                dg_table(i, 14, -1) = (cnt2)

                dg_table(i, 15, -1) = (sd2 / 1000)


                dg_table(i, 16, -1) = Val(uni2)
                If cnt2 > 0 And cnt2 <= 100 Then
                    dg_table(i, 16, -1) = Val(uni2) / Val(cnt2) * 100 'revcount
                End If

                dg_table(i, 17, -1) = 0
                If (avg_w2 <> 0) Then
                    dg_table(i, 17, -1) = (sd2 / avg_w2 * 100)
                End If

                dg_table(i, 18, -1) = 0
                If i >= 1 And Val(dg_table(i, 13, -1)) > 0 Then
                    dg_table(i, 18, -1) = Val(dg_table(i, 13, -1)) - Val(dg_table(i - 1, 13, -1))
                End If
            Catch ex As Exception
            End Try
        Next

        ' Dividing a Single by zero gives NaN or infinity instead of an exception. Cells are
        ' therefore compared as text with the current-culture strings for those two values and
        ' replaced with the localized n/a text.
        Try
            Dim nan As String = CStr(Double.NaN)
            Dim max As String = CStr(Double.PositiveInfinity)
            For j = 0 To m_intTableTotalRows - 1
                For i = 0 To 18
                    If dg_table(j, i, -1) = nan Or dg_table(j, i, -1) = max Then
                        dg_table(j, i, -1) = Language.Item("Ac2_COMMON_na")
                    End If
                Next

            Next


        Catch ex As Exception

        End Try
        ' UpdateHelpArray receives the table only after the n/a pass, so it sees the final cell
        ' values.
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Val reads only a leading number, so zero and any non-numeric text both come back as "- - -";
    ''' everything else is returned unchanged.
    ''' </summary>
    Private Function CheckValue(ByVal value) As String
        If Val(value) = 0 Then
            Return "- - -"
        Else
            Return value
        End If
    End Function
    ''' <summary>
    ''' This has no body: the grid is set read-only in DisplayDataGridVer2, and no edits are written
    ''' back into m_structScale.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

    End Sub

    ''' <summary>
    ''' No checks are made on any cell.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub

#Region "Collect"


    ''' <summary>
    ''' The base setup runs first, then tbl_Scale is created with 19 columns in the same order as
    ''' collect_table columns 0–18; any exception from the creation is swallowed.
    ''' </summary>
    Public Overrides Sub CreateTableInDB()
        MyBase.CreateTableInDB()
        Try
            m_objCollectDatabase.CreateTable("tbl_Scale", New String() {"_Day",
                                                                        "_Avg",
                                                                        "_Count",
                                                                        "_SD",
                                                                        "_Uniformity",
                                                                        "_CV",
                                                                        "_Daily_Gain",
                                                                        "_scale1",
                                                                        "_Count1",
                                                                        "_SD1",
                                                                        "_Uniformity1",
                                                                        "_CV1",
                                                                        "_Daily_Gain1",
                                                                        "_scale2",
                                                                        "_Count2",
                                                                        "_SD2",
                                                                        "_Uniformity2",
                                                                        "_CV2",
                                                                        "_Daily_Gain2"})



        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' This uses the same nine-element order as CopyDataVer2, but the record count comes from
    ''' length, and a failure is logged with the controller and command IDs and then rethrown to the
    ''' caller.
    ''' </summary>
    Public Overrides Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DataDirection)
        Dim len As Integer = 1
        Try
            ReDim m_structScale(length - 1)
            For i = 0 To length - 1
                m_structScale(i).init()
                ElementConverter(conv_buf, m_structScale(i).Weight(0), data_direction, len, IsBigEndian)
                ElementConverter(conv_buf, m_structScale(i).Weight(1), data_direction, len, IsBigEndian)
                ElementConverter(conv_buf, m_structScale(i).Counts(0), data_direction, len, IsBigEndian)
                ElementConverter(conv_buf, m_structScale(i).Counts(1), data_direction, len, IsBigEndian)
                ElementConverter(conv_buf, m_structScale(i).std_dev(0), data_direction, len, IsBigEndian)
                ElementConverter(conv_buf, m_structScale(i).std_dev(1), data_direction, len, IsBigEndian)
                ElementConverter(conv_buf, m_structScale(i).std_dev(2), data_direction, len, IsBigEndian)
                ElementConverter(conv_buf, m_structScale(i).uniformity(0), data_direction, len, IsBigEndian)
                ElementConverter(conv_buf, m_structScale(i).uniformity(1), data_direction, len, IsBigEndian)
            Next i

        Catch ex As Exception
            WriteErrorToFile("HistoryScales", "Collect_CopyData", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The base update runs first, then each record in m_structScale fills one collect_table row
    ''' with the same values as UpdateDataGridVer2, but as formatted text; rows and cols are passed
    ''' only to the base.
    ''' </summary>
    Protected Overrides Sub Collect_UpdateValues(ByVal rows As Integer, ByVal cols As Integer, ByVal start_number As Integer)
        MyBase.Collect_UpdateValues(rows, cols, start_number)
        Dim tmp1 As Single
        Dim tmp2 As Single

        For i = 0 To m_structScale.Length - 1

            Dim avg_w1 As Single 'scale 1
            Dim avg_w2 As Single 'scale 2
            Dim sd1 As Single
            Dim sd2 As Single
            Dim uni1 As Single
            Dim uni2 As Single
            Dim cnt1 As Single
            Dim cnt2 As Single
            Try
                avg_w1 = CSng(m_structScale(i).Weight(0))
                avg_w2 = CSng(m_structScale(i).Weight(1))

                sd1 = CSng(m_structScale(i).std_dev(0))
                sd2 = CSng(m_structScale(i).std_dev(1))

                uni1 = CSng(m_structScale(i).uniformity(0))
                uni2 = CSng(m_structScale(i).uniformity(1))

                cnt1 = CSng(m_structScale(i).Counts(0))
                cnt2 = CSng(m_structScale(i).Counts(1))

                ' Day numbers continue from start_number, so with start_number 11 the first record
                ' is day 12.
                collect_table(i, 0) = (i + 1 + start_number)
                collect_table(i, 2) = Format(cnt1 + cnt2, "0")
                If (cnt1 + cnt2 = 0) Then
                    collect_table(i, 1) = 0
                    collect_table(i, 3) = 0
                    collect_table(i, 4) = 0
                    collect_table(i, 5) = 0
                Else
                    collect_table(i, 1) = Format((((avg_w1 * cnt1) + (avg_w2 * cnt2)) / (cnt1 + cnt2)) / 1000, "0.000")
                    If cnt1 = 0 Then 'revcount
                        collect_table(i, 3) = Format((sd2 / 1000), "0.000")
                    ElseIf cnt2 = 0 Then
                        collect_table(i, 3) = Format(sd1 / 1000, "0.000")
                    Else
                        collect_table(i, 3) = Format(((((sd1 / 1000) * cnt1 + (sd2 / 1000) * cnt2) / (cnt1 + cnt2))), "0.000")
                    End If
                    tmp1 = (uni1 * cnt1)
                    tmp2 = (uni2 * cnt2)
                    If cnt1 > 0 And cnt1 <= 100 Then
                        tmp1 = uni1 / cnt1 * 100 * cnt1 'revcount
                    End If
                    If cnt2 > 0 And cnt2 <= 100 Then
                        tmp2 = uni2 / cnt2 * 100 * cnt2 'revcount
                    End If
                    ' Uniformity here is rounded to a whole number, so 83.75 is stored as 84.
                    collect_table(i, 4) = Format((tmp1 + tmp2) / (cnt1 + cnt2), "0")  'revcount
                End If
                ' CV and daily gain use Val on the already formatted text, so they work from the
                ' three-decimal rounded values.
                If Val(collect_table(i, 1)) > 0 Then
                    collect_table(i, 5) = Format((Val(collect_table(i, 3)) / Val(collect_table(i, 1)) * 100), "0.000")
                End If

                If i >= 1 And Val(collect_table(i, 1)) > 0 Then
                    collect_table(i, 6) = Format((Val(collect_table(i, 1)) - Val(collect_table(i - 1, 1))), "0.000")
                Else
                    collect_table(i, 6) = Format(0, "0.000")
                End If
                collect_table(i, 7) = Format((avg_w1 / 1000), "0.000")
                collect_table(i, 8) = Format(cnt1, "0")
                collect_table(i, 9) = Format((sd1 / 1000), "0.000")
                collect_table(i, 10) = Format(uni1, "0")

                If cnt1 > 0 And cnt1 <= 100 Then
                    collect_table(i, 10) = Format((uni1 / Val(cnt1) * 100), "0")

                End If
                collect_table(i, 11) = Format(0, "0.000")
                ' A Single used as a condition is True when it is non-zero, so this behaves like
                ' the avg_w2 <> 0 test below.
                If (avg_w1) Then
                    collect_table(i, 11) = Format((sd1 / avg_w1 * 100), "0.000")
                End If
                collect_table(i, 12) = Format(0, "0.000")
                If i >= 1 And Val(collect_table(i, 7)) > 0 Then
                    collect_table(i, 12) = Format((Val(collect_table(i, 7)) - Val(collect_table(i - 1, 7))), "0.000")
                End If

                'scale 2
                collect_table(i, 13) = Format((avg_w2 / 1000), "0.000")
                collect_table(i, 14) = Format(cnt2, "0")
                collect_table(i, 15) = Format(sd2 / 1000, "0.000")


                collect_table(i, 16) = Format(Val(uni2), "0")
                If cnt2 > 0 And cnt2 <= 100 Then
                    collect_table(i, 16) = Format((Val(uni2) / Val(cnt2) * 100), "0") 'revcount
                End If
                collect_table(i, 17) = Format(0, "0.000")
                If (avg_w2 <> 0) Then
                    collect_table(i, 17) = Format((sd2 / avg_w2 * 100), "0.000")
                End If

                collect_table(i, 18) = Format(0, "0.000")
                If i >= 1 And Val(collect_table(i, 13)) > 0 Then
                    collect_table(i, 18) = Format((Val(collect_table(i, 13)) - Val(collect_table(i - 1, 13))), "0.000")
                End If
            Catch ex As Exception

            End Try
        Next

        ' This is the same NaN and infinity to n/a replacement as the display path, applied over
        ' every record.
        Try
            Dim nan As String = CStr(Double.NaN)
            Dim max As String = CStr(Double.PositiveInfinity)
            For j = 0 To m_structScale.Length - 1
                For i = 0 To 18
                    If collect_table(j, i) = nan Or collect_table(j, i) = max Then
                        collect_table(j, i) = Language.Item("Ac2_COMMON_na")
                    End If
                Next

            Next


        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Sub UpdateDB()
        Dim i As Integer
        ' j starts at collect_last_index and becomes the start_number handed to
        ' Collect_UpdateValues.
        Dim j As Integer = collect_last_index
        MyBase.UpdateDB()
        Try
            m_objCollectDatabase.OpenConnection("")
            CreateTableInDB()

            ' A non-zero last index means that day's stored row is replaced: it is deleted, and
            ' for a positive index j drops by one so the first new record reuses that day. With
            ' collect_last_index 12, day 12 is deleted, j becomes 11, and the records become days
            ' 12, 13 and so on.
            If collect_last_index <> 0 Then
                DeleteRowByDay("tbl_Scale", collect_last_index)
                If collect_last_index > 0 Then
                    j -= 1
                End If
            End If

            'Update table in DB
            m_objCollectDatabase.CloseConnection()
            ' The connection is closed while the values are computed and reopened only for the
            ' inserts.
            Collect_UpdateValues(m_structScale.Length - 1, 19, j)
            m_objCollectDatabase.OpenConnection("")
            ' There is one insert per record, with its values in tbl_Scale column order.
            For i = 0 To m_structScale.Length - 1

                m_objCollectDatabase.InsertIntoDB("tbl_Scale", New String() {collect_table(i, 0),
                                                                            collect_table(i, 1),
                                                                            collect_table(i, 2),
                                                                            collect_table(i, 3),
                                                                            collect_table(i, 4),
                                                                            collect_table(i, 5),
                                                                            collect_table(i, 6),
                                                                            collect_table(i, 7),
                                                                            collect_table(i, 8),
                                                                            collect_table(i, 9),
                                                                            collect_table(i, 10),
                                                                            collect_table(i, 11),
                                                                            collect_table(i, 12),
                                                                            collect_table(i, 13),
                                                                            collect_table(i, 14),
                                                                            collect_table(i, 15),
                                                                            collect_table(i, 16),
                                                                            collect_table(i, 17),
                                                                            collect_table(i, 18)})
            Next
            m_objCollectDatabase.CloseConnection()

        Catch ex As Exception
            ' On failure the connection is closed before the exception is rethrown.
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The connection is open only for the SELECT of every tbl_Scale row; Collect_UpdateGrid builds
    ''' its grid from m_objCollectDatabase.DataTable.
    ''' </summary>
    Public Overrides Sub ReadFromDB()
        Try
            m_objCollectDatabase.OpenConnection("")
            m_objCollectDatabase.Read("SELECT * FROM tbl_Scale")
            m_objCollectDatabase.CloseConnection()

        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try

    End Sub

    Public Overrides Sub Collect_UpdateGrid(ByRef grid As DataGridView)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim item As Integer
        Try
            grid.Rows.Clear()
            grid.Columns.Clear()
            ' This adds one grid column per database column, named and headed by its 1-based
            ' number until the real headers are set below; the format and header code expects at
            ' least 19 columns.
            For k = 1 To m_objCollectDatabase.DataTable.Columns.Count
                grid.Columns.Add(k, k)
            Next
            For i = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1
                grid.Rows.Add()
            Next
            grid.Columns(0).DefaultCellStyle.Format = "0"
            item = 0
            ' There are three groups of six columns, starting at 1, 7 and 13: weight, count, SD,
            ' uniformity, CV and gain, with count and uniformity shown as whole numbers.
            For i = 1 To 3
                grid.Columns(1 + item).DefaultCellStyle.Format = "{0:0.000}"
                grid.Columns(2 + item).DefaultCellStyle.Format = "0"
                grid.Columns(3 + item).DefaultCellStyle.Format = "{0:0.000}"
                grid.Columns(4 + item).DefaultCellStyle.Format = "0"
                grid.Columns(5 + item).DefaultCellStyle.Format = "{0:0.000}"
                grid.Columns(6 + item).DefaultCellStyle.Format = "{0:0.000}"
                item = item + 6
            Next
            For i = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1
                For j = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                    If j = 0 Then
                        ' Every cell, the day included, gets the trimmed database value.
                        grid(j, i).Value = Trim(m_objCollectDatabase.DataTable.Rows(i).Item(j))
                    Else
                        grid(j, i).Value = Trim(m_objCollectDatabase.DataTable.Rows(i).Item(j))
                    End If
                Next
            Next
            For j = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                ' Columns 7 and 13 keep their number header here and are named after the loop.
                If j <> 13 And j <> 7 Then
                    grid.Columns(j).HeaderText = Language.Item("Ac2_Scale_Col" & j).ToString
                End If
                If j > 7 And j < 13 And IsBreeder Then
                    ' Replace strips every "1" from the heading, not only a trailing one, before
                    ' the Female text is added; columns 14 onward strip "2" and add Male.
                    grid.Columns(j).HeaderText = grid.Columns(j).HeaderText.ToString.Replace("1", "") & Language.Item("Female").ToString
                End If
                If j > 13 And IsBreeder Then
                    grid.Columns(j).HeaderText = grid.Columns(j).HeaderText.ToString.Replace("2", "") & Language.Item("Male").ToString
                End If
                grid.Columns(j).Width = 80
            Next
            grid.Columns(7).HeaderText = Language.Item("Scale").ToString & " 1"
            grid.Columns(13).HeaderText = Language.Item("Scale").ToString & " 2"
            If IsBreeder Then
                grid.Columns(7).HeaderText = Language.Item("Female").ToString
                grid.Columns(13).HeaderText = Language.Item("Male").ToString
            End If
            ' The day column is set wider than the 80 given to the others.
            grid.Columns(0).Width = 90
            grid.ReadOnly = True
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' After the base copy, this table's columns are appended to to_grid, each heading prefixed
    ''' with the Scales text.
    ''' </summary>
    Public Overrides Sub Collect_CopyGridToFullGrid(ByRef from_grid As DataGridView, ByRef to_grid As DataGridView)
        MyBase.Collect_CopyGridToFullGrid(from_grid, to_grid)
        Dim i As Integer
        Dim j As Integer
        Dim ctr As Integer
        Dim _cnt As Integer = 1
        Dim scalenum As String = ""
        Dim tmp_grid As New DataGridView
        Dim scale As String = Language("Scales") + " "
        Try
            ' ctr is the index of the first column added to to_grid.
            ctr = to_grid.Columns.Count
            For j = 0 To from_grid.Columns.Count - 1
                ' Columns whose heading contains "day", in any letter case, get no new column.
                If Not from_grid.Columns(j).HeaderText.ToLower.Contains("day") Then
                    to_grid.Columns.Add(1, scale & from_grid.Columns(j).HeaderText & scalenum)
                    ' The suffix changes after the column is added, so the heading that first
                    ' contains " 1" gets no suffix. Columns after it carry " 1" until a heading
                    ' containing " 2" switches the suffix to " 2".
                    If from_grid.Columns(j).HeaderText.Contains(" " & _cnt.ToString) Then
                        scalenum = " " & _cnt.ToString
                        _cnt += 1
                    End If
                End If
            Next
            ' The copy skips from_grid column 0: column k of from_grid lands in to_grid column ctr
            ' + k − 1 for k from 1, and to_grid needs at least as many rows as from_grid.
            For j = ctr To from_grid.Columns.Count - 1 + ctr - 1
                For i = 0 To from_grid.Rows.Count - 1
                    to_grid(j, i).Value = from_grid(j - ctr + 1, i).Value
                Next
            Next
        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region


    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim dt As New DataTable
        ' The chart gets its own copy of the table data, so later changes to dg_table do not reach
        ' it.
        dt = dg_table.GetDataTable.Copy

        m_objChart = New ZalviNo.Chart(dt, form_title, file_path, Me.TableCaption, 15, 0)
        m_objChart.Language = Me.LangCollection
        ' These properties are set before InitializeChart and ShowChart are called, and the
        ' function returns True on every path that does not throw.
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True
        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        Return True
    End Function


End Class
