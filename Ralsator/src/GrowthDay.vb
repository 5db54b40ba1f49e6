Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

''' <summary>
''' This is the growth day table, command 11. It edits the flock number (FlockNum, command 13) and
''' the new-flock setting (NewFlock, command 94) together with the growth day, and transmits all
''' three.
''' </summary>
Public Class GrowthDay
    Inherits cTable

    Private m_objFlockNum As FlockNum
    Private m_objNewFlock As NewFlock
    Private m_boolNewFlock As Boolean = False
    Private m_boolDeleteAlarmHistory As Boolean = False
    Private m_intCurrentControllerFlockNumber As Integer
    ''' <summary>
    ''' This is the growth day value passed on by UpdateVariables. It may differ from m_intGrowthDay
    ''' after a new flock is chosen.
    ''' </summary>
    Private m_intControllerGrowthDay As Short

    Public Sub New()
        m_intTableCommandID = 11
        _ShowColumnsHeader = False
    End Sub

    Public Property Day() As Short
        Get
            Return m_intGrowthDay
        End Get
        Set(ByVal value As Short)
            m_intGrowthDay = value
        End Set
    End Property

    Public Property IsNewFlock() As Boolean
        Get
            Return m_boolNewFlock
        End Get
        Set(ByVal value As Boolean)
            m_boolNewFlock = value
        End Set
    End Property

    Public ReadOnly Property PrevFlockNumber() As Integer
        Get
            Return m_intCurrentControllerFlockNumber
        End Get
    End Property

    Public ReadOnly Property NewFlock() As Boolean
        Get
            ' This requires InitializeTable to have supplied a NewFlock object.
            Return m_objNewFlock.t <> 0
        End Get
    End Property


    ''' <summary>
    ''' Initialize growth day table.
    ''' </summary>
    ''' <param name="TablePreferncesSet">Table preferences.</param>
    ''' <param name="RelatedObjects">Related objects.</param>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Related tables are matched by class name, so renaming FlockNum or NewFlock stops them
        ' from being linked. A table that is not supplied leaves its field as Nothing.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType().Name
                Case "FlockNum"
                    m_objFlockNum = CType(_RelatedObjects(i), FlockNum)
                Case "NewFlock"
                    m_objNewFlock = CType(_RelatedObjects(i), NewFlock)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Copy growth day table data structure.
    ''' </summary>
    ''' <param name="data_direction">Indicates the direction of the data.</param>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case Else
                'Do nothing
        End Select
    End Sub

    ''' <summary>
    ''' Copy growth day table data structure.
    ''' </summary>
    ''' <param name="data_direction">Indicates the direction of the data.</param>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Try
            ' The buffer is allocated only once, with indices 0 to 2, and reused after that.
            If conv_buf Is Nothing Then ReDim conv_buf(2)
            ElementConverter(conv_buf, m_intGrowthDay, data_direction, 1)
            If data_direction = DalnoMex.DataDirection.Get Then
                ' Only on reading from the controller does the reported value mirror the stored
                ' day.
                m_intControllerGrowthDay = m_intGrowthDay
            End If
        Catch ex As Exception
            WriteErrorToFile("GrowthDay & Flock", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Prepare the table for display in table form view.
    ''' </summary>
    ''' <param name="dg_display">Format data to display in Windows Datagrid.</param>
    ''' <returns>True (success) or False (fail)</returns>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' Versions other than 1 return False.
        Select Case Table_Version
            Case 1
                Return DisplayDataGridVer1(dg_display)
            Case Else
                'Do nothing
        End Select
    End Function

    ''' <summary>
    ''' Build the table - Version 1.
    ''' </summary>
    ''' <param name="dg_display">Format data to display in Windows Datagrid.</param>
    ''' <returns>True (success) or False (fail)</returns>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        Dim row_cnt As Integer
        Try
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

            dg_display.TheDataGrid.Columns(0).ReadOnly = True

            dg_display.CellFormat(0, 1) = "{0:0}"
            dg_display.CellFormat(1, 1) = "{0:0}"

            dg_display.CellPresentation(2, 1) = New DataGridViewComboBoxCell()
            'We use version of newflock table to identify what should be value in the combobox in order to get backward compatibility when building the grid table.
            If m_objNewFlock.TableVersion = DalnoMex.TableVersion.Ver1 Then
                dg_display.ComboCellList(2, 1) = Language("PP_CONTROL_MODE14")
                dg_display.ComboCellList(2, 1) = Language("PP_CONTROL_MODE15")
            Else
                For row_cnt = 0 To 4
                    dg_display.ComboCellList(2, 1) = Language("PP_Flock_Combo" & row_cnt)
                Next
            End If
            Return True
        Catch ex As Exception
            WriteErrorToFile("GrowthDay & Flock", "PrepareGridForDisplay", m_intControllerID, m_intTableCommandID, ex.ToString())
        End Try
    End Function

    ''' <summary>
    ''' Set number of columns and rows of the growth day table.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Select Case Table_Version
            Case 1
                ' There are two columns, label and value, and three rows: growth day, flock number
                ' and new flock.
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 3
            Case Else
                'Do nothing
        End Select
    End Sub

    ''' <summary>
    ''' Update grid table according to the data in the data structure.
    ''' </summary>
    ''' <param name="dg_table">Store data in Windows Datagrid.</param>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
            Case Else
                'Do nothing
        End Select
    End Sub

    ''' <summary>
    ''' Update grid table according to the data in the data structure.
    ''' </summary>
    ''' <param name="dg_table">Store data in Windows Datagrid.</param>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim i As Object
        Try
            ' This snapshots the flock number before any edit. PrevFlockNumber exposes this value
            ' after UpdateStruct has overwritten FlockNumber.
            m_intCurrentControllerFlockNumber = m_objFlockNum.FlockNumber
            For i = 1 To m_intTableTotalRows
                ' Str(1) gives " 1" with a leading space, which Trim removes, giving the key
                ' "PP_Day_Flock1". Rows 0 to 2 get labels 1 to 3.
                dg_table.AddData(Language("PP_Day_Flock" & Trim(Str(i))), i - 1, 0)
            Next
            dg_table.AddData(m_intGrowthDay, 0, 1)
            dg_table.AddData(m_objFlockNum.FlockNumber, 1, 1)
            'We use version of newflock table to identify what should be value in the combobox in order to get backward compatibility when building the grid table.
            If m_objNewFlock.TableVersion = DalnoMex.TableVersion.Ver1 Then
                dg_table.AddData(Language("PP_CONTROL_MODE14"), 2, 1)
            Else
                ' The combobox always goes back to its first entry on refresh, so a new-flock
                ' selection never survives a reload.
                dg_table.AddData(Language("PP_Flock_Combo0"), 2, 1)
            End If
            ' This must come after all AddData calls. ValueValidation and the declined-new-flock
            ' path restore cells from help_array.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            WriteErrorToFile("GrowthDay & Flock", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Update the data structure according to grid table.
    ''' </summary>
    ''' <param name="dg_table">Store data in Windows Datagrid.</param>
    ''' <param name="dg_display">Format data to display in Windows Datagrid.</param>
    ''' <param name="AbortTransmit">Abort transmit flag.</param>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Table_Version
            Case 1
                UpdateStructVer1(dg_table, dg_display, AbortTransmit)
            Case Else
                'idle
        End Select
    End Sub

    ''' <summary>
    ''' Update the data structure according to grid table.
    ''' </summary>
    ''' <param name="dg_table">Store data in Windows Datagrid.</param>
    ''' <param name="dg_display">Format data to display in Windows Datagrid.</param>
    ''' <param name="AbortTransmit">Abort transmit flag.</param>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay, ByRef AbortTransmit As Boolean)
        Try
            ' When nothing changed, no data is sent and the cell colours are reset.
            If Not DidGridChanged(dg_table, dg_display) Then
                TurnGridCellsForeColorToBlack(dg_table, dg_display)
                AbortTransmit = True
                Exit Sub
            End If
            ' The flags are cleared on every call, so answers given to an earlier prompt never
            ' carry over to this edit.
            m_boolNewFlock = False
            m_boolDeleteAlarmHistory = False
            If dg_display.Item(2, 1) <> 0 Then
                'New flock.
                Dim result As DialogResult = System.Windows.Forms.MessageBox.Show(Language("PP_History_Setup_Msg0") & vbCrLf & Language("PP_History_Setup_Msg1"), My.Application.Info.ProductName, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
                If result = System.Windows.Forms.DialogResult.Yes Then   'Check if the the user select an option of "new flock".
                    m_boolNewFlock = True
                    result = System.Windows.Forms.MessageBox.Show(Language("COMMON_Question8"), "", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question)
                    If result = System.Windows.Forms.DialogResult.Yes Then  'Check if the user wants to delete the alarm history or whether growth day advanced.
                        m_boolDeleteAlarmHistory = True
                    End If
                Else
                    ' The user declined the new flock. All three cells go back to their stored
                    ' values, the structure is left untouched and nothing is sent.
                    dg_table(2, 1) = help_array(2, 1)
                    dg_table(0, 1) = m_intGrowthDay
                    dg_table(1, 1) = m_objFlockNum.FlockNumber
                    TurnGridCellsForeColorToBlack(dg_table, dg_display)
                    AbortTransmit = True
                    Exit Sub
                End If
                ' The flock number typed in the grid is kept even when a new flock starts.
                m_objFlockNum.FlockNumber = dg_table(1, 1)
                'Update new flock table (table ID=94).
                m_objNewFlock.t = dg_display.Item(2, 1)
                ' When a new flock starts, any growth day typed in the grid is discarded and the
                ' stored day is shown again.
                dg_table(0, 1) = m_intGrowthDay
                If m_boolDeleteAlarmHistory Then
                    If m_objNewFlock.TableVersion = DalnoMex.TableVersion.Ver1 Then
                        m_objNewFlock.t = 2
                    Else
                        ' In every version except Ver1, bit 7 flags deletion of the alarm history
                        ' and the low bits keep the selection. For example, selection 3 becomes 3
                        ' Or 128 = 131. Ver1 has no such bit, so the whole value is replaced with
                        ' 2.
                        m_objNewFlock.t = m_objNewFlock.t Or 128
                    End If
                End If
                'Update Growth day (table ID=11).
                Select Case dg_display.Item(2, 1)
                    Case 1                              'Continuous Flock.
                        m_intControllerGrowthDay = 1
                    Case 2                              'All Flocks per first cycle.
                        m_intControllerGrowthDay = 0
                    Case 3                              'All Flocks.
                        m_intControllerGrowthDay = -1
                    Case 4                              'Same Flocks.
                        m_intControllerGrowthDay = -2
                    Case Else
                        m_intControllerGrowthDay = 1
                End Select
            Else
                'No new flock.
                m_objFlockNum.FlockNumber = dg_table(1, 1)
                m_intGrowthDay = dg_table(0, 1)
                m_intControllerGrowthDay = m_intGrowthDay
            End If
        Catch ex As Exception
            WriteErrorToFile("GrowthDay & Flock", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' validate the current data in the grid cell.
    ''' Selects according to the row number the min and max values.
    ''' max and min values are put into a array for a simple checking.
    ''' </summary>
    ''' <param name="row_num">row # input parameter for the row on the grid.</param>
    ''' <param name="col_num">col # input parameter for the column on the grid.</param>
    ''' <param name="dg_table">Structure of the data grid.</param>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case Table_Version
            Case 1
                ValueValidationVer1(row_num, col_num, dg_table)
            Case Else
                'Idle
        End Select
    End Sub

    ''' <summary>
    ''' validate the current data in the grid cell.
    ''' Selects according to the row number the min and max values.
    ''' max and min values are put into a array for a simple checking.
    ''' </summary>
    ''' <param name="row_num">row # input parameter for the row on the grid.</param>
    ''' <param name="col_num">col # input parameter for the column on the grid.</param>
    ''' <param name="dg_table">Structure of the data grid.</param>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min = 0
        Dim max = 0
        Dim new_value = dg_table(row_num, col_num)

        Try
            ' Row 2 is the combobox, so its value comes from a fixed list and needs no range
            ' check.
            If row_num = 2 Then
                '"PP_Flock_Combo" is no need to be checked.
                Exit Sub
            End If
            ' An empty cell is not treated as 0. It restores the previous value.
            If dg_table(row_num, col_num).ToString = "" Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
            ' Only whole numbers are allowed. Any text containing a decimal point restores the
            ' previous value.
            If InStr(1, new_value, ".") Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
            If Not CheckMinus(new_value) Or Not IsNumeric(new_value) Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

            'Constitute min/max values for the checking .
            Select Case row_num
                Case 0
                    max = 999
                    ' The lower limit of -2 matches the lowest code used for a new flock. Positive
                    ' days are capped at 999.
                    min = -2
                    If CheckMinMaxValue(new_value, min, max) Then   'Is the input number in the range different from '0' or 'blank' lines.
                        dg_table(row_num, col_num) = new_value
                        help_array(row_num, col_num) = new_value
                    Else
                        'update the correct data in old string, because the input is incorrect.
                        ShowMinMaxMsg(Language("PB_Message5"), min, max)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                        Exit Sub
                    End If
                Case 1
                    ' This range fits Integer, the type of FlockNumber.
                    max = 999999
                    min = 0
                    If CheckMinMaxValue(new_value, min, max) Then   'Is the input number in the range different from '0' or 'blank' lines.
                        help_array(row_num, col_num) = new_value
                    Else
                        'update the correct data in old string, because the input is incorrect.
                        ShowMinMaxMsg(Language("PB_Message5"), min, max)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                        Exit Sub
                    End If

            End Select
        Catch ex As Exception
            WriteErrorToFile("GrowthDay & Flock", "ValueValidation", m_intControllerID, m_intTableCommandID, ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Transmit data to controller.
    ''' </summary>
    ''' <param name="Primery">Primery group number</param>
    ''' <param name="Secondery">Secondery group number</param>
    ''' <param name="offset">Data element offset</param>
    ''' <returns>True (success) or False (fail)</returns>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        Try
            ' The related tables are packed first so that their current values are what gets sent.
            ' The three tables are sent in order: growth day, flock number, new flock. The first
            ' failure throws, the error is logged, and the function then returns False.
            m_objNewFlock.CopyData(DalnoMex.DataDirection.Pack)
            m_objFlockNum.CopyData(DalnoMex.DataDirection.Pack)
            Dim result As Boolean = MyBase.TransmitData(Primery, Secondery, offset)
            If Not result Then
                Throw New Exception("Transmitting growth day failed")
            End If
            result = result And (result = m_objFlockNum.TransmitData(Primery, Secondery, offset))
            If Not result Then
                Throw New Exception("Transmitting Flock Number failed")
            End If
            result = result And m_objNewFlock.TransmitData(Primery, Secondery, offset)
            If Not result Then
                Throw New Exception("Transmitting New Flock failed")
            End If
            Return result
        Catch ex As Exception
            WriteErrorToFile("GrowthDay & Flock", "TransmitData", m_intControllerID, m_intTableCommandID, ex.ToString())
        End Try
    End Function

    ''' <summary>
    ''' Update GUI variables
    ''' </summary>
    ''' <param name="VariablesList">List of objects to update.</param>
    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        ' After a new flock this holds 1, 0, -1 or -2. Otherwise it holds the growth day read or
        ' entered.
        VariablesList.Add(m_intControllerGrowthDay)
    End Sub

#Region "Private functions"

    ''' <summary>
    ''' Check if the grid table was changed.
    ''' </summary>
    ''' <param name="dg_table">Store data in Windows Datagrid.</param>
    ''' <param name="dg_display">Format data to display in Windows Datagrid.</param>
    ''' <returns>True (table changed) or False (table didn't change)</returns>
    Private Function DidGridChanged(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay) As Boolean
        ' The Or operators evaluate all three tests. Any combobox selection above 0 counts as a
        ' change, even when both numbers are unchanged.
        Return m_intGrowthDay <> dg_table(0, 1) Or
               m_objFlockNum.FlockNumber <> dg_table(1, 1) Or
               dg_display.Item(2, 1) > 0
    End Function

    ''' <summary>
    ''' Turn grid cells forecolor to black color.
    ''' </summary>
    ''' <param name="dg_table">Store data in Windows Datagrid.</param>
    ''' <param name="dg_display">Format data to display in Windows Datagrid.</param>
    Private Sub TurnGridCellsForeColorToBlack(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' This resets the value column of all three rows.
        dg_display.TheDataGrid.Rows(0).Cells(1).Style.ForeColor = Color.Black
        dg_display.TheDataGrid.Rows(1).Cells(1).Style.ForeColor = Color.Black
        dg_display.TheDataGrid.Rows(2).Cells(1).Style.ForeColor = Color.Black
    End Sub

#End Region

End Class

''' <summary>
''' This is the flock number table, command 13. CopyData acts only on version 1.
''' </summary>
Public Class FlockNum
    Inherits cEmptyTable

    Private m_intFlockNumber As Integer

    Public Sub New()
        m_intTableCommandID = 13
    End Sub

    Public Property FlockNumber() As Integer
        Get
            Return m_intFlockNumber
        End Get
        Set(ByVal value As Integer)
            m_intFlockNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Copy flock number table data structure.
    ''' </summary>
    ''' <param name="data_direction">Indicates the direction of the data.</param>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
        End Select
    End Sub

    ''' <summary>
    ''' Copy flock number table data structure.
    ''' </summary>
    ''' <param name="data_direction">Indicates the direction of the data.</param>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Try
            ElementConverter(conv_buf, m_intFlockNumber, data_direction, 1)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "FlockNum::CopyDataVer1")
        End Try
    End Sub
End Class

''' <summary>
''' This is the new-flock table, command 94. Its single byte t holds the selection, plus the
''' alarm-history flag in versions after Ver1.
''' </summary>
Public Class NewFlock
    Inherits cEmptyTable

    Private m_intNewFlock As Byte

    Sub New()
        m_intTableCommandID = 94
    End Sub

    Public Property t() As Byte
        Get
            Return m_intNewFlock
        End Get

        Set(ByVal value As Byte)
            m_intNewFlock = value
        End Set
    End Property

    Public ReadOnly Property TableVersion As DalnoMex.TableVersion
        Get
            Return Table_Version
        End Get
    End Property

    ''' <summary>
    ''' Copy new flock table data structure.
    ''' </summary>
    ''' <param name="data_direction">Indicates the direction of the data.</param>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Select Case Table_Version
            ' Versions 1 and 8 share the same one-byte layout.
            Case 1, 8
                CopyDataVer8(data_direction)
            Case Else
                'Idle
        End Select
    End Sub

    ''' <summary>
    ''' Copy new flock table data structure.
    ''' </summary>
    ''' <param name="data_direction">Indicates the direction of the data.</param>
    Private Sub CopyDataVer8(ByVal data_direction As DalnoMex.DataDirection)
        Try
            ' Unlike GrowthDay, this reallocates the buffer on every copy, with indices 0 and 1.
            ReDim conv_buf(1)
            ElementConverter(conv_buf, m_intNewFlock, data_direction, 1)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "NewFlock::CopyDataVer1")
        End Try
    End Sub
End Class
