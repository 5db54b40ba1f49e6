' Two cTable tables convert controller data to a two-column grid and back. GrowthDay holds the
' growth day and also drives the FlockNum and NewFlock objects that InitializeTable picks out of
' the related objects. Every other GrowthDay method uses those objects, so InitializeTable must
' run first. UpdateStruct can confirm a new flock through message boxes, and TransmitData then
' sends the growth day table, FlockNum and NewFlock in that order. ScaleLayout holds one type per
' channel for four channels and maps combo indexes to enum values. It sets SiloSelected whenever
' any channel holds a feed bin. Most GrowthDay work runs only when Table_Version is 1.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports SolnoLio
Imports DalnoMex
Imports System.Windows.Forms

	'***********************************************************************************************************
	' Growth day table
	'***********************************************************************************************************
Public Class GrowthDay
    Inherits cTable
    ''' <summary>
    ''' Set in InitializeTable from the related objects by runtime type name. If no such object is
    ''' passed it stays Nothing, and the grid, update and transmit methods then fail inside their
    ''' Try blocks.
    ''' </summary>
    Private m_objFlockNum As Ralsator.FlockNum
    Private m_objNewFlock As Ralsator.NewFlock
    ''' <summary>
    ''' Cleared at the start of every UpdateStructVer1 call and set only after the user confirms a
    ''' new flock; it can also be set through IsNewFlock.
    ''' </summary>
    Private m_boolNewFlock As Boolean = False
    ''' <summary>
    ''' Set only when the second confirmation is answered Yes. It makes NewFlock.t become 2 on table
    ''' version 1, or gain bit 128 on other versions.
    ''' </summary>
    Private m_boolDeleteAlarmHistory As Boolean = False
    ''' <summary>
    ''' Snapshot of the flock number taken just before the grid is filled, exposed as
    ''' PrevFlockNumber so it can be compared with the number the user enters.
    ''' </summary>
    Private m_intCurrentControllerFlockNumber As Integer
    ''' <summary>
    ''' Growth day value that UpdateVariables reports. After a controller read or a plain edit it
    ''' equals m_intGrowthDay, but for a new flock it holds the offset chosen in the combo (1, 0, -1
    ''' or -2).
    ''' </summary>
    Private m_intControllerGrowthDay As Short
    '***********************************************
    Public Sub New()
        MyBase.New()
        ' Command ID 11 identifies this table to the base class.
        Me.m_intTableCommandID = 11
        MyBase._ShowColumnsHeader = False
    End Sub
    '***********************************************
    Public Property Day() As Short
        Get
            Return CShort(Me.m_intGrowthDay)
        End Get
        Set(ByVal Value As Short)
            Me.m_intGrowthDay = Value
        End Set
    End Property
    '***********************************************
    Public Property IsNewFlock() As Boolean
        Get
            Return CBool(Me.m_boolNewFlock)
        End Get
        Set(ByVal Value As Boolean)
            Me.m_boolNewFlock = Value
        End Set
    End Property
    '***********************************************
    Public ReadOnly Property PrevFlockNumber() As Integer
        Get
            Return Me.m_intCurrentControllerFlockNumber
        End Get
    End Property
    '***********************************************
    Public ReadOnly Property NewFlock() As Boolean
        Get
            ' Any nonzero t reads as True, including values carrying the 128 bit.
            Return CBool(Me.m_objNewFlock.t)
        End Get
    End Property

    '***********************************************
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        Dim index As Integer

        ' Matching is by class name only, so any related object of another type is ignored.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For index = 0 To Me._RelatedObjects.Count - 1
            Select Case Me._RelatedObjects(index).GetType().Name
                Case "FlockNum"
                    Me.m_objFlockNum = CType(Me._RelatedObjects(index), Ralsator.FlockNum)
                Case "NewFlock"
                    Me.m_objNewFlock = CType(Me._RelatedObjects(index), Ralsator.NewFlock)
            End Select
        Next
    End Sub

    '***********************************************
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Only version 1 has a layout; other versions leave both the structure and the buffer
        ' untouched.
        If MyBase.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    '***********************************************
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Try
            ' The three-byte buffer (indices 0 to 2) is created once and reused, and the growth
            ' day is converted at position 1.
            If MyBase.conv_buf Is Nothing Then
                MyBase.conv_buf = New Byte(2) {}
            End If

            Utilities.ElementConverter(MyBase.conv_buf, Me.m_intGrowthDay, data_direction, 1)
            ' After a read, the reported controller growth day mirrors the stored day until the
            ' user edits it.
            If (data_direction = DataDirection.FromControllerToStruct) Then
                Me.m_intControllerGrowthDay = Me.m_intGrowthDay
            End If
        Catch ex As Exception
            Call Utilities.WriteErrorToFile("GrowthDay & Flock", "CopyData", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString(), 0, False, "", False)
        End Try
    End Sub
    '***********************************************
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If MyBase.Table_Version = 1 Then
            ' Versions other than 1 report success without preparing any cells.
            PrepareGridForDisplay = DisplayDataGridVer1(dg_display)
        Else
            PrepareGridForDisplay = True
        End If
    End Function

    '***********************************************
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        Try
            ' Row 0 holds the growth day, row 1 the flock number and row 2 the new-flock combo,
            ' with column 0 as read-only labels.
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(0).ReadOnly = True
            dg_display.CellFormat(0, 1) = "{0:0}"
            dg_display.CellFormat(1, 1) = "{0:0}"
            dg_display.CellPresentation(2, 1) = New DataGridViewComboBoxCell()
            ' A version 1 NewFlock table gets two combo entries and other versions get five
            ' (PP_Flock_Combo0 to 4). UpdateStructVer1 reads the selected index, where 0 means the
            ' same flock.
            If Me.m_objNewFlock.TableVersion = 1 Then
                dg_display.ComboCellList(2, 1) = MyBase.Language("PP_CONTROL_MODE14")
                dg_display.ComboCellList(2, 1) = MyBase.Language("PP_CONTROL_MODE15")
            Else
                Dim index As Integer
                For index = 0 To 4
                    dg_display.ComboCellList(2, 1) = MyBase.Language("PP_Flock_Combo" & index)
                Next
            End If
            DisplayDataGridVer1 = True
        Catch ex As Exception
            Call Utilities.WriteErrorToFile("GrowthDay & Flock", "PrepareGridForDisplay", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString(), 0, False, "", False)
            DisplayDataGridVer1 = False
        End Try
    End Function

    '***********************************************
    Public Overrides Sub SetRowsAndColsNum()
        If MyBase.Table_Version = 1 Then
            ' Three rows by two columns, matching the three rows laid out in DisplayDataGridVer1.
            Me.m_intTableTotalColumns = 2
            Me.m_intTableTotalRows = 3
        End If
    End Sub

    '***********************************************
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If MyBase.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub
    '***********************************************
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Try
            ' Taken before the edit so that PrevFlockNumber still holds the value the controller
            ' reported.
            Me.m_intCurrentControllerFlockNumber = Me.m_objFlockNum.FlockNumber
            Dim i_Index As Object
            ' Labels PP_Day_Group1 to PP_Day_Group3 go into rows 0 to 2 of column 0.
            For i_Index = 1 To Me.m_intTableTotalRows
                dg_table.AddData(MyBase.Language("PP_Day_Group" & Trim(Str(i_Index))), i_Index - 1, 0)
            Next

            dg_table.AddData(Me.m_intGrowthDay, 0, 1)
            dg_table.AddData(Me.m_objFlockNum.FlockNumber, 1, 1)
            ' Row 2 always starts on the first combo entry, so an unedited grid gives index 0 and
            ' no new flock.
            If Me.m_objNewFlock.TableVersion = 1 Then
                dg_table.AddData(MyBase.Language("PP_CONTROL_MODE14"), 2, 1)
            Else
                dg_table.AddData(MyBase.Language("PP_Flock_Combo0"), 2, 1) 'same flock
            End If
            ' help_array is what ValueValidationVer1 and the declined branch of UpdateStructVer1
            ' write back into cells.
            MyBase.UpdateHelpArray(dg_table)
        Catch ex As Exception
            Call Utilities.WriteErrorToFile("GrowthDay & Flock", "ConvertDataFromStructureToDataTable", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString(), 0, False, "", False)
        End Try
    End Sub
    '***********************************************
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If MyBase.Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display, AbortTransmit)
        End If
    End Sub
    '***********************************************
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay, ByRef AbortTransmit As Boolean)
        Try
            ' When the day and flock number are unchanged and the combo is at index 0, nothing is
            ' sent, and the cell colours are reset.
            If Not DidGridChanged(dg_table, dg_display) Then 'nothing chnaged(because of validation)
                TurnGridCellsForeColorToBlack(dg_table, dg_display)
                AbortTransmit = True
                Exit Sub
            End If

            ' Cleared on every call so that an earlier confirmation is never carried into this
            ' edit.
            Me.m_boolNewFlock = False
            Me.m_boolDeleteAlarmHistory = False

            ' A nonzero combo index means a new flock. The first Yes confirms it and the second
            ' Yes also marks the alarm history for deletion.
            If dg_display(2, 1) <> 0 Then ' new flock selected
                If MessageBox.Show(MyBase.Language("PP_History_Setup_Msg0") & vbCrLf & MyBase.Language("PP_History_Setup_Msg1"), _
                 My.Application.Info.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = _
                 Windows.Forms.DialogResult.Yes Then
                    Me.m_boolNewFlock = True
                    If MessageBox.Show(MyBase.Language("COMMON_Question8"), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = _
                        Windows.Forms.DialogResult.Yes Then
                        Me.m_boolDeleteAlarmHistory = True
                    End If

                Else ' Flock changed but user chose not to start or does not know
                    ' If the user declines, all three cells are restored (row 2 from help_array,
                    ' day and flock number from stored values) and transmission is aborted.
                    dg_table(2, 1, -1) = Me.help_array(2, 1)
                    dg_table(0, 1, -1) = Me.m_intGrowthDay
                    dg_table(1, 1, -1) = Me.m_objFlockNum.FlockNumber
                    TurnGridCellsForeColorToBlack(dg_table, dg_display)
                    AbortTransmit = True
                    Exit Sub
                End If
                ' The flock number comes from the grid and t from the combo index. The growth day
                ' cell is reset, because a new flock takes its day from the combo rather than the
                ' edited cell.
                m_objFlockNum.FlockNumber = dg_table(1, 1, -1)
                Me.m_objNewFlock.t = dg_display(2, 1)
                dg_table(0, 1, -1) = Me.m_intGrowthDay
                ' On version 1, t becomes 2. On other versions bit 128 is added while the combo
                ' index stays in the low bits, so index 3 becomes 131.
                If Me.m_boolDeleteAlarmHistory Then
                    If Me.m_objNewFlock.TableVersion = 1 Then
                        Me.m_objNewFlock.t = 2
                    Else
                        Me.m_objNewFlock.t = Me.m_objNewFlock.t Or 128
                    End If
                End If
                ' The combo index sets the controller day: 1→1, 2→0, 3→-1, 4→-2. Any other nonzero
                ' index, such as 5, also gives 1. m_intGrowthDay itself is left unchanged.
                Select Case dg_display(2, 1)
                    Case 1 ' -1DayNewFlock
                        Me.m_intControllerGrowthDay = 1
                    Case 2 ' 0DayNewFlock
                        Me.m_intControllerGrowthDay = 0
                    Case 3 ' 1DayNewFlock
                        Me.m_intControllerGrowthDay = -1
                    Case 4 ' 2DayNewFlock
                        Me.m_intControllerGrowthDay = -2
                    Case Else
                        Me.m_intControllerGrowthDay = 1
                End Select
            Else
                ' With no new flock, the edited day and flock number are copied as they are, and
                ' the controller day follows the stored day.
                Me.m_objFlockNum.FlockNumber = dg_table(1, 1, -1)
                Me.m_intGrowthDay = dg_table(0, 1, -1)
                Me.m_intControllerGrowthDay = Me.m_intGrowthDay
            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown, so AbortTransmit keeps the value the caller
            ' passed in.
            Call Utilities.WriteErrorToFile("GrowthDay & Flock", "UpdateStruct", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString(), 0, False, "", False)
        End Try

    End Sub

    '***********************************************
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If MyBase.Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub
    '***********************************************
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim max_value As Object = 0
        Dim min_value As Object = 0
        ' Read before the Try block, so this value is the raw text the user entered.
        Dim curr_value As Object = dg_table(row_num, col_num)

        Try
            ' Row 2 is a combo and is not range-checked.
            If row_num = 2 Then
                Exit Sub
            End If
            ' An empty cell, a decimal point, a value failing CheckMinus or a non-numeric value
            ' each put back the last accepted value from help_array.
            If dg_table(row_num, col_num).ToString() = "" Then
                dg_table(row_num, col_num) = Me.help_array(row_num, col_num)
                Exit Sub
            End If

            If InStr(1, CType(curr_value, String), ".") <> 0 Then
                dg_table(row_num, col_num) = Me.help_array(row_num, col_num)
                Exit Sub
            End If

            If Not (Utilities.CheckMinus(curr_value)) Or Not IsNumeric(curr_value) Then
                dg_table(row_num, col_num) = Me.help_array(row_num, col_num)
                Exit Sub
            End If

            Select Case row_num
                Case 0
                    ' The lower bound of -2 matches the most negative new-flock day offset. An
                    ' out-of-range value shows the bounds and restores the old value.
                    max_value = 999
                    min_value = -2
                    If (Utilities.CheckMinMaxValue(curr_value, min_value, max_value)) Then
                        dg_table(row_num, col_num) = curr_value
                        Me.help_array(row_num, col_num) = curr_value
                    Else
                        Utilities.ShowMinMaxMsg(MyBase.Language("PB_Message5"), min_value, max_value)
                        dg_table(row_num, col_num) = Me.help_array(row_num, col_num)
                        Exit Sub
                    End If

                Case 1
                    ' A valid flock number (0 to 999999) is only recorded in help_array, and the
                    ' cell keeps what the user typed.
                    max_value = 999999
                    min_value = 0
                    If (Utilities.CheckMinMaxValue(curr_value, min_value, max_value)) Then
                        Me.help_array(row_num, col_num) = curr_value
                    Else
                        Utilities.ShowMinMaxMsg(MyBase.Language("PB_Message5"), min_value, max_value)
                        dg_table(row_num, col_num) = Me.help_array(row_num, col_num)
                        Exit Sub
                    End If

            End Select
        Catch ex As Exception
            Call Utilities.WriteErrorToFile("GrowthDay & Flock", "ValueValidation", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString(), 0, False, "", False)
        End Try
    End Sub

    '***********************************************
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean
        Try

            ' Both related objects are packed into their buffers before anything is sent. Each
            ' transmit failure throws a labelled exception that is logged below, and the function
            ' then returns False.
            Me.m_objNewFlock.CopyData(DataDirection.FromStructToController)
            Me.m_objFlockNum.CopyData(DataDirection.FromStructToController)
            TransmitData = MyBase.TransmitData(Primery, offset)
            If Not TransmitData Then
                Throw New Exception("Transmitting growth day failed")
            End If
            TransmitData = TransmitData And (TransmitData = Me.m_objFlockNum.TransmitData(Primery, offset))
            If Not TransmitData Then
                Throw New Exception("Transmitting Flock Number failed")
            End If
            TransmitData = TransmitData And Me.m_objNewFlock.TransmitData(Primery, offset)
            If Not TransmitData Then
                Throw New Exception("Transmitting New Flock failed")
            End If

        Catch ex As Exception
            Call Utilities.WriteErrorToFile("GrowthDay & Flock", "TransmitData", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString(), 0, False, "", False)
            Return TransmitData
        End Try
    End Function

    '***********************************************
    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        ' Reports the controller growth day, which for a new flock is the combo-derived offset
        ' rather than m_intGrowthDay.
        VariablesList.Add(Me.m_intControllerGrowthDay)
    End Sub
    '***********************************************
    Private Function DidGridChanged(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay) As Boolean
        ' VB Or evaluates every operand. The grid counts as changed if the day differs, the flock
        ' number differs, or any new-flock entry is selected.
        DidGridChanged = Me.m_intGrowthDay <> dg_table(0, 1, -1) Or _
                Me.m_objFlockNum.FlockNumber <> dg_table(1, 1, -1) Or dg_display(2, 1) > 0
    End Function
    '***********************************************
    Private Sub TurnGridCellsForeColorToBlack(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' Resets column 1 of all three rows, which the grid may have coloured while the values
        ' were being edited.
        dg_display.TheDataGrid.Rows(0).Cells(1).Style.ForeColor = Color.Black
        dg_display.TheDataGrid.Rows(1).Cells(1).Style.ForeColor = Color.Black
        dg_display.TheDataGrid.Rows(2).Cells(1).Style.ForeColor = Color.Black
    End Sub
End Class
	'***********************************************************************************************************
	' Scale layout
	'***********************************************************************************************************
Public Class ScaleLayout
    Inherits cTable

    ''' <summary>
    ''' One type per channel for channels 0 to 3. Every entry starts as NONE (0).
    ''' </summary>
    Private m_scalesType(3) As modConsts.Installed_Scales_Pigs
    Private m_boolSiloSelected As Boolean = False
    ''' <summary>
    ''' Maps combo index to type: 0 is NONE and 1 to 4 are FEED_BIN_1 to FEED_BIN_4. This order must
    ''' match the combo entries built in PrepareGridForDisplay.
    ''' </summary>
    Private m_listScaleLayount As New List(Of modConsts.Installed_Scales_Pigs)
    '***********************************************
    Public Sub New()
        MyBase.New()
        ' Command ID 56 identifies this table to the base class.
        Me.m_intTableCommandID = 56
        m_listScaleLayount.Add(modConsts.Installed_Scales_Pigs.NONE)
        m_listScaleLayount.Add(modConsts.Installed_Scales_Pigs.FEED_BIN_1)
        m_listScaleLayount.Add(modConsts.Installed_Scales_Pigs.FEED_BIN_2)
        m_listScaleLayount.Add(modConsts.Installed_Scales_Pigs.FEED_BIN_3)
        m_listScaleLayount.Add(modConsts.Installed_Scales_Pigs.FEED_BIN_4)

    End Sub

    Default Public ReadOnly Property Scale(ByVal i As Integer) As modConsts.Installed_Scales_Pigs
        Get
            ' An index past the last channel returns NONE instead of throwing.
            Scale = If(i > Me.m_scalesType.Length - 1, modConsts.Installed_Scales_Pigs.NONE, Me.m_scalesType(i))
        End Get
    End Property

    Public ReadOnly Property SiloSelected() As Boolean
        Get
            Return Me.m_boolSiloSelected
        End Get
    End Property

    '***********************************************
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
    '***********************************************
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim i As Integer
        Dim TempStuct As Byte = 0
        Try

            ' Cleared first, so it reflects only the channels converted in this pass.
            Me.m_boolSiloSelected = False
            For i = 0 To Me.m_scalesType.Length - 1
                ' When sending, each channel type is loaded into TempStuct; when reading,
                ' ElementConverter fills it. Channel i uses buffer position i+1, so channel 3 uses
                ' position 4.
                If data_direction = DataDirection.FromStructToController Then
                    TempStuct = Me.m_scalesType(i)
                End If
                Utilities.ElementConverter(MyBase.conv_buf, TempStuct, data_direction, i + 1)
                Me.m_scalesType(i) = TempStuct
                ' Every FEED_BIN value is above 2, so any channel holding a feed bin sets
                ' SiloSelected. It is cleared before the channels are checked.
                If Me.m_scalesType(i) > 2 Then
                    Me.m_boolSiloSelected = True
                End If

            Next

        Catch ex As Exception
            Call Utilities.WriteErrorToFile("SacleLayout", "CopyData", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString(), 0, False, "", False)
            ' Unlike the GrowthDay methods, this rethrows after logging so the caller sees the
            ' failure.
            Throw New Exception("In SacleLayout,CopyData" & vbCrLf & ex.ToString())
        End Try
    End Sub
    '***********************************************
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Try
            ' Each row's combo gets NONE first and then the four feed bins, giving indexes 0 to 4
            ' in the same order as m_listScaleLayount.
            dg_display.TheDataGrid.Columns(0).HeaderText = MyBase.Language("PP_Channel")
            dg_display.TheDataGrid.Columns(1).HeaderText = MyBase.Language("PP_Type")
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(0).ReadOnly = True
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
            dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell()
            For i As Integer = 0 To Me.m_intTableTotalRows - 1
                dg_display.ComboCellList(i, 1) = MyBase.Language("PP_ScaleLayoutCombo_" & modConsts.Installed_Scales_Pigs.NONE.ToString())
                ' The loop runs over enum values 3 to 6, and each name selects a
                ' PP_ScaleLayoutCombo_ language key.
                For j As modConsts.Installed_Scales_Pigs = modConsts.Installed_Scales_Pigs.FEED_BIN_1 To modConsts.Installed_Scales_Pigs.FEED_BIN_4
                    dg_display.ComboCellList(i, 1) = MyBase.Language("PP_ScaleLayoutCombo_" & j.ToString())
                Next
            Next

            PrepareGridForDisplay = True
        Catch ex As Exception
            Call Utilities.WriteErrorToFile("SacleLayout", "PrepareGridForDisplay", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString(), 0, False, "", False)
            PrepareGridForDisplay = False
        End Try
    End Function
    '***********************************************
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2
        ' One grid row per channel, which gives four rows.
        Me.m_intTableTotalRows = Me.m_scalesType.Length
    End Sub

    '***********************************************
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim i As Integer
        Try
            For i = 0 To Me.m_intTableTotalRows - 1
                ' Column 0 shows the 1-based channel number, and column 1 shows the language text
                ' keyed by the enum name, such as PP_ScaleLayoutCombo_FEED_BIN_2.
                dg_table(i, 0) = i + 1
                dg_table(i, 1) = MyBase.Language("PP_ScaleLayoutCombo_" & Me.m_scalesType(i).ToString())
            Next
        Catch ex As Exception
            Call Utilities.WriteErrorToFile("SacleLayout", "ConvertDataFromStructureToDataTable", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString(), 0, False, "", False)
        End Try
    End Sub
    '***********************************************
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        With Me
            .m_boolSiloSelected = False
            For i As Integer = 0 To Me.m_intTableTotalRows - 1
                ' The selected combo index is mapped through the list, so index 2 gives FEED_BIN_2
                ' (4). Because 4 is above 2, SiloSelected is set.
                .m_scalesType(i) = .m_listScaleLayount(dg_display(i, 1))
                If .m_scalesType(i) > 2 Then
                    .m_boolSiloSelected = True
                End If
            Next
        End With
    End Sub
    '***********************************************
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub
    '***********************************************
    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        ' Reports whether any channel holds a feed bin.
        VariablesList.Add(Me.m_boolSiloSelected)
    End Sub
End Class
