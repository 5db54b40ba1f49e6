' Edits a 31 by 12 table of byte levels as a 30-row, 13-column grid, and moves the bytes through a
' buffer with CopyData; each public override acts only when Table_Version is 4. SetRowsAndColsNum
' has to run before the grid routines, because their loops are bounded by the counts it sets.
' ConvertDataFromStructureToDataTable copies vc_levels into the grid table, ValueValidation checks
' each edited cell against 0 to 100, and UpdateStruct writes the grid back. Row headers are
' coloured from the natural and tunnel levels of a related Sys_VentilationLevels object.
Option Explicit On

Imports DalnoMex
Imports DalnoMex.Utilities
Imports DalnoMex.DataDirection
Imports System.Windows.Forms

Public Class CurtainLevels
	Inherits SolnoLio.cTable

	Private Const ARRAY_SIZE As Short = 31

	''' <summary>
	''' Grid row r shows array row r + 1 and grid column c shows array column c - 1, so array row 0
	''' is moved only by CopyData and is never shown.
	''' </summary>
	Private vc_levels(30, 11) As Byte   'first index is number in array, second is minimum for 10 variable fan
    Private m_objSys_VentilationLevels As Sys_VentilationLevels
    Private my_dg As New DalnoMex.datagridDisplay


	Public Sub New()
        MyBase.new()
		m_intTableCommandID = 42
		_ShowColumnsHeader = True
		m_strTableName = "Menu_2_3P"
		enable_send_to = True
		m_intRecordSize = 1
	End Sub
	''' <summary>
	''' Related objects are matched by runtime type name; other types are ignored, and a later
	''' object of the same type replaces an earlier one.
	''' </summary>
	Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        	MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        	For i = 0 To _RelatedObjects.Count - 1
			Select Case _RelatedObjects.Item(i).GetType().Name
				Case "Sys_VentilationLevels" : m_objSys_VentilationLevels = DirectCast(_RelatedObjects.Item(i), Sys_VentilationLevels)
			End Select
		Next
        m_structVentPanelProperties.NaturalHelperString = CStr(Language.Item("PP_NaturalLevel"))
        m_structVentPanelProperties.TunnelHelperString = CStr(Language.Item("PP_TunnelLevel"))
	End Sub
	Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
		If Me.Table_Version = 4 Then CopyDataVer4(data_direction)
	End Sub
	Private Sub CopyDataVer4(ByVal data_direction As DataDirection)
		Dim row As Integer					'the row
		Dim column As Integer					'the column
		Dim i	 		As Integer	= 1		'just an increment

            Try
                'Loop through each element in the array
                For row = 0 To 30
                    ' Elements go to ElementConverter row by row, 31 × 12 = 372 calls in all, so
                    ' changing the loop nesting changes the order they are converted in.
                    For column = 0 To 11
                        ElementConverter(conv_buf, vc_levels(row, column), data_direction, i, IsBigEndian)
                    Next
                Next row
            Catch ex As Exception
                Throw
            End Try
	End Sub
	Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
		' For any other version the function ends without a Return and yields False.
		If Me.Table_Version = 4 Then Return DisplayDataGridVer4(dg_display)
	End Function
	Private Function DisplayDataGridVer4(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim counter As Integer		'just a counter
        ' Stored before painting, since PaintNatural and PaintTunnels reach the grid only through
        ' my_dg.
        my_dg = dg_display
        Try
            For counter = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(counter) = DataGridViewContentAlignment.MiddleCenter	'font alignment
                dg_display.TheDataGrid.Columns(counter).HeaderText = CStr(Language.Item("PPE_Curtain_Level" & counter))
                dg_display.ColumnFormat(counter) = "{0:0}"
            Next
            dg_display.TheDataGrid.Columns(0).ReadOnly = True
            dg_display.TheDataGrid.Columns(0).Frozen = True
            dg_display.TheDataGrid.Columns(0).DividerWidth = 3
            ' Natural rows are painted first, so a row that falls in both ranges ends up with the
            ' tunnel colour.
            PaintNatural()
            PaintTunnels()
			Return True
		Catch
			Return False
		End Try
	End Function
	Public Overrides Sub SetRowsAndColsNum()
		If Me.Table_Version = 4 Then
			m_intTableTotalRows = 30
			m_intTableTotalColumns = 13
		End If
	End Sub
	Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
		If Me.Table_Version = 4 Then UpdateDataGridVer4(dg_table)
	End Sub
	Private Sub UpdateDataGridVer4(ByRef dg_table As DalnoMex.datagridTable)
		Dim row As Integer
		Dim column As Integer
		Try
			For row = 0 To m_intTableTotalRows - 1
				dg_table.Item(row, 0) = row + 1
				For column = 1 To m_intTableTotalColumns - 1
					' E.g. grid row 0, column 1 shows vc_levels(1, 0); grid row 29, column 12
					' shows vc_levels(30, 11).
					dg_table.Item(row, column) = vc_levels(row + 1, column - 1)
				Next column
			Next row
            UpdateHelpArray(dg_table)
		Catch ex As Exception
			Throw
		End Try
	End Sub

	Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
		If Me.Table_Version = 4 Then UpdateStructVer4(dg_table, dg_display)
	End Sub
	Private Sub UpdateStructVer4(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
		Dim row As Integer
		Dim column As Integer
		Try
			For row = 0 To m_intTableTotalRows - 1
				For column = 1 To m_intTableTotalColumns - 1
					' CByte throws for non-numeric text or for values outside 0 to 255, and the
					' exception is passed on to the caller.
					Me.vc_levels(row + 1, column - 1) = CByte(dg_table.Item(row, column))
				Next column
			Next row
		Catch ex As Exception
			Throw
		End Try
	End Sub

	Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
		If Me.Table_Version = 4 Then ValueValidationVer4(row_num, col_num, dg_table)
	End Sub
	Private Sub ValueValidationVer4(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
		Dim min_val As Object = 0
		Dim max_val As Object = 100

		Dim dg_value As Object = dg_table.Item(row_num, col_num)
		Try
			' An empty, non-numeric or CheckMinus-failing cell silently gets back the value held
			' for it in help_array; VB's Or evaluates both checks.
			If dg_value.ToString = "" Then
                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
				Exit Sub
            End If
			If CheckMinus(dg_value) = False Or IsNumeric(dg_value) = False Then
                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
				Exit Sub
			End If

			' An in-range value becomes the cell's new fallback; a value outside 0 to 100 shows
			' the bounds and is replaced by the old value.
			If CheckMinMaxValue(dg_value, min_val, max_val) = True Then
                help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
			Else
                ShowMinMaxMsg(CStr(Language.Item("PPE_Message3")), min_val, max_val)
                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
				Exit Sub
			End If
		Catch ex As Exception
			Throw
		End Try
	End Sub
	Private Sub PaintTunnels()
		' Any exception, e.g. when no Sys_VentilationLevels was supplied, is swallowed and stops
		' the painting.
		Try
            If m_objSys_VentilationLevels.FirstTunnelLevel > 0 Then
				m_structVentPanelProperties.ShowTunnelHelper = True
                ' Level n is grid row n - 1, e.g. FirstTunnelLevel 25 colours rows 24 to 29; the
                ' column loop recolours the same row header on each pass.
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
                ' E.g. levels 1 to 5 colour rows 0 to 4; a last level below the first colours
                ' nothing.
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
