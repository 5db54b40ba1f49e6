' Shows a device's static pressure settings as an editable two-column grid and moves them to and
' from a transfer buffer. The settings fall into three groups: MV, with two low/high target pairs
' and a low and high alarm; tunnel, with one target pair and two alarms; and attic, with one
' target pair. InitializeTable resets the structure and CopyData reads or writes it against
' conv_buf. ConvertDataFromStructureToDataTable turns the structure into rows,
' PrepareGridForDisplay styles them, ValueValidation checks each edit, and UpdateStruct writes the
' grid back. Rows are matched by a fixed key string kept in hidden column 2, and limits depend on
' the configured pressure unit.
Imports DalnoMex
Imports DalnoMex.Utilities
Public Class StaticPressure_Standatd
	Inherits cPlatinumProTable

	''' <summary>
	''' Holds the twelve pressure values. CopyData and UpdateStruct fill it, and
	''' ConvertDataFromStructureToDataTable reads it when building rows.
	''' </summary>
	Private Pressure_Struct As STD_Pressure_Struct
	Private header_rows() As Byte
	''' <summary>
	''' Row indexes of the three group headers, gathered while rows are built and turned into header
	''' rows by PrepareGridForDisplay.
	''' </summary>
	Private header_rows_list As New List(Of Integer)
	''' <summary>
	''' Row indexes of the editable pressure rows, gathered while rows are built so
	''' PrepareGridForDisplay can give each one a unit-dependent number format.
	''' </summary>
	Private Decimal_rows As New List(Of Object)

	Public Sub New()
		' Command ID 41 identifies this table to the base class; the grid's column header is
		' hidden and sending is enabled.
		m_intTableCommandID = 41
		Me._ShowColumnsHeader = False
		enable_send_to = True
	End Sub

	Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
		' Index starts at 1 and is handed to every ElementConverterA call, so this call order
		' fixes the buffer layout for both directions. Both MV low targets come before both MV
		' high targets, unlike the grid order, so reordering these lines changes what goes to or
		' from the device.
		Dim Index As Integer = 1
		ElementConverterA(conv_buf, Pressure_Struct.MV.LowTarget(0), data_direction, Index)
		ElementConverterA(conv_buf, Pressure_Struct.MV.LowTarget(1), data_direction, Index)
		ElementConverterA(conv_buf, Pressure_Struct.MV.HighTarget(0), data_direction, Index)
		ElementConverterA(conv_buf, Pressure_Struct.MV.HighTarget(1), data_direction, Index)
		ElementConverterA(conv_buf, Pressure_Struct.MV.LowAlarm, data_direction, Index)
		ElementConverterA(conv_buf, Pressure_Struct.MV.HighAlarm, data_direction, Index)

		' Tunnel's four values follow the six MV values, and attic's two come last, twelve values
		' in all.
		ElementConverterA(conv_buf, Pressure_Struct.TUNNEL.LowTarget, data_direction, Index)
		ElementConverterA(conv_buf, Pressure_Struct.TUNNEL.HighTarget, data_direction, Index)
		ElementConverterA(conv_buf, Pressure_Struct.TUNNEL.LowAlarm, data_direction, Index)
		ElementConverterA(conv_buf, Pressure_Struct.TUNNEL.HighAlarm, data_direction, Index)

		ElementConverterA(conv_buf, Pressure_Struct.ATTIC.LowTarget, data_direction, Index)
		ElementConverterA(conv_buf, Pressure_Struct.ATTIC.HighTarget, data_direction, Index)
	End Sub

	Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
		MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
		' Runs after the base setup so the structure starts from its initialised state before any
		' data is copied in.
		Pressure_Struct.init()
	End Sub

	Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
		dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
		dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
		' Column 0 holds only translated labels, so the user may not edit it.
		dg_display.TheDataGrid.Columns(0).ReadOnly = True

		Dim i As Integer

		For i = 0 To header_rows_list.Count - 1
			dg_display.SetRowAsHeader(header_rows_list(i), 0)
		Next

		dg_display.ColumnSpecialPresentation(1, "0.000") = Column_Special_Presentation.no_sign_Positive_or_Negative

		' The number of decimals follows the unit. For example, with Mbar a value of 25 shows as
		' "25", with hPa as "25.00", and with the other three units as "25.000".
		For i = 0 To Decimal_rows.Count - 1
			Select Case m_objProgramSetup.PressureUnit
				Case DalnoMex.PressureUnits.inches_WC
					dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0.000}"
				Case DalnoMex.PressureUnits.inches_HG
					dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0.000}"
				Case DalnoMex.PressureUnits.Mbar
					dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0}"
				Case DalnoMex.PressureUnits.Pa
					dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0.000}"
				Case DalnoMex.PressureUnits.hPa
					dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0.00}"
			End Select
			' Attic rows are found by their key in column 2 and always get three decimals,
			' whatever the unit.
			If dg_display(Decimal_rows(i), 2).ToString.Contains("Attic") Then
				dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0.000}"
			End If
		Next

		Return True
	End Function

	Public Overrides Sub SetRowsAndColsNum()
		' Five columns hold the label, value, key and index, but only the first two are shown. The
		' fifteen rows are three headers plus twelve settings.
		m_intTableTotalColumns = 5
		m_intNumberOFColumnsToDisplay = 2
		m_intTableTotalRows = 15
	End Sub

	Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
		Dim i As Integer = 0
		Dim j As Integer = 0
		Dim k As Integer = 0

		With dg_table
			' Each group starts with a header row recorded in header_rows_list. Each setting row
			' then writes the label in column 0, the converted value in column 1 and the key in
			' column 2. The row is recorded in Decimal_rows, and the increase(i) call in column 3
			' also advances i to the next row.
			header_rows_list.Insert(increase(j), i)
			.Item(increase(i), 0, -1) = Language.Item("Static_pressure_STD_MinVentHeader")

			.Item(i, 0, -1) = Language.Item("StaticPressure_FirstLow")
			.Item(i, 1, -1) = PressureToView(Pressure_Struct.MV.LowTarget(0))
			.Item(i, 2, -1) = "StaticPressure_FirstLow"
			Decimal_rows.Insert(increase(k), i)
			.Item(i, 3, -1) = increase(i)

			.Item(i, 0, -1) = Language.Item("StaticPressure_FirstHigh")
			.Item(i, 1, -1) = PressureToView(Pressure_Struct.MV.HighTarget(0))
			.Item(i, 2, -1) = "StaticPressure_FirstHigh"
			Decimal_rows.Insert(increase(k), i)
			.Item(i, 3, -1) = increase(i)

			.Item(i, 0, -1) = Language.Item("StaticPressure_SecondLow")
			.Item(i, 1, -1) = PressureToView(Pressure_Struct.MV.LowTarget(1))
			.Item(i, 2, -1) = "StaticPressure_SecondLow"
			Decimal_rows.Insert(increase(k), i)
			.Item(i, 3, -1) = increase(i)

			.Item(i, 0, -1) = Language.Item("StaticPressure_SecondHigh")
			.Item(i, 1, -1) = PressureToView(Pressure_Struct.MV.HighTarget(1))
			.Item(i, 2, -1) = "StaticPressure_SecondHigh"
			Decimal_rows.Insert(increase(k), i)
			.Item(i, 3, -1) = increase(i)

			.Item(i, 0, -1) = Language.Item("StaticPressure_LowAlarm")
			.Item(i, 1, -1) = PressureToView(Pressure_Struct.MV.LowAlarm)
			.Item(i, 2, -1) = "StaticPressure_LowAlarm_MV"
			Decimal_rows.Insert(increase(k), i)
			.Item(i, 3, -1) = increase(i)

			.Item(i, 0, -1) = Language.Item("StaticPressure_HighAlarm")
			.Item(i, 1, -1) = PressureToView(Pressure_Struct.MV.HighAlarm)
			.Item(i, 2, -1) = "StaticPressure_HighAlarm_MV"
			Decimal_rows.Insert(increase(k), i)
			.Item(i, 3, -1) = increase(i)

			' Tunnel header, positioned right after the six MV setting rows.
			header_rows_list.Insert(increase(j), i)
			.Item(increase(i), 0, -1) = Language.Item("Static_pressure_STD_TunnelVentHeader")

			.Item(i, 0, -1) = Language.Item("StaticPressure_Low")
			.Item(i, 1, -1) = PressureToView(Pressure_Struct.TUNNEL.LowTarget)
			.Item(i, 2, -1) = "StaticPressure_Low_Tunnel"
			Decimal_rows.Insert(increase(k), i)
			.Item(i, 3, -1) = increase(i)

			.Item(i, 0, -1) = Language.Item("StaticPressure_High")
			.Item(i, 1, -1) = PressureToView(Pressure_Struct.TUNNEL.HighTarget)
			.Item(i, 2, -1) = "StaticPressure_High_Tunnel"
			Decimal_rows.Insert(increase(k), i)
			.Item(i, 3, -1) = increase(i)

			.Item(i, 0, -1) = Language.Item("StaticPressure_LowAlarm")
			.Item(i, 1, -1) = PressureToView(Pressure_Struct.TUNNEL.LowAlarm)
			.Item(i, 2, -1) = "StaticPressure_LowAlarm_Tunnel"
			Decimal_rows.Insert(increase(k), i)
			.Item(i, 3, -1) = increase(i)

			.Item(i, 0, -1) = Language.Item("StaticPressure_HighAlarm")
			.Item(i, 1, -1) = PressureToView(Pressure_Struct.TUNNEL.HighAlarm)
			.Item(i, 2, -1) = "StaticPressure_HighAlarm_Tunnel"
			Decimal_rows.Insert(increase(k), i)
			.Item(i, 3, -1) = increase(i)

			' Attic header; its two rows are the last of the fifteen.
			header_rows_list.Insert(increase(j), i)
			.Item(increase(i), 0, -1) = Language.Item("Static_pressure_STD_AtticHeader")

			.Item(i, 0, -1) = Language.Item("StaticPressure_Low")
			.Item(i, 1, -1) = PressureToView(Pressure_Struct.ATTIC.LowTarget)
			.Item(i, 2, -1) = "StaticPressure_Low_Attic"
			Decimal_rows.Insert(increase(k), i)
			.Item(i, 3, -1) = increase(i)

			.Item(i, 0, -1) = Language.Item("StaticPressure_High")
			.Item(i, 1, -1) = PressureToView(Pressure_Struct.ATTIC.HighTarget)
			.Item(i, 2, -1) = "StaticPressure_High_Attic"
			Decimal_rows.Insert(increase(k), i)
			.Item(i, 3, -1) = increase(i)
		End With

		' Runs only after every row is filled, so the base class receives the complete table.
		MyBase.UpdateHelpArray(dg_table)
	End Sub

	Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
		' Rows are looked up by the key strings written into column 2, not by position. Each key
		' here must match its counterpart in ConvertDataFromStructureToDataTable exactly, and
		' PressureToTransmit reverses the PressureToView conversion used when displaying.
		Pressure_Struct.MV.LowTarget(0) = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_FirstLow", 0, 0, Nothing))
		Pressure_Struct.MV.HighTarget(0) = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_FirstHigh", 0, 0, Nothing))
		Pressure_Struct.MV.LowTarget(1) = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_SecondLow", 0, 0, Nothing))
		Pressure_Struct.MV.HighTarget(1) = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_SecondHigh", 0, 0, Nothing))
		Pressure_Struct.MV.LowAlarm = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_LowAlarm_MV", 0, 0, Nothing))
		Pressure_Struct.MV.HighAlarm = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_HighAlarm_MV", 0, 0, Nothing))

		Pressure_Struct.TUNNEL.LowTarget = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_Low_Tunnel", 0, 0, Nothing))
		Pressure_Struct.TUNNEL.HighTarget = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_High_Tunnel", 0, 0, Nothing))
		Pressure_Struct.TUNNEL.LowAlarm = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_LowAlarm_Tunnel", 0, 0, Nothing))
		Pressure_Struct.TUNNEL.HighAlarm = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_HighAlarm_Tunnel", 0, 0, Nothing))

		Pressure_Struct.ATTIC.LowTarget = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_Low_Attic", 0, 0, Nothing))
		Pressure_Struct.ATTIC.HighTarget = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_High_Attic", 0, 0, Nothing))
	End Sub

	' Every class has to check his values and that what
	' we get from the device is match to it unit
	Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
		' help_array holds the last accepted value for each cell, and every rejected edit below is
		' put back from it.
		Dim New_Val As Object = dg_table.Item(row_num, col_num, -1)

		'Check if there is no value
		If New_Val.ToString = String.Empty Then
			dg_table.Item(row_num, col_num, -1) = help_array(row_num, col_num)
			Exit Sub
		End If

		'Check Minus and Numeric value
		If Not CheckMinus(New_Val) Or Not IsNumeric(New_Val) Then
			dg_table.Item(row_num, col_num, -1) = help_array(row_num, col_num)
			Exit Sub
		End If

		Dim min_val As Object = 0
		Dim max_val As Object = 0
		Dim convert_change As Single

		Dim datagg_pr As String = dg_table.Item(row_num, 2, -1)

		' A zero low alarm only raises a warning; the value still goes on through the range check
		' and can be accepted.
		If datagg_pr.Contains("LowAlarm") And New_Val = 0 Then
			MessageBox.Show(Language("PP_MessagePressure0") & vbCrLf & Language("PP_MessagePressure1") & vbCrLf & Language("PP_MessagePressure2") & vbCrLf & Language("PP_MessagePressure3"), m_strTableCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		End If

		'Check Rang
		Select Case m_objProgramSetup.PressureUnit

			Case DalnoMex.PressureUnits.inches_WC
				max_val = 1.021
				min_val = 0
				convert_change = 0.035

				Select Case row_num
					Case 3
						max_val = dg_table.Item(2, col_num, -1)
					Case 5, 10, 13
						min_val = 0.05
					Case 4
						min_val = dg_table.Item(1, col_num, -1)
					Case 8
						max_val = dg_table.Item(7, col_num, -1)
					Case 9
						min_val = dg_table.Item(7, col_num, -1)
				End Select


			Case DalnoMex.PressureUnits.inches_HG
				max_val = 0.41
				min_val = 0
				convert_change = 0.014

				Select Case row_num
					Case 3
						max_val = dg_table.Item(2, col_num, -1)
					Case 5, 10, 13
						min_val = 0.02
					Case 4
						min_val = dg_table.Item(1, col_num, -1)
					Case 8
						max_val = dg_table.Item(7, col_num, -1)
					Case 9
						min_val = dg_table.Item(7, col_num, -1)
				End Select


			Case DalnoMex.PressureUnits.Mbar
				max_val = 102
				min_val = 0
				convert_change = 5

				Select Case row_num
					Case 3
						max_val = dg_table.Item(2, col_num, -1)
					Case 5, 10, 13
						min_val = 5
					Case 4
						min_val = dg_table.Item(1, col_num, -1)
					Case 8
						max_val = dg_table.Item(7, col_num, -1)
					Case 9
						min_val = dg_table.Item(7, col_num, -1)
				End Select

			Case DalnoMex.PressureUnits.Pa
				max_val = 1.041
				min_val = 0
				convert_change = 0.036

				Select Case row_num
					Case 3
						max_val = dg_table.Item(2, col_num, -1)
					Case 5, 10, 13
						min_val = 0.051
					Case 4
						min_val = dg_table.Item(1, col_num, -1)
					Case 8
						max_val = dg_table.Item(7, col_num, -1)
					Case 9
						min_val = dg_table.Item(7, col_num, -1)
				End Select

			Case DalnoMex.PressureUnits.hPa
				max_val = 10.41
				min_val = 0
				convert_change = 0.36

				Select Case row_num
					Case 3
						max_val = dg_table.Item(2, col_num, -1)
					Case 5, 10, 13
						min_val = 0.51
					Case 4
						min_val = dg_table.Item(1, col_num, -1)
					Case 8
						max_val = dg_table.Item(7, col_num, -1)
					Case 9
						min_val = dg_table.Item(7, col_num, -1)
				End Select

		End Select

		' The key decides the final lower bound, and for low targets the upper bound too. For
		' example, in inches_WC with FirstHigh at 0.300, FirstLow may range from 0 to 0.300 -
		' 0.035 = 0.265. With FirstLow at 0.100, FirstHigh must be at least 0.135 and at most the
		' 1.021 ceiling. Because each target pair sits in adjacent rows, row_num + 1 and row_num -
		' 1 reach the partner value.
		Select Case datagg_pr
			Case "StaticPressure_FirstLow", "StaticPressure_SecondLow", "StaticPressure_Low_Tunnel", "StaticPressure_Low_Attic"
				min_val = 0
				max_val = CSng(String.Format("{0:0.000}", dg_table.Item(row_num + 1, col_num, -1) - convert_change))


			Case "StaticPressure_FirstHigh", "StaticPressure_SecondHigh", "StaticPressure_High_Tunnel", "StaticPressure_High_Attic"
				min_val = CSng(String.Format("{0:0.000}", dg_table.Item(row_num - 1, col_num, -1) + convert_change))


			Case Else
				' Alarm rows keep the unit ceiling as their maximum and may go down to 0.
				min_val = 0


		End Select


		' Out-of-range input shows the bounds and is reverted. Accepted input becomes the new
		' fallback in help_array, so later rejections restore it.
		If Not CheckMinMaxValue(New_Val, min_val, max_val) Then
			ShowMinMaxMsg(Language("PB_Message5"), min_val, max_val)

			dg_table.Item(row_num, col_num, -1) = help_array(row_num, col_num)

		Else
			help_array(row_num, col_num) = New_Val
		End If

	End Sub


End Class
