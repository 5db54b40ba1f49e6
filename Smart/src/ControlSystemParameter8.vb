' Holds one controller parameter table as a structure and moves it between a byte buffer, a
' two-column grid of 24 rows and a set of shared variables. Every path is active only when
' Table_Version is 5. CopyDataVer5 reads or writes the fields through conv_buf in a fixed order.
' UpdateDataGridVer5 turns the fields into localized text or numbers for the grid, and
' UpdateStructVer5 reads the edited grid back into the structure and refreshes the shared
' m_byteSmart and related variables that UpdateVariables later hands out. Row numbers link the
' grid setup, the grid fill and the read-back, so all three must change together when a row is
' added or moved.
Option Explicit On

Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex

Partial Public Class ControlSystemParameter8
    Inherits SolnoLio.cSmartTable

    ''' <summary>
    ''' Fields are declared in the same order that CopyDataVer5 converts them. The two curtain
    ''' arrays have no elements until initialize runs.
    ''' </summary>
    Structure System_Par_8_Struct
        Dim Hhour As Byte
        Dim Mminutes As Byte
        Dim Temp_Curve As Byte
        Dim Relay1 As Byte
        Dim Relay2 As Byte
        Dim Relay3 As Byte
        Dim Relay4 As Byte
        Dim Relay6 As Byte
        Dim Relay8 As Byte
        Dim Temp3_In_Out As Byte
        Dim Dig_In_2 As Byte
        Dim Pot As Byte
        Dim Cal_Steps As Byte
        Dim Unit As Byte
        Dim BaudRate As Byte
        Dim History_Res As Byte
        Dim Curt_1() As Short
        Dim Curt_2() As Short
        Dim Empty_House As Byte
        Dim Dummy1 As Byte
        Dim Ana_Output1 As Short
        Dim Ana_Output2 As Short
        Dim Allow_Natural As Byte
        Dim Tunnel_Fan As Byte

        ''' <summary>
        ''' Gives each curtain array two elements, indices 0 and 1. CopyDataVer5, UpdateDataGridVer5
        ''' and UpdateStructVer5 all index these directly, so without this call they would hit a
        ''' Nothing array and throw.
        ''' </summary>
        Public Sub initialize()
            ReDim Curt_1(1)
            ReDim Curt_2(1)
        End Sub
    End Structure
    Dim m_structSystem_Par_8 As System_Par_8_Struct

    Private m_dgt As datagridTable

    Public Sub New()
        ' Runs first so the curtain arrays exist before any copy or grid call touches them.
        m_structSystem_Par_8.initialize()
        m_intTableCommandID = 55
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' Read-only accessors let other code see single fields of the last loaded or edited structure
    ''' without holding the structure itself.
    ''' </summary>
    Public ReadOnly Property mTemp_Curve As Byte
        Get
            Return m_structSystem_Par_8.Temp_Curve
        End Get
    End Property
    Public ReadOnly Property mTemp3_In_Out As Byte
        Get
            Return m_structSystem_Par_8.Temp3_In_Out
        End Get
    End Property
    Public ReadOnly Property mAllow_Natural As Byte
        Get
            Return m_structSystem_Par_8.Allow_Natural
        End Get
    End Property
    ''' <summary>
    ''' Ana_Output1 is a Short, so CByte throws OverflowException if it holds a value below 0 or
    ''' above 255. Values written by UpdateStructVer5 stay in that range because they pass through
    ''' CByte there too.
    ''' </summary>
    Public ReadOnly Property mAnalogOutput1 As Byte
        Get
            Return CByte(m_structSystem_Par_8.Ana_Output1)
        End Get
    End Property
    Public ReadOnly Property mAnalogOutput2 As Byte
        Get
            Return CByte(m_structSystem_Par_8.Ana_Output2)
        End Get
    End Property
    Public ReadOnly Property mRelay1 As Byte
        Get
            Return m_structSystem_Par_8.Relay1
        End Get
    End Property
    Public ReadOnly Property mRelay2 As Byte
        Get
            Return m_structSystem_Par_8.Relay2
        End Get
    End Property
    Public ReadOnly Property mRelay3 As Byte
        Get
            Return m_structSystem_Par_8.Relay3
        End Get
    End Property
    Public ReadOnly Property mRelay4 As Byte
        Get
            Return m_structSystem_Par_8.Relay4
        End Get
    End Property
    Public ReadOnly Property mRelay6 As Byte
        Get
            Return m_structSystem_Par_8.Relay6
        End Get
    End Property
    Public ReadOnly Property mEmptyHouse As Byte
        Get
            Return m_structSystem_Par_8.Empty_House
        End Get
    End Property

    ''' <summary>
    ''' Only version 5 has a layout. For any other version nothing is read or written, and conv_buf
    ''' is left as it is.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 5 Then
            CopyDataVer5(data_direction)
        End If
    End Sub
    ''' <summary>
    ''' Each ElementConverter call moves one field between conv_buf and the structure in the given
    ''' direction, so the sequence of calls is the buffer layout. Reordering, adding or removing a
    ''' call shifts every field after it. The same elem_size of 1 is passed for every field, the
    ''' Short ones included, and IsBigEndian is passed through for byte order.
    ''' </summary>
    Private Sub CopyDataVer5(ByVal data_direction As DataDirection)
        Dim elem_size As Integer
        elem_size = 1
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Hhour, data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Mminutes, data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Temp_Curve, data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Relay1, data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Relay2, data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Relay3, data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Relay4, data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Relay6, data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Relay8, data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Temp3_In_Out, data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Dig_In_2, data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Pot, data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Cal_Steps, data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Unit, data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.BaudRate, data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.History_Res, data_direction, elem_size, IsBigEndian)
        ' The buffer carries the curtain values as Curt_1(0), Curt_1(1), Curt_2(0), Curt_2(1),
        ' while the grid shows them interleaved in rows 19 to 22.
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Curt_1(0), data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Curt_1(1), data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Curt_2(0), data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Curt_2(1), data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Empty_House, data_direction, elem_size, IsBigEndian)
        ' Dummy1 keeps its slot in the buffer even though no grid row shows it.
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Dummy1, data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Ana_Output1, data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Ana_Output2, data_direction, elem_size, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Allow_Natural, data_direction, elem_size, IsBigEndian)

        Utilities.ElementConverter(conv_buf, m_structSystem_Par_8.Tunnel_Fan, data_direction, elem_size, IsBigEndian)
    End Sub


    ''' <summary>
    ''' For other versions this returns True without setting up any rows, cell types or option
    ''' lists.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 5 Then
            Return DisplayDataGridVer5(dg_display)
        Else
            Return True
        End If
    End Function
    Private Function DisplayDataGridVer5(ByRef dg_display As datagridDisplay) As Boolean
        Dim row_index As Byte

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        ' Column 0 holds only the row labels, so values can be edited in column 1 alone.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' Labels come from keys SM_System_Table0 to SM_System_Table23, because SetRowsAndColsNum
        ' sets m_intTableTotalRows to 24. A Byte row_index covers that range.
        For row_index = 0 To m_intTableTotalRows - 1
            dg_display(row_index, 0) = CStr(Language("SM_System_Table" & CStr(row_index)))
        Next row_index

        ' Rows 17 (Unit) and 18 (BaudRate) are display only. UpdateStructVer5 never reads them
        ' back, so the structure keeps the values last copied from the buffer.
        dg_display.TheDataGrid.Rows(17).Cells(1).ReadOnly = True
        dg_display.TheDataGrid.Rows(18).Cells(1).ReadOnly = True

        ' Rows 0 to 13, 15 and 23 become drop-down cells. Row 14 (Cal_Steps), row 16 (time) and
        ' rows 19 to 22 (curtain values) stay plain cells.
        For row_index = 0 To 13
            dg_display.CellPresentation(row_index, 1) = New Windows.Forms.DataGridViewComboBoxCell
        Next row_index
        dg_display.CellPresentation(15, 1) = New Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(23, 1) = New Windows.Forms.DataGridViewComboBoxCell

        ' Each row's option entries are listed in the same order as the value-to-text mapping in
        ' UpdateDataGridVer5. For example, Temp_Curve 2 shows SM_Curve_Point2, the third entry
        ' here.
        dg_display.ComboCellList(0, 1) = Language("SM_Curve_Point0")
        dg_display.ComboCellList(0, 1) = Language("SM_Curve_Point1")
        dg_display.ComboCellList(0, 1) = Language("SM_Curve_Point2")


        dg_display.ComboCellList(1, 1) = Language("SM_Temp_Sys0")
        dg_display.ComboCellList(1, 1) = Language("SM_Temp_Sys1")

        dg_display.ComboCellList(2, 1) = Language("SM_NO_YES0")
        dg_display.ComboCellList(2, 1) = Language("SM_NO_YES1")


        ' m_boolIsTriac picks the option set here, and UpdateDataGridVer5 tests the same flag for
        ' rows 3 and 10. The triac set has ten tunnel-fan options and the other set has nine.
        If m_boolIsTriac Then
            dg_display.ComboCellList(3, 1) = Language("SM_Tunnel_Fan_Triac0")
            dg_display.ComboCellList(3, 1) = Language("SM_Tunnel_Fan_Triac1")
            dg_display.ComboCellList(3, 1) = Language("SM_Tunnel_Fan_Triac2")
            dg_display.ComboCellList(3, 1) = Language("SM_Tunnel_Fan_Triac3")
            dg_display.ComboCellList(3, 1) = Language("SM_Tunnel_Fan_Triac4")
            dg_display.ComboCellList(3, 1) = Language("SM_Tunnel_Fan_Triac5")
            dg_display.ComboCellList(3, 1) = Language("SM_Tunnel_Fan_Triac6")
            dg_display.ComboCellList(3, 1) = Language("SM_Tunnel_Fan_Triac7")
            dg_display.ComboCellList(3, 1) = Language("SM_Tunnel_Fan_Triac8")
            dg_display.ComboCellList(3, 1) = Language("SM_Tunnel_Fan_Triac9")
        Else
            dg_display.ComboCellList(3, 1) = Language("SM_Tunnel_Fan0")
            dg_display.ComboCellList(3, 1) = Language("SM_Tunnel_Fan1")
            dg_display.ComboCellList(3, 1) = Language("SM_Tunnel_Fan2")
            dg_display.ComboCellList(3, 1) = Language("SM_Tunnel_Fan3")
            dg_display.ComboCellList(3, 1) = Language("SM_Tunnel_Fan4")
            dg_display.ComboCellList(3, 1) = Language("SM_Tunnel_Fan5")
            dg_display.ComboCellList(3, 1) = Language("SM_Tunnel_Fan6")
            dg_display.ComboCellList(3, 1) = Language("SM_Tunnel_Fan7")
            dg_display.ComboCellList(3, 1) = Language("SM_Tunnel_Fan8")
        End If

        ' Relay option keys are not in numeric order. For row 4, value 0 maps to SM_Relay0, 1 to
        ' SM_Relay7 and 2 to SM_Relay1, matching the Select Case on Relay1.
        dg_display.ComboCellList(4, 1) = Language("SM_Relay0")
        dg_display.ComboCellList(4, 1) = Language("SM_Relay7")
        dg_display.ComboCellList(4, 1) = Language("SM_Relay1")

        dg_display.ComboCellList(5, 1) = Language("SM_Relay0")
        dg_display.ComboCellList(5, 1) = Language("SM_Relay8")
        dg_display.ComboCellList(5, 1) = Language("SM_Relay2")
        dg_display.ComboCellList(5, 1) = Language("SM_Relay10")

        dg_display.ComboCellList(6, 1) = Language("SM_Relay0")
        dg_display.ComboCellList(6, 1) = Language("SM_Relay9")
        dg_display.ComboCellList(6, 1) = Language("SM_Relay4")

        dg_display.ComboCellList(7, 1) = Language("SM_Relay0")
        dg_display.ComboCellList(7, 1) = Language("SM_Relay12")
        dg_display.ComboCellList(7, 1) = Language("SM_Relay5")

        dg_display.ComboCellList(8, 1) = Language("SM_Relay0")
        dg_display.ComboCellList(8, 1) = Language("SM_Relay13")
        dg_display.ComboCellList(8, 1) = Language("SM_Relay3")
        dg_display.ComboCellList(8, 1) = Language("SM_Relay11")

        dg_display.ComboCellList(9, 1) = Language("SM_Relay0")
        dg_display.ComboCellList(9, 1) = Language("SM_Relay14")

        If m_boolIsTriac Then
            dg_display.ComboCellList(10, 1) = Language("SM_Analog1_Out_Triac0")
            dg_display.ComboCellList(10, 1) = Language("SM_Analog1_Out_Triac1")
            dg_display.ComboCellList(10, 1) = Language("SM_Analog1_Out_Triac2")
        Else
            dg_display.ComboCellList(10, 1) = Language("SM_Analog1_Out0")
            dg_display.ComboCellList(10, 1) = Language("SM_Analog1_Out1")
            dg_display.ComboCellList(10, 1) = Language("SM_Analog1_Out2")
        End If

        dg_display.ComboCellList(11, 1) = Language("SM_Analog2_Out0")
        dg_display.ComboCellList(11, 1) = Language("SM_Analog2_Out1")

        dg_display.ComboCellList(12, 1) = Language("SM_Digital0")
        dg_display.ComboCellList(12, 1) = Language("SM_Digital1")

        dg_display.ComboCellList(13, 1) = Language("SM_Pot0")
        dg_display.ComboCellList(13, 1) = Language("SM_Pot1")
        dg_display.ComboCellList(13, 1) = Language("SM_Pot2")
        dg_display.ComboCellList(13, 1) = Language("SM_Pot3")

        dg_display.ComboCellList(15, 1) = Language("SM_Hist_Res0")
        dg_display.ComboCellList(15, 1) = Language("SM_Hist_Res1")
        dg_display.ComboCellList(15, 1) = Language("SM_Hist_Res2")
        dg_display.ComboCellList(15, 1) = Language("SM_Hist_Res3")
        dg_display.ComboCellList(15, 1) = Language("SM_Hist_Res4")
        dg_display.ComboCellList(15, 1) = Language("SM_Hist_Res5")
        dg_display.ComboCellList(15, 1) = Language("SM_Hist_Res6")
        dg_display.ComboCellList(15, 1) = Language("SM_Hist_Res7")

        ' Row 16 holds the time as text such as 07:05, built in UpdateDataGridVer5.
        dg_display.CellFormat(16, 1) = "{0:00:00}"

        dg_display.ComboCellList(23, 1) = Language("SM_NO_YES0")
        dg_display.ComboCellList(23, 1) = Language("SM_NO_YES1")

        Return True
    End Function

    ''' <summary>
    ''' The label loop and the hard-coded row numbers in DisplayDataGridVer5 depend on these counts
    ''' of 24 rows and 2 columns.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 24
    End Sub
    ''' <summary>
    ''' Only version 5 fills the grid. Other versions leave dg_table unchanged.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 5 Then
            UpdateDataGridVer5(dg_table)
        End If
    End Sub
    Private Sub UpdateDataGridVer5(ByRef dg_table As datagridTable)
        ' Most option rows build a language key by appending the stored number. For example,
        ' Temp_Curve 1 looks up SM_Curve_Point1.
        dg_table.AddData(Language.Item("SM_Curve_Point" & CStr(m_structSystem_Par_8.Temp_Curve)), 0, 1)
        dg_table.AddData(Language.Item("SM_Temp_Sys" & CStr(m_structSystem_Par_8.Temp3_In_Out)), 1, 1)
        dg_table.AddData(Language.Item("SM_NO_YES" & CStr(m_structSystem_Par_8.Allow_Natural)), 2, 1)
        If m_boolIsTriac Then
            dg_table.AddData(Language.Item("SM_Tunnel_Fan_Triac" & CStr(m_structSystem_Par_8.Tunnel_Fan)), 3, 1)
        Else
            dg_table.AddData(Language.Item("SM_Tunnel_Fan" & CStr(m_structSystem_Par_8.Tunnel_Fan)), 3, 1)
        End If
        ' Relay keys are not consecutive, so each relay value is mapped through Select Case. A
        ' value outside the listed cases adds nothing for that row.
        Select Case m_structSystem_Par_8.Relay1
            Case 0
                dg_table.AddData(Language.Item("SM_Relay0"), 4, 1)
            Case 1
                dg_table.AddData(Language.Item("SM_Relay7"), 4, 1)
            Case 2
                dg_table.AddData(Language.Item("SM_Relay1"), 4, 1)
        End Select
        Select Case m_structSystem_Par_8.Relay2
            Case 0
                dg_table.AddData(Language.Item("SM_Relay0"), 5, 1)
            Case 1
                dg_table.AddData(Language.Item("SM_Relay8"), 5, 1)
            Case 2
                dg_table.AddData(Language.Item("SM_Relay2"), 5, 1)
            Case 3
                dg_table.AddData(Language.Item("SM_Relay10"), 5, 1)
        End Select
        Select Case m_structSystem_Par_8.Relay3
            Case 0
                dg_table.AddData(Language.Item("SM_Relay0"), 6, 1)
            Case 1
                dg_table.AddData(Language.Item("SM_Relay9"), 6, 1)
            Case 2
                dg_table.AddData(Language.Item("SM_Relay4"), 6, 1)
        End Select
        Select Case m_structSystem_Par_8.Relay4
            Case 0
                dg_table.AddData(Language.Item("SM_Relay0"), 7, 1)
            Case 1
                dg_table.AddData(Language.Item("SM_Relay12"), 7, 1)
            Case 2
                dg_table.AddData(Language.Item("SM_Relay5"), 7, 1)
        End Select
        Select Case m_structSystem_Par_8.Relay6
            Case 0
                dg_table.AddData(Language.Item("SM_Relay0"), 8, 1)
            Case 1
                dg_table.AddData(Language.Item("SM_Relay13"), 8, 1)
            Case 2
                dg_table.AddData(Language.Item("SM_Relay3"), 8, 1)
            Case 3
                dg_table.AddData(Language.Item("SM_Relay11"), 8, 1)
        End Select
        Select Case m_structSystem_Par_8.Relay8
            Case 0
                dg_table.AddData(Language.Item("SM_Relay0"), 9, 1)
            Case 1
                dg_table.AddData(Language.Item("SM_Relay14"), 9, 1)
        End Select
        If m_boolIsTriac Then
            dg_table.AddData(Language.Item("SM_Analog1_Out_Triac" & CStr(m_structSystem_Par_8.Ana_Output1)), 10, 1)
        Else
            dg_table.AddData(Language.Item("SM_Analog1_Out" & CStr(m_structSystem_Par_8.Ana_Output1)), 10, 1)
        End If
        dg_table.AddData(Language.Item("SM_Analog2_Out" & CStr(m_structSystem_Par_8.Ana_Output2)), 11, 1)
        dg_table.AddData(Language.Item("SM_Digital" & CStr(m_structSystem_Par_8.Dig_In_2)), 12, 1)
        dg_table.AddData(Language.Item("SM_Pot" & CStr(m_structSystem_Par_8.Pot)), 13, 1)
        ' Cal_Steps and Unit are shown as raw numbers rather than looked up as language keys.
        dg_table.AddData((m_structSystem_Par_8.Cal_Steps), 14, 1)
        dg_table.AddData(Language.Item("SM_Hist_Res" & CStr(m_structSystem_Par_8.History_Res)), 15, 1)
        ' Hour and minutes are zero-padded and joined, so Hhour 7 and Mminutes 5 give 07:05.
        ' UpdateStructVer5 splits this two-digit form with Left and Right.
        dg_table.AddData(String.Format("{0:00}", m_structSystem_Par_8.Hhour) + ":" + String.Format("{0:00}", m_structSystem_Par_8.Mminutes), 16, 1)
        dg_table.AddData((m_structSystem_Par_8.Unit), 17, 1)
        dg_table.AddData(Language.Item("SM_Baud_Rate" & CStr(m_structSystem_Par_8.BaudRate)), 18, 1)
        ' The curtain rows interleave the arrays: row 19 is Curt_1(0), 20 is Curt_2(0), 21 is
        ' Curt_1(1) and 22 is Curt_2(1). UpdateStructVer5 reads them back from the same rows.
        dg_table.AddData(m_structSystem_Par_8.Curt_1(0), 19, 1)
        dg_table.AddData(m_structSystem_Par_8.Curt_2(0), 20, 1)
        dg_table.AddData(m_structSystem_Par_8.Curt_1(1), 21, 1)
        dg_table.AddData(m_structSystem_Par_8.Curt_2(1), 22, 1)
        dg_table.AddData(Language.Item("SM_NO_YES" & CStr(m_structSystem_Par_8.Empty_House)), 23, 1)

        ' Help data is refreshed only after all rows are filled.
        UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' AbortTransmit is never touched here, so callers get back the value they passed in. Only
    ''' version 5 updates the structure.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 5 Then
            UpdateStructVer5(dg_table, dg_display)
        End If
    End Sub

    ''' <summary>
    ''' Each row's cell value goes through CByte, so every such cell must hold a value convertible
    ''' to 0 to 255. Otherwise CByte throws, and the fields after that row keep their old values
    ''' while the earlier ones are already changed.
    ''' </summary>
    Private Sub UpdateStructVer5(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        m_structSystem_Par_8.Temp_Curve = CByte(dg_display(0, 1))
        m_structSystem_Par_8.Temp3_In_Out = CByte(dg_display(1, 1))
        m_structSystem_Par_8.Allow_Natural = CByte(dg_display(2, 1))
        m_structSystem_Par_8.Tunnel_Fan = CByte(dg_display(3, 1))

        m_structSystem_Par_8.Relay1 = CByte(dg_display(4, 1))
        m_structSystem_Par_8.Relay2 = CByte(dg_display(5, 1))
        m_structSystem_Par_8.Relay3 = CByte(dg_display(6, 1))
        m_structSystem_Par_8.Relay4 = CByte(dg_display(7, 1))
        m_structSystem_Par_8.Relay6 = CByte(dg_display(8, 1))
        m_structSystem_Par_8.Relay8 = CByte(dg_display(9, 1))
        ' Ana_Output1 and Ana_Output2 are Shorts, but they are filled through CByte, so they stay
        ' within 0 to 255.
        m_structSystem_Par_8.Ana_Output1 = CByte(dg_display(10, 1))
        m_structSystem_Par_8.Ana_Output2 = CByte(dg_display(11, 1))
        m_structSystem_Par_8.Dig_In_2 = CByte(dg_display(12, 1))

        m_structSystem_Par_8.Pot = CByte(dg_display(13, 1))
        m_structSystem_Par_8.Cal_Steps = CByte(dg_display(14, 1))
        m_structSystem_Par_8.History_Res = CByte(dg_display(15, 1))
        ' Time splitting expects the HH:MM text from UpdateDataGridVer5: 07:05 gives 07 from Left
        ' and 05 from Right. A one-digit hour such as 7:05 yields "7:" and makes CByte throw.
        m_structSystem_Par_8.Hhour = CByte(Left(CStr(dg_display(16, 1)), 2))
        m_structSystem_Par_8.Mminutes = CByte(Right(CStr(dg_display(16, 1)), 2))
        ' Short.Parse throws FormatException on non-numeric text and OverflowException outside
        ' -32768 to 32767.
        m_structSystem_Par_8.Curt_1(0) = Short.Parse(dg_display(19, 1))
        m_structSystem_Par_8.Curt_2(0) = Short.Parse(dg_display(20, 1))
        m_structSystem_Par_8.Curt_1(1) = Short.Parse(dg_display(21, 1))
        m_structSystem_Par_8.Curt_2(1) = Short.Parse(dg_display(22, 1))
        m_structSystem_Par_8.Empty_House = CByte(dg_display(23, 1))

        'Updating global variables
        m_byteSmartRelay1 = m_structSystem_Par_8.Relay1
        ' Relay8 and Tunnel_Fan get no shared copy. Only the fields copied here reach
        ' UpdateVariables.
        m_byteSmartRelay2 = m_structSystem_Par_8.Relay2
        m_byteSmartRelay3 = m_structSystem_Par_8.Relay3
        m_byteSmartRelay4 = m_structSystem_Par_8.Relay4
        m_byteSmartRelay6 = m_structSystem_Par_8.Relay6
        m_byteAllowNatural = m_structSystem_Par_8.Allow_Natural
        m_int16Analogoutput1 = m_structSystem_Par_8.Ana_Output1
        m_int16Analogoutput2 = m_structSystem_Par_8.Ana_Output2
        m_byteSmartEmptyHouse = m_structSystem_Par_8.Empty_House
        m_enumSmartCurve = m_structSystem_Par_8.Temp_Curve
    End Sub
    ''' <summary>
    ''' Appends ten values in a fixed order: relays 1, 2, 3, 4 and 6, allow-natural, both analog
    ''' outputs, empty house, then the curve. Code that reads the list by position depends on this
    ''' order. The values are the ones last set by UpdateStructVer5, not read from the structure at
    ''' this point.
    ''' </summary>
    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        VariablesList.Add(m_byteSmartRelay1)
        VariablesList.Add(m_byteSmartRelay2)
        VariablesList.Add(m_byteSmartRelay3)
        VariablesList.Add(m_byteSmartRelay4)
        VariablesList.Add(m_byteSmartRelay6)
        VariablesList.Add(m_byteAllowNatural)
        VariablesList.Add(m_int16Analogoutput1)
        VariablesList.Add(m_int16Analogoutput2)
        VariablesList.Add(m_byteSmartEmptyHouse)
        VariablesList.Add(m_enumSmartCurve)
    End Sub
    ''' <summary>
    ''' Delegates to ValueValidationVer5 for version 5 only. Other versions skip validation.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 5 Then
            ValueValidationVer5(row_num, col_num, dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Returns True without reading file_path or changing dg_table.
    ''' </summary>
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Return True
    End Function

    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub

End Class
