' Edits and transfers a table of 20 vent levels. Each level holds a set of fans, on and off
' values, one or two speeds and a diff, stored in one of three record layouts chosen by
' Table_Version. CopyData converts between the records and the byte buffer conv_buf.
' ConvertDataFromStructureToDataTable spreads each record over grid columns and turns the fan
' bitmask into a list of fan numbers, and UpdateStruct packs the grid back into the records. The
' curtain columns are read from and written to a related InstCurtainLevel object found in
' InitializeTable, which TransmitData sends before this table. InitializeTable must run first,
' because the other methods depend on the record size and fan count it sets.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Public Class InstVentLevels
    Inherits cAC2000Table

    ''' <summary>
    ''' Row count of the table; the CopyData loops run over the same 20 records as the literal 0 To
    ''' 19.
    ''' </summary>
    Private Const MAX_LEVEL = 20
    ''' <summary>
    ''' Fields are converted in declaration order: a 1-byte group, three 4-byte Singles and a 1-byte
    ''' speed, giving the 14-byte record size set in InitializeTable. The Byte group holds one bit
    ''' per fan, enough for the 8 fans of this version.
    ''' </summary>
    Public Class Vent_Level_Version1
        Public Vent_Group As Byte
        Public Vent_On As Single
        Public Vent_Off As Single
        Public Vent_Diff As Single
        Public Vent_speed As Byte
    End Class
    ''' <summary>
    ''' Widening the fan bitmask to Int16 adds one byte (15 in all) and gives room for the 4 extra
    ''' fans that InitializeTable adds.
    ''' </summary>
    Public Class Vent_Level_Version2
        Public Vent_Group As Int16
        Public Vent_On As Single
        Public Vent_Off As Single
        Public Vent_Diff As Single
        Public Vent_speed As Byte
    End Class
    ''' <summary>
    ''' A second speed byte makes 16 bytes; the grid shows both speeds in their own columns.
    ''' </summary>
    Public Class Vent_Level_Version3
        Public Vent_Group As Int16
        Public Vent_On As Single
        Public Vent_Off As Single
        Public Vent_Diff As Single
        Public Vent_speed As Byte
        Public Vent_speed2 As Byte
    End Class
    ''' <summary>
    ''' Starts at 8 and is raised to 12 for versions 2 and 3. It sets how many grid columns hold fan
    ''' numbers, how many bitmask bits are decoded, and the highest value a fan cell accepts.
    ''' </summary>
    Private m_intTotaFans As Integer = 8

    ''' <summary>
    ''' One record object per level, of the class that matches Table_Version. Members are reached by
    ''' late binding, so the same grid code reads Vent_Group or Vent_speed2 from any version's
    ''' record.
    ''' </summary>
    Private m_objVentLevelData As New List(Of Object)
    ''' <summary>
    ''' Supplies five values per level to this grid; it is set only if InitializeTable finds it
    ''' among the related objects.
    ''' </summary>
    Private m_objInstCurtainLevel As InstCurtainLevel
    Private m_intArraySelectedFans As New List(Of Integer)

    Sub New()
        MyBase.New()
        m_intTableCommandID = 19
        m_strTableName = "Vent levels"
        enable_send_to = True
        _ShowColumnsHeader = True
        m_boolShowVentPanel = True
    End Sub
    ''' <summary>
    ''' Picks the curtain-level object out of the related objects by its runtime type name, then
    ''' sets record size and fan count from Table_Version. A version outside 1 to 3 leaves the
    ''' record size unchanged and 8 fans.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        For i As Integer = 0 To _RelatedObjects.Count - 1
            Dim objectName As String = _RelatedObjects(i).GetType().Name
            Select Case objectName
                Case "InstCurtainLevel"
                    m_objInstCurtainLevel = _RelatedObjects(i)
            End Select
        Next

        ' Record sizes follow the field layouts; for example, version 3 is 2 + 3×4 + 1 + 1 = 16
        ' bytes.
        If (Table_Version = 1) Then
            m_intRecordSize = 14
        ElseIf (Table_Version = 2) Then
            m_intRecordSize = 15
            m_intTotaFans += 4
        ElseIf (Table_Version = 3) Then
            m_intRecordSize = 16
            m_intTotaFans += 4
        End If

        m_structVentPanelProperties.ShowTunnelHelper = True
        m_structVentPanelProperties.TunnelHelperString = Language(Vent_Mode.Tunnel.ToString())

        ' With no tunnel level the vent panel is hidden, and DisplayDataGridVer1 also skips
        ' coloring tunnel rows.
        If TunnelLevel = 0 Then
            m_boolShowVentPanel = False
        End If

    End Sub

    ''' <summary>
    ''' Any version other than 1 to 3 leaves both the records and the buffer untouched.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        ElseIf Table_Version = 2 Then
            CopyDataVer2(data_direction)
        ElseIf Table_Version = 3 Then
            CopyDataVer3(data_direction)
        End If

    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' Offset into conv_buf, starting at 1 and passed to every ElementConverter call. Fields
        ' must be converted in the record's layout order, or the bytes of later fields shift.
        Dim i As Integer = 1
        ' When reading from the buffer, the list is rebuilt from scratch so its entries line up
        ' with the 20 rows; when writing, the existing records are used in place.
        If (data_direction <> DataDirection.ObjectToByteArray) Then
            m_objVentLevelData.Clear()
        End If

        For j As Integer = 0 To 19
            ' A conversion that throws skips that record. When reading, the record is not added,
            ' so later records take lower list indexes; when writing, an index past the list's end
            ' is skipped the same way.
            Try
                Dim Vent_Level As New Vent_Level_Version1
                If (data_direction = DataDirection.ObjectToByteArray) Then
                    Vent_Level = m_objVentLevelData(j)
                End If
                ElementConverter(conv_buf, Vent_Level.Vent_Group, data_direction, i, IsBigEndian)
                ElementConverter(conv_buf, Vent_Level.Vent_On, data_direction, i, IsBigEndian)
                ElementConverter(conv_buf, Vent_Level.Vent_Off, data_direction, i, IsBigEndian)
                ElementConverter(conv_buf, Vent_Level.Vent_Diff, data_direction, i, IsBigEndian)
                ElementConverter(conv_buf, Vent_Level.Vent_speed, data_direction, i, IsBigEndian)
                If (data_direction <> DataDirection.ObjectToByteArray) Then
                    m_objVentLevelData.Add(Vent_Level)
                End If
            Catch ex As Exception

            End Try
        Next

    End Sub
    ''' <summary>
    ''' Same flow as CopyDataVer1, except the group converts as a two-byte Int16.
    ''' </summary>
    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Dim i As Integer = 1
        If (data_direction <> DataDirection.ObjectToByteArray) Then
            m_objVentLevelData.Clear()
        End If

        For j As Integer = 0 To 19
            Try
                Dim Vent_Level As New Vent_Level_Version2
                If (data_direction = DataDirection.ObjectToByteArray) Then
                    Vent_Level = m_objVentLevelData(j)
                End If
                ElementConverter(conv_buf, Vent_Level.Vent_Group, data_direction, i, IsBigEndian)
                ElementConverter(conv_buf, Vent_Level.Vent_On, data_direction, i, IsBigEndian)
                ElementConverter(conv_buf, Vent_Level.Vent_Off, data_direction, i, IsBigEndian)
                ElementConverter(conv_buf, Vent_Level.Vent_Diff, data_direction, i, IsBigEndian)
                ElementConverter(conv_buf, Vent_Level.Vent_speed, data_direction, i, IsBigEndian)
                If (data_direction <> DataDirection.ObjectToByteArray) Then
                    m_objVentLevelData.Add(Vent_Level)
                End If
            Catch ex As Exception

            End Try
        Next

    End Sub
    ''' <summary>
    ''' Same flow again, with Vent_speed2 converted last, after Vent_speed.
    ''' </summary>
    Private Sub CopyDataVer3(ByVal data_direction As DataDirection)
        Dim i As Integer = 1
        If (data_direction <> DataDirection.ObjectToByteArray) Then
            m_objVentLevelData.Clear()
        End If

        For j As Integer = 0 To 19
            Try
                Dim Vent_Level As New Vent_Level_Version3
                If (data_direction = DataDirection.ObjectToByteArray) Then
                    Vent_Level = m_objVentLevelData(j)
                End If
                ElementConverter(conv_buf, Vent_Level.Vent_Group, data_direction, i, IsBigEndian)
                ElementConverter(conv_buf, Vent_Level.Vent_On, data_direction, i, IsBigEndian)
                ElementConverter(conv_buf, Vent_Level.Vent_Off, data_direction, i, IsBigEndian)
                ElementConverter(conv_buf, Vent_Level.Vent_Diff, data_direction, i, IsBigEndian)
                ElementConverter(conv_buf, Vent_Level.Vent_speed, data_direction, i, IsBigEndian)
                ElementConverter(conv_buf, Vent_Level.Vent_speed2, data_direction, i, IsBigEndian)
                If (data_direction <> DataDirection.ObjectToByteArray) Then
                    m_objVentLevelData.Add(Vent_Level)
                End If
            Catch ex As Exception

            End Try
        Next

    End Sub
    ''' <summary>
    ''' Every version from 1 up uses one display routine, which branches inside by version.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        If (Table_Version >= 1) Then
            Return DisplayDataGridVer1(dg_display)
        End If
        Return False
    End Function
    ''' <summary>
    ''' For version 1 (8 fans) the columns are: 0 level, 1–8 fan numbers, 9 on, 10 off, 11 speed, 12
    ''' diff, 13–16 curtains, 17 tunnel. With 12 fans every column after the fans moves 4 to the
    ''' right, and version 3 inserts a second speed column before diff.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        Dim i = 1
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("Ac2_Inst_VentLevels_ColLevel")

        For j As Integer = 1 To m_intTotaFans
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("Ac2_Inst_VentLevels_ColFan") & " " & j.ToString
            i += 1
        Next

        ' increase(i) addresses column i and then moves i past it, so headers land on consecutive
        ' columns; after the fan loop, i is m_intTotaFans + 1.
        dg_display.TheDataGrid.Columns(increase(i)).HeaderText = Language("Ac2_Fooger_Col4")
        dg_display.TheDataGrid.Columns(increase(i)).HeaderText = Language("Ac2_Fooger_Col5")
        dg_display.SpecialColumnsText(i) = "XXX"
        ' Versions 1 and 2 have one speed column; version 3 has two.
        Select Case Table_Version
            Case 1, 2

                dg_display.TheDataGrid.Columns(increase(i)).HeaderText = Language("Ac2_Inst_VentLevels_Col%")
                dg_display.SpecialColumnsText(i) = "XXX.X"
            Case Else

                dg_display.TheDataGrid.Columns(increase(i)).HeaderText = Language("Ac2_Inst_VentLevels_ColFan1")
                dg_display.SpecialColumnsText(i) = "XXX.X"
                dg_display.TheDataGrid.Columns(increase(i)).HeaderText = Language("Ac2_Inst_VentLevels_ColFan2")
                dg_display.SpecialColumnsText(i) = "XXX.X"
        End Select


        dg_display.TheDataGrid.Columns(increase(i)).HeaderText = Language("Ac2_Inst_VentLevels_ColDiff")


        For j As Integer = 1 To 4
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("Ac2_Inst_VentLevels_ColCurtain") & j
            i += 1
        Next

        ' This column receives the fifth value of the curtain-level object in UpdateDataGridVer1.
        dg_display.TheDataGrid.Columns(i).HeaderText = Language("Tunnel")
        i += 1


        ' Every column is centered, but only column 0 is filled, with level numbers 1 to 20.
        For c As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(c) = DataGridViewContentAlignment.MiddleCenter
            For r As Integer = 0 To m_intTableTotalRows - 1
                If (c = 0) Then
                    dg_display.Item(r, c) = r + 1
                End If
            Next
        Next

        dg_display.TheDataGrid.Columns(0).ReadOnly = True


        ' The indexes follow the layouts above: on, off and diff get one decimal (9, 10 and 12 for
        ' version 1), while version 3's two speed columns, 15 and 16, show whole numbers.
        For j As Integer = 0 To m_intTableTotalRows - 1
            Select Case Table_Version
                Case 1
                    dg_display.CellFormat(j, 9) = "{0:0.0}"
                    dg_display.CellFormat(j, 10) = "{0:0.0}"
                    dg_display.CellFormat(j, 12) = "{0:0.0}"
                Case 2
                    dg_display.CellFormat(j, 13) = "{0:0.0}"
                    dg_display.CellFormat(j, 14) = "{0:0.0}"
                    dg_display.CellFormat(j, 16) = "{0:0.0}"
                Case Else
                    dg_display.CellFormat(j, 13) = "{0:0.0}"
                    dg_display.CellFormat(j, 14) = "{0:0.0}"
                    dg_display.CellFormat(j, 15) = "{0:0}"
                    dg_display.CellFormat(j, 16) = "{0:0}"
                    dg_display.CellFormat(j, 17) = "{0:0.0}"
            End Select
        Next
        ' Rows from the tunnel level to the last row get a colored header; for example,
        ' TunnelLevel 15 colors rows 14 to 19, which are levels 15 to 20. The loop reuses i, whose
        ' column count is no longer needed.
        If (TunnelLevel > 0) Then
            For i = TunnelLevel - 1 To m_intTableTotalRows - 1
                dg_display.TheDataGrid.Rows(i).HeaderCell.Style.BackColor = Color.LightSalmon
            Next
        End If


        Return True
    End Function
    ''' <summary>
    ''' The counts match the display layout: 1 level + 8 fans + on, off, speed, diff + 4 curtains +
    ''' tunnel = 18. Four more fan columns give 22, and version 3's second speed gives 23.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 18

        If (Table_Version = 2) Then
            m_intTableTotalColumns += 4
        End If
        If (Table_Version = 3) Then
            m_intTableTotalColumns += 5
        End If
        m_intTableTotalRows = MAX_LEVEL
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If (Table_Version >= 1) Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub
    ''' <summary>
    ''' Decodes each record's fan bitmask into a packed list of fan numbers, then writes the
    ''' remaining fields in column order.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        Dim Vent_Group As Byte() = New Byte(m_intTotaFans - 1) {}
        Dim Vent_Selected As Byte() = New Byte(m_intTotaFans - 1) {}
        Dim i As Integer

        For j As Integer = 0 To m_objVentLevelData.Count - 1
            Dim FanNum As Integer = 1
            ' Bit a of Vent_Group becomes 1 or 0: masking with FanNum (1, 2, 4, ...) leaves 0 or
            ' FanNum, and dividing by FanNum gives 0 or 1.
            For a As Integer = 0 To Vent_Group.Length - 1
                Vent_Group(a) = (m_objVentLevelData(j).Vent_Group And FanNum) / FanNum
                FanNum <<= 1
            Next

            ' Fan numbers of set bits go to the front in ascending order, with zeros after; for
            ' example, Vent_Group 5 (bits 0 and 2) gives 1, 3, 0, 0, ... The array is cleared
            ' first because it is reused for every row.
            Dim k As Integer = 1
            Dim r As Integer = 0
            Array.Clear(Vent_Selected, 0, Vent_Selected.Length)
            For a As Integer = 0 To Vent_Selected.Length - 1
                If (Vent_Group(a) = 1) Then
                    Vent_Selected(increase(r)) = k
                End If

                k += 1
            Next

            r = 0
            ' After this loop, i is Vent_Selected.Length + 1, the first column after the fans,
            ' where Vent_On goes.
            For i = 1 To Vent_Selected.Length
                dg_table(j, i, -1) = Vent_Selected(increase(r))
            Next

            dg_table(j, increase(i), -1) = m_objVentLevelData(j).Vent_On
            dg_table(j, increase(i), -1) = m_objVentLevelData(j).Vent_Off
            dg_table(j, increase(i), -1) = m_objVentLevelData(j).Vent_speed
            If (Table_Version >= 3) Then
                dg_table(j, increase(i), -1) = m_objVentLevelData(j).Vent_speed2
            End If
            ' Diff is stored in transmit form and shown through DiffToView; UpdateStructVer1
            ' reverses it with DiffToTransmit.
            dg_table(j, increase(i), -1) = DiffToView(m_objVentLevelData(j).Vent_Diff)

            ' The curtain-level object's five values per row fill the four curtain columns and the
            ' column headed Tunnel. m_objInstCurtainLevel must be set; InitializeTable assigns it
            ' only when one was passed in.
            dg_table(j, increase(i), -1) = m_objInstCurtainLevel(j, 0)
            dg_table(j, increase(i), -1) = m_objInstCurtainLevel(j, 1)
            dg_table(j, increase(i), -1) = m_objInstCurtainLevel(j, 2)
            dg_table(j, increase(i), -1) = m_objInstCurtainLevel(j, 3)
            dg_table(j, increase(i), -1) = m_objInstCurtainLevel(j, 4)
        Next

        ' Runs only after every column of every row has been written.
        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If (Table_Version >= 1) Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds each record from its grid row, the inverse of UpdateDataGridVer1, and writes the
    ''' curtain columns back into the curtain-level object. It needs 20 records already in
    ''' m_objVentLevelData, as CopyData creates when reading.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        Dim VentGroup As Short
        ' Declared outside the loop because when the fan loop ends, j holds m_intTotaFans + 1, the
        ' Vent_On column; from there increase(j) walks the rest of the row.
        Dim j As Short
        For i As Short = 0 To m_intTableTotalRows - 1
            VentGroup = 0
            m_objVentLevelData(i).Vent_Group = 0
            For j = 1 To m_intTotaFans
                ' Each fan number n adds 2^(n-1); for example, fans 1 and 3 give 1 + 4 = 5,
                ' matching the decode above. A number entered twice adds its bit twice, so 1 and 1
                ' give 2, the mask for fan 2 alone.
                If (Val(dg_table(i, j, -1)) = 0) Then
                    VentGroup = 0
                Else
                    VentGroup = 2 ^ (Val(dg_table(i, j, -1)) - 1)
                End If

                m_objVentLevelData(i).Vent_Group += VentGroup
            Next
            ' This order must match the grid columns: on, off, speed, speed2 for version 3, then
            ' diff and the five curtain values.
            m_objVentLevelData(i).Vent_On = dg_table(i, increase(j), -1)
            m_objVentLevelData(i).Vent_Off = dg_table(i, increase(j), -1)
            m_objVentLevelData(i).Vent_speed = dg_table(i, increase(j), -1)
            If (Table_Version >= 3) Then
                m_objVentLevelData(i).Vent_speed2 = dg_table(i, increase(j), -1)
            End If
            m_objVentLevelData(i).Vent_Diff = DiffToTransmit(dg_table(i, increase(j), -1))


            m_objInstCurtainLevel(i, 0) = dg_table(i, increase(j), -1)
            m_objInstCurtainLevel(i, 1) = dg_table(i, increase(j), -1)
            m_objInstCurtainLevel(i, 2) = dg_table(i, increase(j), -1)
            m_objInstCurtainLevel(i, 3) = dg_table(i, increase(j), -1)
            m_objInstCurtainLevel(i, 4) = dg_table(i, increase(j), -1)

        Next

    End Sub

    ''' <summary>
    ''' Versions 1 and 2 share one column map; version 3 and above use ValueValidationVer2, which
    ''' moves every column after the first speed one place right.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Select Case Table_Version
            Case 1, 2

                ValueValidationVer1(row_num, col_num, dg_table)
            Case Else

                ValueValidationVer2(row_num, col_num, dg_table)
        End Select
    End Sub
    ''' <summary>
    ''' Checks one edited cell. A rejected value is replaced by the last accepted one, kept in
    ''' help_array, and an accepted value is stored there.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min As Object = 0
        Dim max As Object = 0
        Dim value As Object = dg_table(row_num, col_num, -1)

        Dim Vent_Group_Copy As Byte() = New Byte(m_intTotaFans - 1) {}
        Dim temp As Byte

        Try
            ' Non-numeric input, input that fails CheckMinus, or an exception from either check
            ' restores the old value without a message.
            If Not CheckMinus(value) = True Or Not IsNumeric(value) Then
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                Exit Sub
            End If
        Catch ex As Exception
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Exit Sub
        End Try
        Select Case col_num
            ' Fan columns accept 0, meaning no fan, up to the fan count.
            Case 1 To m_intTotaFans

                min = 0
                max = m_intTotaFans

                If (CheckMinMaxValue(value, min, max) = False) Then
                    ShowMinMaxMsg(Language("Ac2_Msg0"), min, max)
                    dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                    Exit Sub
                End If
                help_array(row_num, col_num) = value
                ' After one fan cell is accepted, the whole row of fan cells is re-sorted and
                ' repeated numbers are dropped, with zeros moved to the end.
                For a As Integer = 0 To m_intTotaFans - 1
                    Vent_Group_Copy(a) = dg_table(row_num, a + 1, -1)
                Next


                ' This pass works on all the fan columns and moves nonzero fan numbers
                ' ahead of the zeros.
                For c As Integer = 0 To m_intTotaFans - 1
                    For a As Integer = 0 To m_intTotaFans - 2
                        If (Vent_Group_Copy(a) < Vent_Group_Copy(a + 1)) Then
                            temp = Vent_Group_Copy(a)
                            Vent_Group_Copy(a) = Vent_Group_Copy(a + 1)
                            Vent_Group_Copy(a + 1) = temp
                        End If
                    Next
                Next
                ' Sorts the nonzero numbers ascending without pulling zeros forward, because a
                ' swap needs the following value to be nonzero. For example, 0, 3, 1, 0 becomes 3,
                ' 1, 0, 0 after the first pass and 1, 3, 0, 0 here.
                For c As Integer = 0 To m_intTotaFans - 1
                    For a As Integer = 0 To m_intTotaFans - 2
                        If (Vent_Group_Copy(a) > Vent_Group_Copy(a + 1)) And (Vent_Group_Copy(a + 1) <> 0) Then
                            temp = Vent_Group_Copy(a)
                            Vent_Group_Copy(a) = Vent_Group_Copy(a + 1)
                            Vent_Group_Copy(a + 1) = temp
                        End If
                    Next
                Next
                ' An equal neighbor is removed by shifting the tail left one place. The last
                ' element keeps its value, so the check below clears it when it equals its
                ' neighbor; with four fans, 1, 1, 3, 0 becomes 1, 3, 0, 0.
                For a As Integer = 0 To m_intTotaFans - 2
                    If (Vent_Group_Copy(a) = Vent_Group_Copy(a + 1)) Then
                        For b As Integer = a To m_intTotaFans - 2
                            Vent_Group_Copy(b) = Vent_Group_Copy(b + 1)
                        Next
                    End If
                Next
                If (Vent_Group_Copy(m_intTotaFans - 2) = Vent_Group_Copy(m_intTotaFans - 1)) Then
                    Vent_Group_Copy(m_intTotaFans - 1) = 0
                End If

                For a As Integer = 0 To m_intTotaFans - 1
                    If (Vent_Group_Copy(a) = 0) Then
                        dg_table(row_num, a + 1, -1) = 0
                    Else
                        dg_table(row_num, a + 1, -1) = Vent_Group_Copy(a)
                    End If

                Next
                ' Fan cells have already passed their own range check, so the shared check below
                ' is skipped.
                Exit Sub

            ' On and off columns.
            Case m_intTotaFans + 1, m_intTotaFans + 2

                min = 0
                max = 25
            ' The speed column, the four curtain columns and the column headed Tunnel.
            Case m_intTotaFans + 3, m_intTotaFans + 5 To m_intTotaFans + 9

                min = 0
                max = 100

            ' The diff limit is given in displayed units, through DiffToView(20).
            Case m_intTotaFans + 4

                min = 0
                max = DiffToView(20)
        End Select

        ' A column not listed above keeps min and max at 0, so only 0 passes.
        If (CheckMinMaxValue(value, min, max) = False) Then
            ShowMinMaxMsg(Language("Ac2_Msg0"), min, max)
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Exit Sub
        End If
        help_array(row_num, col_num) = value

    End Sub

    ''' <summary>
    ''' Same steps as ValueValidationVer1, for the version 3 layout, where two speed columns come
    ''' before diff.
    ''' </summary>
    Private Sub ValueValidationVer2(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min As Object = 0
        Dim max As Object = 0
        Dim value As Object = dg_table(row_num, col_num, -1)

        Dim Vent_Group_Copy As Byte() = New Byte(m_intTotaFans - 1) {}
        Dim temp As Byte

        Try
            If Not CheckMinus(value) = True Or Not IsNumeric(value) Then
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                Exit Sub
            End If
        Catch ex As Exception
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Exit Sub
        End Try
        Select Case col_num
            Case 1 To m_intTotaFans

                min = 0
                max = m_intTotaFans

                If (CheckMinMaxValue(value, min, max) = False) Then
                    ShowMinMaxMsg(Language("Ac2_Msg0"), min, max)
                    dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                    Exit Sub
                End If
                help_array(row_num, col_num) = value
                For a As Integer = 0 To m_intTotaFans - 1
                    Vent_Group_Copy(a) = dg_table(row_num, a + 1, -1)
                Next


                For c As Integer = 0 To m_intTotaFans - 1
                    For a As Integer = 0 To m_intTotaFans - 2
                        If (Vent_Group_Copy(a) < Vent_Group_Copy(a + 1)) Then
                            temp = Vent_Group_Copy(a)
                            Vent_Group_Copy(a) = Vent_Group_Copy(a + 1)
                            Vent_Group_Copy(a + 1) = temp
                        End If
                    Next
                Next
                For c As Integer = 0 To m_intTotaFans - 1
                    For a As Integer = 0 To m_intTotaFans - 2
                        If (Vent_Group_Copy(a) > Vent_Group_Copy(a + 1)) And (Vent_Group_Copy(a + 1) <> 0) Then
                            temp = Vent_Group_Copy(a)
                            Vent_Group_Copy(a) = Vent_Group_Copy(a + 1)
                            Vent_Group_Copy(a + 1) = temp
                        End If
                    Next
                Next
                For a As Integer = 0 To m_intTotaFans - 2
                    If (Vent_Group_Copy(a) = Vent_Group_Copy(a + 1)) Then
                        For b As Integer = a To m_intTotaFans - 2
                            Vent_Group_Copy(b) = Vent_Group_Copy(b + 1)
                        Next
                    End If
                Next
                If (Vent_Group_Copy(m_intTotaFans - 2) = Vent_Group_Copy(m_intTotaFans - 1)) Then
                    Vent_Group_Copy(m_intTotaFans - 1) = 0
                End If

                For a As Integer = 0 To m_intTotaFans - 1
                    If (Vent_Group_Copy(a) = 0) Then
                        dg_table(row_num, a + 1, -1) = 0
                    Else
                        dg_table(row_num, a + 1, -1) = Vent_Group_Copy(a)
                    End If

                Next
                Exit Sub
            Case m_intTotaFans + 1, m_intTotaFans + 2

                min = 0
                max = 25
            ' Both speed columns share the 0–100 range with the curtain columns and the Tunnel
            ' column.
            Case m_intTotaFans + 3, m_intTotaFans + 4, m_intTotaFans + 6 To m_intTotaFans + 10

                min = 0
                max = 100

            ' Diff sits one column further right, after the second speed.
            Case m_intTotaFans + 5

                min = 0
                max = DiffToView(20)
        End Select

        If (CheckMinMaxValue(value, min, max) = False) Then
            ShowMinMaxMsg(Language("Ac2_Msg0"), min, max)
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Exit Sub
        End If
        help_array(row_num, col_num) = value

    End Sub


    ''' <summary>
    ''' Sends the curtain-level table first, converted from its current object values with the same
    ''' primary and offset, then sends this table through the base class. The curtain send is
    ''' skipped when no curtain-level object was found.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UInt16) As Boolean
        m_intControllerID = Primery
        If Not m_objInstCurtainLevel Is Nothing Then
            m_objInstCurtainLevel.CopyData(DataDirection.ObjectToByteArray)
            m_objInstCurtainLevel.TransmitData(Primery, offset)
        End If
        Return MyBase.TransmitData(Primery, offset)
    End Function

    ''' <summary>
    ''' Creates an empty record for the current version; any version other than 1 or 2 gets the
    ''' version 3 layout.
    ''' </summary>
    Private Function GetVentLevelDatabject() As Object

        Select Case Table_Version
            Case 1
                Return New Vent_Level_Version1
            Case 2
                Return New Vent_Level_Version2
            Case Else
                Return New Vent_Level_Version3
        End Select
    End Function
End Class
