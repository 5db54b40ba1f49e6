' Edits four variable-speed fan levels for each of 30 ventilation levels in a 30-row, 6-column
' grid, backed by a 31 by 4 byte array; the public overrides act only when Table_Version is 1. A
' fan column is shown greyed, read-only and blank when AnalogExist finds no analog output numbered
' for it, and its blank cells are saved back as 0. Column 5 is recomputed from the related
' FanAirCapacity on each load and is never written back. Row headers are coloured from the natural
' and tunnel levels of a related Sys_VentilationLevels object.
Option Explicit On
Imports System.Windows.Forms
Imports DalnoMex
Imports DalnoMex.Utilities
Imports DalnoMex.DataDirection

Public Class SpeedFanLevels
	Inherits SolnoLio.cTable

	Private Const ARRAY_SIZE As Integer = 31

	''' <summary>
	''' Grid row r, fan column c (1 to 4) maps to speed_level(r + 1, c - 1); array row 0 is only
	''' moved by CopyDataVer1.
	''' </summary>
	Private speed_level(ARRAY_SIZE - 1, 3) As Byte
	Private dead_cell(3) As Boolean
    Private my_dg As New DalnoMex.datagridDisplay

    Private m_objSys_VentilationLevels As Sys_VentilationLevels
    Private m_objAnalogOutput As AnalogOutput
    Private m_objFanAirCapacity As FanAirCapacity

	Public Sub New()
		MyBase.new()
		m_intTableCommandID = 62
		_ShowColumnsHeader = True
		m_strTableName = "Menu_2_2P"
		enable_send_to = True
	End Sub

	''' <summary>
	''' Related objects are matched by runtime type name; each of the three is used later, and if
	''' one is absent its field stays Nothing and the routines that read it fail.
	''' </summary>
	Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
		MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        	For i = 0 To _RelatedObjects.Count - 1
			Select Case _RelatedObjects.Item(i).GetType().Name
				Case "AnalogOutput" : m_objAnalogOutput = DirectCast(_RelatedObjects.Item(i), AnalogOutput)
				Case "Sys_VentilationLevels" : m_objSys_VentilationLevels = DirectCast(_RelatedObjects.Item(i), Sys_VentilationLevels)
				Case "FanAirCapacity" : m_objFanAirCapacity = DirectCast(_RelatedObjects.Item(i), FanAirCapacity)
			End Select
		Next
        m_structVentPanelProperties.NaturalHelperString = CStr(Language.Item("PP_NaturalLevel"))
        m_structVentPanelProperties.TunnelHelperString = CStr(Language.Item("PP_TunnelLevel"))
	End Sub
	Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Me.Table_Version = 1 Then CopyDataVer1(data_direction)
	End Sub
	Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
		Dim row As Integer					'the row
		Dim column As Integer					'the column
		Dim i	 		As Integer	= 1		'just an increment

		Try
			'Loop through each element in the array
			For row = 0 To 30
				' Row by row, four columns each: 31 × 4 = 124 calls to ElementConverter, row 0
				' included.
				For column = 0 To 3
					ElementConverter(conv_buf, speed_level(row, column), data_direction, i, IsBigEndian)
				Next
			Next row
		Catch ex As Exception
			Throw
		End Try
	End Sub
	Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
		Dim counter As Integer		'just a counter
		Dim disabled_count As Integer = 0
        my_dg = dg_display
		Try
			' The grid stays hidden while columns are disabled and titled, and it remains hidden
			' if the method returns early.
			dg_display.TheDataGrid.Visible = False
			For counter = 0 To 3
				' Fan n sits in grid column n, so counter 0 checks fan 1 and disables grid column
				' 1.
				If Me.AnalogExist(counter + 1) = False Then
					Me.DisableColumn(counter + 1, dg_display)
					dead_cell(counter) = True
					disabled_count += 1
				End If
			Next
			' If none of the four fans has an analog output, a message is shown and the table is
			' refused.
			If disabled_count = 4 Then
				MessageBox.Show(CStr(Language.Item("PPE_Massage_Var_Fan")))
				Return False
			End If

            dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language.Item("PPE_Var_Fan_Level"))			'( רמה
			dg_display.TheDataGrid.Columns(1).HeaderText = "-1-"	'( ס"ד )
			dg_display.TheDataGrid.Columns(2).HeaderText = "-2-"   '( ש"מ )
			dg_display.TheDataGrid.Columns(3).HeaderText = "-3-"   '( תק )
			dg_display.TheDataGrid.Columns(4).HeaderText = "-4-"   '( אמ )
            dg_display.TheDataGrid.Columns(5).HeaderText = CStr(Language.Item("PPE_Vent_Levels7"))	'( שט"א )

            For counter = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(counter) = DataGridViewContentAlignment.MiddleCenter
                dg_display.ColumnFormat(counter) = "{0:0}"
            Next
			dg_display.TheDataGrid.Columns(0).ReadOnly = True
			' Column 5 holds the computed total and is read-only like the level column.
			dg_display.TheDataGrid.Columns(5).ReadOnly = True
			dg_display.TheDataGrid.Visible = True
            ' Natural rows are painted first, so a row in both ranges keeps the tunnel colour.
            PaintNatural()
            PaintTunnels() 'should be paint always
			Return True
		Catch
			Return False
		End Try
	End Function
	Private Sub DisableColumn(ByVal num As Integer, ByRef dg_display As DalnoMex.datagridDisplay)
		Dim i As Integer
		For i = 0 To m_intTableTotalRows - 1
			' DataGridView indexes cells as (column, row), so num selects the column.
			dg_display.TheDataGrid.Item(num, i).Style.BackColor = System.Drawing.Color.LightGray
		Next
		dg_display.TheDataGrid.Columns(num).ReadOnly = True
	End Sub
	Public Overrides Sub SetRowsAndColsNum()
        If Me.Table_Version = 1 Then SetRowsAndColsNumVer1()
	End Sub
	Private Sub SetRowsAndColsNumVer1()
		m_intTableTotalColumns = 6
		m_intTableTotalRows = 30
	End Sub
	Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then UpdateDataGridVer1(dg_table)
	End Sub
	Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
		Dim row As Integer
		Dim i As Integer
        Dim dblVerifyVariableFanLevels As Single = 0.0
		Try
			For row = 0 To m_intTableTotalRows - 1
                dg_table.Item(row, 0) = row + 1
				For i = 0 To 3
                    dg_table.Item(row, i + 1) = speed_level(row + 1, i)
					' A fan without an analog output shows a single space instead of its stored
					' byte.
					If AnalogExist(i + 1) = False Then dg_table.Item(row, i + 1) = " "
                    ' Only numeric cells add to the total, so blanked fans are left out; e.g. a
                    ' level of 50 with capacity 20000 adds 50 × 20000 / 100 = 10000.
                    If IsNumeric(dg_table.Item(row, i + 1)) = True Then  dblVerifyVariableFanLevels += speed_level(row + 1, i) * m_objFanAirCapacity.m_sngVarSpeedCapacity(i) / 100
				Next
				dg_table.Item(row, 5) = dblVerifyVariableFanLevels
                dblVerifyVariableFanLevels = 0
			Next
            UpdateHelpArray(dg_table)
		Catch ex As Exception
			Throw
		End Try
	End Sub
	Private Function AnalogExist(ByVal num As Integer) As Boolean
		Dim i As Integer
		' AnalogOutput is read through its default indexer from 1 to AnalogOutCount, and the first
		' entry equal to num returns True.
		For i = 1 To m_objAnalogOutput.AnalogOutCount
            If m_objAnalogOutput(i) = num Then Return True
		Next
		Return False
	End Function
	Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
		If Me.Table_Version = 1 Then UpdateStructVer1(dg_table, dg_display)
	End Sub
	Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
		Dim row As Integer
		Dim i As Integer
		Try
			For row = 0 To m_intTableTotalRows - 1
				For i = 0 To 3
                    ' A blank cell, as set for a fan with no analog output, is saved as 0; CByte
                    ' throws for other non-numeric or out-of-range values.
                    If dg_table.Item(row, i + 1) = " " Then
						Me.speed_level(row + 1, i) = 0
					Else : Me.speed_level(row + 1, i) = CByte(dg_table.Item(row, i + 1))
					End If
				Next
			Next
		Catch ex As Exception
			Throw
		End Try
	End Sub
	Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
		If Me.Table_Version = 1 Then ValueValidationVer1(row_num, col_num, dg_table)
	End Sub
	Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim min_val As Object = 0
        Dim max_val As Object = 100

        Dim dg_value As Object = dg_table.Item(row_num, col_num)
        ' These are the same checks as in CurtainLevels: an empty cell, a non-numeric one or one
        ' failing CheckMinus gets back its help_array value, and an in-range value becomes the new
        ' fallback; there is no Try, so exceptions reach the caller directly.
        If dg_value.ToString() = "" Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        If CheckMinus(dg_value) = False Or IsNumeric(dg_value) = False Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        If CheckMinMaxValue(dg_value, min_val, max_val) = True Then
            help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
        Else
            ' Out of 0 to 100: the bounds are shown and the old value is put back.
            ShowMinMaxMsg(CStr(Language.Item("PPE_Message3")), min_val, max_val)
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
        End If

	End Sub
	Private Sub PaintTunnels()
        ' Any exception, e.g. from a missing Sys_VentilationLevels, is swallowed and stops the
        ' painting.
        Try
            If m_objSys_VentilationLevels.FirstTunnelLevel > 0 Then
                m_structVentPanelProperties.ShowTunnelHelper = True
                ' Level n is grid row n - 1, e.g. FirstTunnelLevel 25 colours rows 24 to 29; zero
                ' or less means no tunnel rows.
                For row = CInt(m_objSys_VentilationLevels.FirstTunnelLevel - 1) To m_intTableTotalRows - 1
                    For column = 0 To m_intTableTotalColumns - 1
                        my_dg.TheDataGrid.Rows(row).HeaderCell.Style.BackColor = System.Drawing.Color.Orchid
                    Next
                Next
            End If
        Catch
        End Try
	End Sub
	Private Sub PaintNatural()
		Try
            If m_objSys_VentilationLevels.FirstNaturalLevel > 0 Then
				m_structVentPanelProperties.ShowNaturalHelper = True
                ' Colours rows FirstNaturalLevel - 1 to LastNaturalLevel - 1; a last level below
                ' the first colours nothing.
                For row = CInt(m_objSys_VentilationLevels.FirstNaturalLevel - 1) To CInt(m_objSys_VentilationLevels.LastNaturalLevel - 1)
                    For column = 0 To m_intTableTotalColumns - 1
                        my_dg.TheDataGrid.Rows(row).HeaderCell.Style.BackColor = System.Drawing.Color.LightGreen
                    Next
                Next
            End If
        Catch
        End Try
	End Sub
End Class
