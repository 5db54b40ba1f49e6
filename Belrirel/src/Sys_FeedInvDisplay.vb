' Combines feed inventory data owned by other table objects into a grid of two or three rows, for
' Table_Version 6. InitializeTable finds those objects among the related objects, and TransmitData
' and CopyData simply forward to Sys_FeedInv and FeedCon. Shown values come from MainScreen and
' Sys_FeedInv, while edits are written into FeedCon and Sys_FeedInv. The third row, the active
' feed bin, appears only when feed_bin_define finds no scale layout entry equal to 3 or 4.
Imports DalnoMex

Public Class Sys_FeedInvDisplay
    Inherits SolnoLio.cTable

    Dim m_objSys_FeedInv As Sys_FeedInv
    Dim m_objFeedCon As FeedCon
    Dim m_objFeedInventory As FeedInventory
    Dim m_objMainScreen As MainScreen
    Dim m_objScaleLayout As ScaleLayout

    Sub New()
        MyBase.New()
        m_intTableCommandID = 112
        Me._ShowColumnsHeader = False

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i = 0 To Me._RelatedObjects.Count - 1
            ' Objects are matched by runtime type name, and unmatched types are ignored. A later
            ' object of the same type replaces an earlier one. Fields left unmatched stay Nothing,
            ' and the members below use them without checks.
            Select Case _RelatedObjects.Item(i).GetType().Name
                Case "MainScreen"
                    Me.m_objMainScreen = _RelatedObjects.Item(i)
                Case "Sys_FeedInv"
                    Me.m_objSys_FeedInv = _RelatedObjects.Item(i)
                Case "FeedCon"
                    Me.m_objFeedCon = _RelatedObjects.Item(i)
                Case "FeedInventory"
                    Me.m_objFeedInventory = _RelatedObjects.Item(i)
                Case "ScaleLayout"
                    Me.m_objScaleLayout = _RelatedObjects.Item(i)
            End Select
        Next
    End Sub 'InitializeTable

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        ' Sys_FeedInv is sent first. If it fails, FeedCon is not sent; otherwise the result is
        ' FeedCon's.
        If Me.m_objSys_FeedInv.TransmitData(Primery, Secondery, offset) = False Then
            Return False
        End If
        Return Me.m_objFeedCon.TransmitData(Primery, Secondery, offset)
    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' There is no version check here: both owned tables copy, in this order, for any version.
        Me.m_objSys_FeedInv.CopyData(data_direction)
        Me.m_objFeedCon.CopyData(data_direction)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 6 Then
            Return Me.DisplayDataGridVer6(dg_display)
        End If
    End Function

#Region "Table_Version = 6"
    Private Function DisplayDataGridVer6(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        dg_display.CellFormat(0, 1) = "{0:0}"
        dg_display.CellFormat(1, 1) = "{0:0}"
        dg_display.CellPresentation(2, 1) = New DataGridViewComboBoxCell
        dg_display.ComboCellList(2, 1) = Language("PPE_Set_Feed_Combo0")
        dg_display.ComboCellList(2, 1) = Language("PPE_Set_Feed_Combo1")
        dg_display.ComboCellList(2, 1) = Language("PPE_Set_Feed_Combo2")

        Return True
    End Function 'DisplayDataGridVer6

#End Region

    Public Overrides Sub SetRowsAndColsNum()
        If Me.Table_Version = 6 Then
            Me.m_intTableTotalColumns = 2
            ' Example: layout entries 1, 3, 0, 0 make feed_bin_define True, so only the two weight
            ' rows are shown.
            If feed_bin_define() = False Then
                Me.m_intTableTotalRows = 3
            Else
                Me.m_intTableTotalRows = 2
            End If
        End If
    End Sub 'SetRowsAndColsNum

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 6 Then
            UpdateDataGridVer6(dg_table)
        End If
    End Sub

#Region "Table_Version = 6"
    Private Sub UpdateDataGridVer6(ByRef dg_table As DalnoMex.datagridTable)
        For i = 0 To m_intTableTotalRows - 1
            ' Row labels use keys from PPE_Set_Point75 upward, one per row.
            dg_table.Item(i, 0) = Language(("PPE_Set_Point" & (i + 75)))
        Next

        If feed_bin_define() = False Then
            dg_table.Item(2, 1) = Language("PPE_Set_Feed_Combo" & m_objSys_FeedInv.ActiveFeedBin)
        End If
        ' Weights are converted to view units and formatted with no decimals, so 12.6 shows as 13.
        dg_table.Item(0, 1) = String.Format("{0:0}", Me.WeightToViewNoFormat(Me.m_objMainScreen.FeevInventory(1)))
        dg_table.Item(1, 1) = String.Format("{0:0}", Me.WeightToViewNoFormat(Me.m_objMainScreen.FeevInventory(2)))

        UpdateHelpArray(dg_table)

    End Sub 'UpdateDataGridVer6

#End Region

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 6 Then
            Me.UpdateStructVer6(dg_table, dg_display)
        End If
    End Sub

#Region "Table_Version = 6"

    Private Sub UpdateStructVer6(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        If feed_bin_define() = False Then
            ' Row 2 holds the active bin choice, and its display value is narrowed to Byte.
            m_objSys_FeedInv.ActiveFeedBin = CByte(dg_display(2, 1))
        End If
        ' Edited weights go to FeedCon entries 1 and 2 after WeightToTransmit converts them back,
        ' while the shown values were read from MainScreen.
        m_objFeedCon(1) = Me.WeightToTransmit(CSng(dg_display(0, 1)))
        m_objFeedCon(2) = Me.WeightToTransmit(CSng(dg_display(1, 1)))

    End Sub 'UpdateStructVer6

#End Region

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 6 Then
            ValueValidationVer6(row_num, col_num, dg_table)
        End If
    End Sub

#Region "Table_Version = 6"
    Private Sub ValueValidationVer6(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim min As Object = 0
        Dim max As Object = 0
        Dim value As Object = dg_table.Item(row_num, col_num)
        ' An empty entry restores the last accepted value from help_array.
        If (value.ToString = "") Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If
        Select Case row_num
            Case 0, 1
                ' Or evaluates both sides, so CheckMinus runs even on non-numeric text. Input that
                ' fails either check is reverted without a message.
                If (CheckMinus(value) = False Or IsNumeric(value) = False) Then
                    dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                    Return
                End If
                min = 0
                If weight_unit = DalnoMex.WeightUnits.Kg Then
                    ' The upper limit depends on weight_unit: 999999 for Kg and 220258 otherwise,
                    ' with 0 as the minimum.
                    max = 999999
                Else
                    max = 220258
                End If
            Case 2
                ' The bin combo returns without a range check and without updating help_array.
                Return
        End Select

        If CheckMinMaxValue(value, min, max) = False Then
            ShowMinMaxMsg(Language("PPE_Message3"), min, max)
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)

        Else
            ' An accepted value becomes the restore point for later invalid entries.
            help_array(row_num, col_num) = value
        End If
    End Sub
#End Region

    Private Function feed_bin_define() As Boolean
        Dim flag As Boolean = False
        For i = 0 To 3
            ' Any of entries 0 to 3 equal to 3 or 4 sets the flag, and the loop never clears it.
            If m_objScaleLayout(i) = 3 Or m_objScaleLayout(i) = 4 Then
                flag = True
            End If
        Next
        Return flag
    End Function


End Class
