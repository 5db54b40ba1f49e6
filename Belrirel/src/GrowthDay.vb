' Shows and edits a three-row table of growth day, flock number and a new-flock choice for one
' controller, and sends the edits back. InitializeTable picks the FlockNum and NewFlock companions
' out of the related objects, and later steps read and write through them. On reading, CopyData
' runs first, then ConvertDataFromStructureToDataTable fills the grid and snapshots it in
' help_array. On editing, ValueValidation checks each cell, UpdateStruct turns the grid into field
' values or aborts, and TransmitData sends this table, FlockNum and NewFlock in that order. The
' overrides that dispatch on Table_Version act only for version 1.
Imports DalnoMex
Imports SolnoLio

Public Class GrowthDay

    Inherits cTable

    Private m_objFlockNum As FlockNum
    Private m_objNewFlock As NewFlock
    ''' <summary>
    ''' Set by MainFormSendBtn; validation enables it when a cell really changes and disables it on
    ''' a rejected value.
    ''' </summary>
    Private m_objMainFormSendButton As Button
    ''' <summary>
    ''' Both flags are cleared at the start of each UpdateStructVer1 run and set only after the user
    ''' confirms the dialogs.
    ''' </summary>
    Private m_boolNewFlock As Boolean = False
    Private m_boolDeleteAlarmHistory As Boolean = False
    ''' <summary>
    ''' Value reported by UpdateVariables: the growth day itself, or a code from 1 to -2 when a
    ''' new-flock option is chosen.
    ''' </summary>
    Private m_intControllerGrowthDay As Int16

    Public Sub New()
        Me.m_intTableCommandID = 13
        Me._ShowColumnsHeader = False
        MyBase.enable_send_to = True
    End Sub

    Public Property Day() As Int16
        Get
            Return Me.m_intGrowthDay
        End Get
        Set(ByVal value As Int16)
            Me.m_intGrowthDay = value
        End Set
    End Property

    ''' <summary>
    ''' Matches related objects by runtime type name, so a later duplicate of the same type replaces
    ''' an earlier one. Both companions must be supplied, because the other methods use them without
    ''' a null check.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Dim i As Integer
        For i = 0 To Me._RelatedObjects.Count - 1
            Select Case (Me._RelatedObjects(i).GetType.Name)
                Case "FlockNum"
                    Me.m_objFlockNum = Me._RelatedObjects(i)
                Case "NewFlock"
                    Me.m_objNewFlock = Me._RelatedObjects(i)
            End Select
        Next
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If (Me.Table_Version = 1) Then Me.CopyDataVer1(data_direction)
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)

        Try
            ' The buffer is allocated only once with upper bound 2 and then reused on later calls.
            If (conv_buf Is Nothing) Then
                ReDim conv_buf(2)
            End If

            Dim buf_count As Integer = 1
            Utilities.ElementConverter(conv_buf, Me.m_intGrowthDay, data_direction, buf_count, IsBigEndian)

            ' When sending, FlockNum is read first so that its buffer holds controller data before
            ' CopyData converts it.
            If (data_direction = DataDirection.FromGuiToController) Then
                'function will read the global reset even though the value is not important
                m_objFlockNum.ReadData(CByte(Me.m_intControllerID), 0, 0)
                m_objFlockNum.CopyData(DalnoMex.DataDirection.FromGuiToController)
            Else
                ' When reading, the controller value mirrors the growth day, so UpdateVariables
                ' reports it unchanged unless a new-flock option later overrides it.
                Me.m_intControllerGrowthDay = m_intGrowthDay
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "GrowthDayAndFlock::CopyDataVer1")
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If (Me.Table_Version = 1) Then
            Return Me.DisplayDataGridVer1(dg_display)
        ElseIf (Me.Table_Version = 2) Then
        End If
    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Try
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(0).ReadOnly = True

            dg_display.CellFormat(0, 1) = "{0:0}"
            dg_display.CellFormat(1, 1) = "{0:0}"
            ' Row 2 holds the new-flock choice. Its value cell is a combo filled with the texts
            ' for keys PPE_New_Flock0 to PPE_New_Flock4.
            dg_display.CellPresentation(2, 1) = New DataGridViewComboBoxCell


            For i As Integer = 0 To 4
                dg_display.ComboCellList(2, 1) = Me.Language("PPE_New_Flock" & i)
            Next

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GrowthDayAndFlock::DisplayDataGridVer1")
        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If (Me.Table_Version = 1) Then
            ' Column 0 holds the labels and column 1 the values. Rows are growth day, flock number
            ' and new-flock choice.
            Me.m_intTableTotalColumns = 2
            Me.m_intTableTotalRows = 3
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If (Me.Table_Version = 1) Then
            Me.UpdateDataGridVer1(dg_table)
        ElseIf (Me.Table_Version = 2) Then
        End If
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Try
            'update flock num
            Me.m_objFlockNum.ReadData(CByte(Me.m_intControllerID), Me.curr_secondery, 0)
            Me.m_objFlockNum.CopyData(DalnoMex.DataDirection.FromControllerToGui)

            For i As Integer = 1 To Me.m_intTableTotalRows Step 1
                ' Str puts a leading space before positive numbers, so Trim is needed to build
                ' keys such as PPE_Growth_Day1.
                dg_table.AddData(Me.Language("PPE_Growth_Day" & Trim(Str(i - 1))), i - 1, 0)
            Next

            dg_table.AddData(Me.m_intGrowthDay, 0, 1)
            dg_table.AddData(Me.m_objFlockNum.FlockNumber, 1, 1)
            ' The choice row always starts at option 0, so DidGridChanged sees no new-flock
            ' request until the user picks another option.
            dg_table.AddData(Me.Language("PPE_New_Flock0"), 2, 1)

            ' Snapshots the shown values; validation and the rollback in UpdateStructVer1 restore
            ' cells from this snapshot.
            Me.UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdInventory::UpdateDataGridVer1")
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If (Me.Table_Version = 1) Then
            Me.UpdateStructVer1(dg_table, dg_display, AbortTransmit)
        ElseIf (Me.Table_Version = 2) Then
        End If
    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay, ByRef AbortTransmit As Boolean)
        Try
            ' With nothing edited, colours are reset and AbortTransmit tells the caller to skip
            ' sending.
            If Not (Me.DidGridChanged(dg_table, dg_display)) Then
                Me.TurnGridCellsForeColorToBlack(dg_table, dg_display)
                AbortTransmit = True
                Exit Sub
            End If

            m_boolNewFlock = False
            m_boolDeleteAlarmHistory = False

            ' A nonzero combo index means a new flock was requested, which needs confirmation
            ' before anything is sent.
            If (dg_display.Item(2, 1) <> 0) Then
                Dim dRes As DialogResult = MessageBox.Show(CStr(Me.Language("PPE_Message6")), m_strTableCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If (dRes = Windows.Forms.DialogResult.Yes) Then
                    m_boolNewFlock = True

                    If (MessageBox.Show(CStr(Me.Language("PPE_New_Flock6")), m_strTableCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes) Then
                        m_boolDeleteAlarmHistory = True
                    End If
                Else
                    ' On refusal, every value cell is restored (the choice from the snapshot, the
                    ' others from stored fields) and transmission is aborted.
                    dg_table.Item(2, 1, -1) = Me.help_array(2, 1)
                    dg_table.Item(0, 1, -1) = CShort(m_intGrowthDay)
                    dg_table.Item(1, 1, -1) = CInt(Me.m_objFlockNum.FlockNumber)
                    Me.TurnGridCellsForeColorToBlack(dg_table, dg_display)
                    AbortTransmit = True
                    Exit Sub
                End If

                m_objFlockNum.FlockNumber = dg_table.Item(1, 1, -1)
                m_objNewFlock.l = dg_display.Item(2, 1)
                ' In the new-flock path the grid growth day is discarded, and the stored day is
                ' shown again.
                dg_table.Item(0, 1, -1) = m_intGrowthDay

                If (m_boolDeleteAlarmHistory = True) Then
                    ' Deleting the alarm history is passed on by setting bit &H80 on top of the
                    ' chosen option index.
                    m_objNewFlock.l = m_objNewFlock.l Or &H80
                End If

                ' Maps the option index to the controller code. For example, index 3 gives -1 and
                ' index 4 gives -2, both inside the -2 lower limit allowed for row 0.
                Dim value As Object = dg_display.Item(2, 1)
                If (value = 1) Then
                    Me.m_intControllerGrowthDay = 1
                ElseIf (value = 2) Then
                    Me.m_intControllerGrowthDay = 0
                ElseIf (value = 3) Then
                    Me.m_intControllerGrowthDay = -1
                ElseIf (value = 4) Then
                    Me.m_intControllerGrowthDay = -2
                Else
                    Me.m_intControllerGrowthDay = 1  'this case won't happen
                End If
            Else
                ' A plain edit with no new flock takes both numbers from the grid, and the
                ' controller value follows the growth day.
                m_objFlockNum.FlockNumber = dg_table.Item(1, 1, -1)
                Me.m_intGrowthDay = dg_table.Item(0, 1, -1)
                Me.m_intControllerGrowthDay = Me.m_intGrowthDay
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdInventory::UpdateStructVer1")
        End Try
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If (Me.Table_Version = 1) Then
            Me.ValueValidationVer1(row_num, col_num, dg_table)
        ElseIf (Me.Table_Version = 2) Then
        End If
    End Sub
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim low_limit As Object = 0
        Dim upper_limit As Object = 0
        Dim val As Object = dg_table.Item(row_num, col_num, -1)

        Try
            ' Row 2 is the combo and needs no range check.
            If (row_num = 2) Then
                Exit Sub
            End If

            ' Any value with a decimal point, such as "12.5", is rejected by restoring the
            ' snapshot value.
            If (InStr(1, CStr(val), ".") <> 0) Then
                dg_table.Item(row_num, col_num, -1) = Me.help_array(row_num, col_num)
                Exit Sub
            End If

            Select Case (row_num)
                Case 0
                    ' Growth day accepts -2 to 999. For example, 1000 fails, shows the range
                    ' message and is restored from help_array.
                    upper_limit = 999
                    low_limit = -2
                    If (Utilities.CheckMinMaxValue(val, low_limit, upper_limit) = True) Then
                        dg_table.Item(row_num, col_num, -1) = val

                        ' The send button is enabled only when the accepted value differs from the
                        ' snapshot, and the snapshot then takes the new value.
                        If (Me.help_array(row_num, col_num) <> val) AndAlso Me.m_objMainFormSendButton IsNot Nothing Then
                            Me.m_objMainFormSendButton.Enabled = True
                        End If
                        Me.help_array(row_num, col_num) = val
                    Else
                        Me.m_objMainFormSendButton.Enabled = False
                        Utilities.ShowMinMaxMsg(CStr(Me.Language("PPE_Message3")), low_limit, upper_limit)
                        dg_table.Item(row_num, col_num, -1) = Me.help_array(row_num, col_num)
                        Exit Sub
                    End If

                Case 1
                    ' Flock number accepts 0 to 999999. The snapshot is updated, but the cell is
                    ' not rewritten on success.
                    upper_limit = 999999
                    low_limit = 0
                    If (Utilities.CheckMinMaxValue(val, low_limit, upper_limit) = True) Then
                        If (Me.help_array(row_num, col_num) <> val) AndAlso Me.m_objMainFormSendButton IsNot Nothing Then
                            Me.m_objMainFormSendButton.Enabled = True
                        End If
                        Me.help_array(row_num, col_num) = val
                    Else
                        Me.m_objMainFormSendButton.Enabled = False
                        Utilities.ShowMinMaxMsg(CStr(Me.Language("PPE_Message3")), low_limit, upper_limit)
                        dg_table.Item(row_num, col_num, -1) = Me.help_array(row_num, col_num)
                        Exit Sub
                    End If
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdInventory::ValueValidationVer1")
        End Try
    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        Try
            ' NewFlock converts its data to controller form before any of the three transmissions.
            m_objNewFlock.CopyData(DalnoMex.DataDirection.FromGuiToController)

            ' res is overwritten by each call, so the value returned is the result of the NewFlock
            ' transmission.
            Dim res As Boolean = MyBase.TransmitData(Primery, Secondery, offset)
            res = Me.m_objFlockNum.TransmitData(Primery, Secondery, offset)
            res = Me.m_objNewFlock.TransmitData(Primery, Secondery, offset)

            Return res
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GrowthDayAndFlock::TransmitData")
        End Try
    End Function

    Public Sub MainFormSendBtn(ByRef MainFormSendButton As Button)
        Me.m_objMainFormSendButton = MainFormSendButton
    End Sub

    Public Overrides Sub UpdateVariables(ByRef VariablesList As System.Collections.Generic.List(Of Object))
        VariablesList.Add(Me.m_intControllerGrowthDay)
    End Sub

    Private Function DidGridChanged(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As datagridDisplay) As Boolean
        ' True when the growth day or flock number in the grid differs from the stored value, or
        ' when any new-flock option above 0 is chosen.
        Return (Me.m_intGrowthDay <> dg_table.Item(0, 1, -1)) Or _
                (Me.m_objFlockNum.FlockNumber <> dg_table.Item(1, 1, -1)) Or _
                (dg_display.Item(2, 1) > 0)
    End Function
    Private Sub TurnGridCellsForeColorToBlack(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As datagridDisplay)
        ' Resets the value column of all three rows to black text.
        dg_display.TheDataGrid.Rows(0).Cells(1).Style.ForeColor = Color.Black
        dg_display.TheDataGrid.Rows(1).Cells(1).Style.ForeColor = Color.Black
        dg_display.TheDataGrid.Rows(2).Cells(1).Style.ForeColor = Color.Black
    End Sub

End Class
