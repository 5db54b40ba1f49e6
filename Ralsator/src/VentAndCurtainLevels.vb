' Edits a table of 30 ventilation levels, each holding up to four curtain percentages plus tunnel
' and vent minimum-position values, all stored in a 31-by-6 byte array. InitializeTable picks up
' the setup, static-pressure and ventilation-level objects. SetRowsAndColsNum then uses them to
' decide which grid columns exist and where the tunnel and vent columns sit, and the grid methods
' use those column numbers to move values between the array and the grid. CopyData moves the whole
' array through conv_buf, and ValueValidation keeps each edited cell within 0 to 100 by restoring
' the last accepted value. Only table version 3 is handled; for other versions each entry point
' does nothing or returns False.
Option Strict Off
Option Explicit On 

Imports DalnoMex
Imports SolnoLio

Public Class VentAndCurtainLevels
    Inherits cTable

    Private _Setup As Setup
    Private _Sys_StaticPressure As Sys_StaticPressure
    Private m_objSysVentilationLevels As Object
    Private Const ARRAY_SIZE As Integer = 31
    Private Const MAX_COLS As Integer = 6
    ''' <summary>
    ''' Array row 0 is never shown or edited, because grid row i maps to array row i + 1. Columns 0
    ''' to 3 hold the four curtain percentages, column 4 the tunnel minimum position and column 5
    ''' the vent minimum position.
    ''' </summary>
    Dim vc_levels(ARRAY_SIZE - 1, MAX_COLS - 1) As Byte
   
    Private Const YES As Byte = 1
    Private Const NO As Byte = 0
    ''' <summary>
    ''' Grid column indexes of the vent and tunnel minimum-position columns, or -1 when that column
    ''' is not shown. SetRowsAndColsNumVer3 sets them, and the display, fill and store methods read
    ''' them.
    ''' </summary>
    Private _MinPosVentColumnNumber As Integer = -1
    Private _MinPosTunnelColumnNumber As Integer = -1

    Public Sub New()
        m_intTableCommandID = 55
        _ShowColumnsHeader = True
        enable_send_to = True
        m_boolShowVentPanel = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Related objects are matched by runtime type name, so a missing one leaves its field
        ' Nothing. SetRowsAndColsNumVer3 and DisplayDataGridVer3 dereference these fields, so all
        ' three objects must be supplied.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects.Item(i).GetType.Name
                Case "Setup"
                    _Setup = CType(_RelatedObjects.Item(i), Setup)
                Case "Sys_StaticPressure"
                    _Sys_StaticPressure = CType(_RelatedObjects.Item(i), Sys_StaticPressure)
                Case "Sys_VentilationLevels"
                    m_objSysVentilationLevels = _RelatedObjects.Item(i)
            End Select

        Next
        ' Label for the vent panel's tunnel helper, which DisplayDataGridVer3 switches on when a
        ' first tunnel level is set.
        m_structVentPanelProperties.TunnelHelperString = CStr(Language("PP_TunnelLevel"))

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 3 Then
            CopyDataVer3(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer3(ByVal data_direction As DataDirection)
        Dim conv_index As Integer

        ' Elements go through the converter row by row, six per row and 186 in all, so this order
        ' must match the buffer layout in both directions.
        conv_index = 1

        Try
            For i As Integer = 0 To ARRAY_SIZE - 1
                For j As Integer = 0 To MAX_COLS - 1
                    Utilities.ElementConverterA(conv_buf, vc_levels(i, j), data_direction, conv_index)
                Next
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ' presents data grid
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' For other versions the function falls through and returns the default False.
        If Table_Version = 3 Then
            Return DisplayDataGridVer3(dg_display)
        Else
        End If

    End Function

    Private Function DisplayDataGridVer3(ByRef dg_display As datagridDisplay) As Boolean

        Dim i, j As Integer
        Try
            ''reset grid state
            dg_display.TheDataGrid.Visible = False

            ' Only the level column exists here: natural-vent setup, tunnel curtain with side vent
            ' in vent, and no minimum vent. That leaves nothing to edit.
            If m_intTableTotalColumns = 1 Then
                MessageBox.Show(CStr(Language("Massage_No_Var_Fan")), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

            For i = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
                dg_display.ColumnFormat(i) = "{0:0}"    ' for numeric columns only - specify format for values displayed 
            Next

            ' The level-number column is read-only and frozen, so it stays visible while
            ' scrolling.
            dg_display.TheDataGrid.Columns(0).ReadOnly = True
            dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language("PP_Level"))
            dg_display.TheDataGrid.Columns(0).Frozen = True
            dg_display.TheDataGrid.Columns(0).DividerWidth = 2

            ' More than three columns only occurs in the non-natural-vent layout, where grid
            ' columns 1 to 4 are the four curtains.
            If m_intTableTotalColumns > 3 Then
                For i = 1 To 4
                    dg_display.TheDataGrid.Columns(i).HeaderText = CStr(Language("PP_Curtain") & i & " %")
                Next
            End If

            If _MinPosTunnelColumnNumber <> -1 Then
                dg_display.TheDataGrid.Columns(_MinPosTunnelColumnNumber).HeaderText = CStr(Language("CurtainSetupTunnel"))
            End If

            If _MinPosVentColumnNumber <> -1 Then
                dg_display.TheDataGrid.Columns(_MinPosVentColumnNumber).HeaderText = CStr(Language("CurtainSetupVent"))
            End If


            ' Late-bound call on the ventilation-levels object. Level numbers are 1-based and rows
            ' 0-based, so with FirstTunnelLevel 12, rows 11 to 29 (levels 12 to 30) get a salmon
            ' header.
            If m_objSysVentilationLevels.FirstTunnelLevel > 0 Then
                m_structVentPanelProperties.ShowTunnelHelper = True
                For j = 0 To m_intTableTotalRows - 1
                    If j >= m_objSysVentilationLevels.FirstTunnelLevel - 1 Then
                        dg_display.TheDataGrid.Rows(j).HeaderCell.Style.BackColor = Color.LightSalmon
                    End If
                Next

            End If
           
            dg_display.TheDataGrid.Visible = True

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 3 Then
            SetRowsAndColsNumVer3()
        End If
    End Sub

    Private Sub SetRowsAndColsNumVer3()

        Try

            Dim ret_val As Boolean = True
            ' Always 30 levels, because array row 0 is left out of the grid.
            m_intTableTotalRows = 30


            m_intTableTotalColumns = 1

            ' Column 0 is the level number. With NaturalVent 0 the table has at most one value
            ' column. The tunnel column sits at 1 and is removed when Tunnel is 0 with side vent
            ' in vent. A vent column is appended at the end when MinimumVent is 1 with side vent
            ' in vent, giving for example 2 - 1 + 1 = 2 columns with the vent column at 1.
            If _Setup.NaturalVent = 0 Then '''''''please notice _setup. properties cail + need to be coordinate 
                m_intTableTotalColumns += 1
                _MinPosTunnelColumnNumber = 1


                ''if curtain setup is tunnel and side vent is in vent
                If _Setup.Tunnel = 0 And _Sys_StaticPressure.SideVent = SIDE_VENT.Vent Then
                    _MinPosTunnelColumnNumber = -1
                    _MinPosVentColumnNumber = -1
                    m_intTableTotalColumns -= 1
                End If

                'if curtain setup is minimum vent and side vent is in vent then 
                If _Setup.MinimumVent = 1 And _Sys_StaticPressure.SideVent = SIDE_VENT.Vent Then
                    m_intTableTotalColumns += 1
                    _MinPosVentColumnNumber = m_intTableTotalColumns - 1
                End If
            Else
                ' The level column plus four curtains plus tunnel makes 6 columns, with tunnel at
                ' 5. Example: Tunnel 0, MinimumVent 1 and side vent in vent gives 6 - 1 + 1 = 6
                ' columns, with the tunnel column dropped and the vent column at 5.
                m_intTableTotalColumns += 5

                _MinPosTunnelColumnNumber = 5
                'if curtain setup is tunnel and side vent is in vent
                If _Setup.Tunnel = 0 And _Sys_StaticPressure.SideVent = SIDE_VENT.Vent Then
                    _MinPosTunnelColumnNumber = -1
                    m_intTableTotalColumns -= 1
                End If

                'if curtain setup is minimum vent and side vent is in vent then 
                If _Setup.MinimumVent = 1 And _Sys_StaticPressure.SideVent = SIDE_VENT.Vent Then
                    m_intTableTotalColumns += 1
                    _MinPosVentColumnNumber = m_intTableTotalColumns - 1
                End If
            End If
           

        Catch ex As Exception
            Throw
        End Try

    End Sub

    'helper sub that copy reduced data object into data grid -- for the display grid on screen
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 3 Then
            UpdateDataGridVer3(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Fills the grid from array rows 1 to 30 using the column numbers from SetRowsAndColsNumVer3.
    ''' It then snapshots the grid into help_array so ValueValidationVer3 can restore the last good
    ''' value of a cell.
    ''' </summary>
    Private Sub UpdateDataGridVer3(ByRef dg_table As datagridTable)
        Dim j, i As Integer
        Try

            If m_intTableTotalColumns = 0 Then
                Exit Sub
            End If
            'copying values from array  to datagrid
            If m_intTableTotalColumns > 3 Then
                For i = 0 To m_intTableTotalRows - 1
                    For j = 0 To 3
                        ' Grid column j + 1 takes array column j, so curtain 1 lives in array
                        ' column 0.
                        dg_table.Value(i, j + 1) = vc_levels(i + 1, j)
                    Next
                Next
            End If


            If _MinPosTunnelColumnNumber <> -1 Then
                For i = 0 To m_intTableTotalRows - 1
                    dg_table.Value(i, _MinPosTunnelColumnNumber) = vc_levels(i + 1, 4)
                Next
            End If

            If _MinPosVentColumnNumber <> -1 Then
                For i = 0 To m_intTableTotalRows - 1
                    dg_table.Value(i, _MinPosVentColumnNumber) = vc_levels(i + 1, 5)
                Next
            End If

            'copying header - first column
            For i = 0 To m_intTableTotalRows - 1
                ' Level numbers run from 1 to 30.
                dg_table.Value(i, 0) = i + 1
            Next

            'helper array - to turn on previous values
            UpdateHelpArray(dg_table)

        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''
    ''
    'helper sub that update structure according to data grid data - NOT doing any validation here
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 3 Then
            UpdateStructVer3(dg_table, dg_display)
        End If
    End Sub

    ''' <summary>
    ''' Reverse of UpdateDataGridVer3 with the same mapping. Array columns with no grid column keep
    ''' their current values.
    ''' </summary>
    Private Sub UpdateStructVer3(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Dim i, j As Integer
        Try
            'copiing values back to array
            If m_intTableTotalColumns > 3 Then
                For i = 0 To m_intTableTotalRows - 1
                    For j = 1 To 4
                        ' CByte rounds fractional values and throws on values outside 0 to 255,
                        ' and the exception is rethrown to the caller. ValueValidationVer3 keeps
                        ' edited cells within 0 to 100.
                        vc_levels(i + 1, j - 1) = CByte(dg_table.Value(i, j))
                    Next
                Next
            End If

            If _MinPosTunnelColumnNumber <> -1 Then
                For i = 0 To m_intTableTotalRows - 1
                    vc_levels(i + 1, 4) = CByte(dg_table.Value(i, _MinPosTunnelColumnNumber))
                Next
            End If

            If _MinPosVentColumnNumber <> -1 Then
                For i = 0 To m_intTableTotalRows - 1
                    vc_levels(i + 1, 5) = CByte(dg_table.Value(i, _MinPosVentColumnNumber))
                Next
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 3 Then
            ValueValidationVer3(row_num, col_num, dg_table)
        End If
    End Sub

    Private Sub ValueValidationVer3(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim intMinValue As Object = 0
        Dim intMaxValue As Object = 100
        Dim obj_data As Object = dg_table.Value(row_num, col_num)
        Try
            ' Empty, non-numeric or out-of-range input is replaced by the cell's value in
            ' help_array. Only an accepted value updates help_array, so that copy holds the last
            ' good entry.
            If obj_data.ToString = "" Then
                dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
            ElseIf (Utilities.CheckMinus(obj_data) = False) Or (IsNumeric(obj_data) = False) Then 'local min value check
                dg_table.Value(row_num, col_num) = help_array(row_num, col_num)

            ElseIf Utilities.CheckMinMaxValue(obj_data, intMinValue, intMaxValue) Then
                'if value sashisfy condition then put it into help_array....good value 
                help_array(row_num, col_num) = dg_table.Value(row_num, col_num)
            Else
                ' Only out-of-range numbers get a message, which names the 0 to 100 range. Empty
                ' or non-numeric input is reverted silently.
                Utilities.ShowMinMaxMsg(CStr(Language("PB_Message5")), intMinValue, intMaxValue)
                dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub

            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub


End Class
