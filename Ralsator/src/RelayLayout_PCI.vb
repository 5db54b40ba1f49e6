' Holds the relay layout table: 80 editable slots, each pairing a relay function number with a
' three-bit mode. Records come in two shapes, a byte pair and a 16-bit pair, and Table_Version 8
' selects the wider one. CopyData moves the wider records to or from conv_buf,
' ConvertDataFromStructureToDataTable and UpdateStruct move them to and from the grid, and slot n
' always appears as grid row n - 1. A one-cell secondary grid backed by m_objDtForDownGrid shows
' the relay card type of the row being edited or hovered, recomputed from _RelaysCardInfo.
Option Explicit On
Imports System.Data
Imports System.Runtime.InteropServices

Public Class RelayLayout_PCI
    Inherits SolnoLio.cPlatinumTable
    ''' <summary>
    ''' Record used when Table_Version is not 8: two bytes, no padding.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>   'packing '1' byte each time.
    Protected Structure RelayLayout_Struct
        Dim Func As Byte    'Un2Signed8Bit    'relay num
        Dim Mode As Byte    'Un2Signed8Bit    'unit 1, balon 2, vent 4, all 7
    End Structure

    ''' <summary>
    ''' Record used when Table_Version is 8: two 16-bit fields, 4 bytes with Pack 1, the size the
    ''' constructor stores as m_intRecordSize.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>   'packing '1' byte each time.
    Private Structure RelayLayout_Struct_Ver8
        Dim Func As Short    'Un2Signed16Bit    'relay num
        Dim Mode As Short
        'Mode: UINT16 Held in 2 bytes. Bit0="Unit", Bit1="Balloon", Bit2="Ventilation", Bit2-15:Reserved
    End Structure

    ''' <summary>
    ''' Read when Table_Version is not 8 by Relay, RelayExist, RelayPlace and ToArray.
    ''' </summary>
    Protected P_Relay_Layout(81) As RelayLayout_Struct 'version 0-7
    ''' <summary>
    ''' 82 slots (0 to 81): UpdateStructVer8 writes 10 into slot 0's Func, CopyDataVer8 transfers
    ''' from slot 0 upward, and slot 81 is neither shown nor exported.
    ''' </summary>
    Private P_Relay_Layout_Ver8(81) As RelayLayout_Struct_Ver8 'version 8 and higher


    Private show_table As Boolean = True  'set false if no card is in, so table will not be shown in mainform

    Sub New()

        'set the transmition command that we use to get and set data with the PP
        ' =#50 (Get Relay layout in PCI), #60 in MCI, =#35 in Neonatal
        m_intTableCommandID = 50

        'will the table table col names will be shown (actual names defined in sDisplayTable() 
        _ShowColumnsHeader = True

        ' get size of record 
        m_intRecordSize = Len(P_Relay_Layout_Ver8(1))

        'init the additional data grid
        m_boolShowDownGrid = True
        'init the datatable and assign the data for the downGrid
        m_objDtForDownGrid = New DataTable
        ' One column and one row; the single cell holds the card-type text that UpdateRelayStatus
        ' compares and replaces.
        m_objDtForDownGrid.Columns.Add()
        m_objDtForDownGrid.Rows.Add()

    End Sub

    Default Public ReadOnly Property Relay(ByVal index As Integer) As modConsts.Relays
        Get
            ' Valid indices are 1 to 80 in either array; anything else, including 0 and 81, shows
            ' a message box and returns Relays.NONE.
            If Me.Table_Version = 8 Then
                If index > 0 And index < 81 Then
                    Return P_Relay_Layout_Ver8(index).Func
                Else
                    MessageBox.Show("No relay number " & index)
                    Return modConsts.Relays.NONE
                End If
            Else
                If index > 0 And index < 81 Then
                    Return P_Relay_Layout(index).Func
                Else
                    MessageBox.Show("No relay number " & index)
                    Return modConsts.Relays.NONE
                End If
            End If
        End Get

    End Property
    Public ReadOnly Property RelayExist(ByVal number As Integer) As Boolean
        Get

            If Me.Table_Version = 8 Then
                ' Scans slots 1 to 81 and stops at the first match, skipping slot 0. An unset slot
                ' holds 0, so number 0 matches any slot never filled.
                For i = 1 To 81 Step 1
                    If P_Relay_Layout_Ver8(i).Func = number Then
                        Return True
                    End If
                Next
            Else
                For i = 1 To 81 Step 1
                    If P_Relay_Layout(i).Func = number Then
                        Return True
                    End If
                Next
            End If
            Return False

        End Get
    End Property

    Public ReadOnly Property RelayPlace(ByVal number As Integer) As Integer
        Get
            If Me.Table_Version = 8 Then
                ' Returns the first matching slot from 1 to 81; 0 means not found and cannot be a
                ' slot, since the scan starts at 1.
                For i = 1 To 81 Step 1
                    If P_Relay_Layout_Ver8(i).Func = number Then
                        Return i
                    End If
                Next
            Else
                For i = 1 To 81 Step 1
                    If P_Relay_Layout(i).Func = number Then
                        Return i
                    End If
                Next
            End If
            Return 0
        End Get
    End Property

#Region "continue grid definitions...."

#Region "Secondary Grid properties"

    ''' <summary>
    ''' define the secondary grid properties
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property DownGridProperties() As DalnoMex.GridProperties
        Get
            ' A centered 1x1 grid whose data is the same DataTable object that UpdateRelayStatus
            ' edits.
            Return New DalnoMex.GridProperties With {.TotalColumns = 1,
                                                          .TotalRows = 1,
                                                          .ColumnsAlignment = New List(Of DataGridViewContentAlignment) From {DataGridViewContentAlignment.MiddleCenter},
                                                          .Data = m_objDtForDownGrid}
        End Get
    End Property
    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of DalnoMex.TableGridEventsHandlerDefinition))

        ' UpdateRelayStatus runs after an edit and on mouse entry into a cell, so the secondary
        ' grid follows hovering as well as editing.
        TableGridEventListObject.Add(New DalnoMex.TableGridEventsHandlerDefinition With {.GridEvent = DalnoMex.DataGridViewEvents.CellEndEdit,
                                                                                .EventHandler = AddressOf UpdateRelayStatus,
                                                                                .PerformActionInUpperLevel = False,
                                                                                .ActionToPerform = DalnoMex.ActionToPerformInUpperLevel.None})
        TableGridEventListObject.Add(New DalnoMex.TableGridEventsHandlerDefinition With {.GridEvent = DalnoMex.DataGridViewEvents.CellMouseEnter,
                                                                                .EventHandler = AddressOf UpdateRelayStatus,
                                                                                .PerformActionInUpperLevel = False,
                                                                                .ActionToPerform = DalnoMex.ActionToPerformInUpperLevel.None})
    End Sub
#End Region
#Region "Copy data between array and header structure (CopyData, Update..)"

    'Copy data between array and header structure
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        If Me.Table_Version = 8 Then CopyDataVer8(data_direction)

    End Sub
    Private Sub CopyDataVer8(ByVal data_direction As DalnoMex.DataDirection)
        Dim buf_offset As Integer = 1
        Dim index As Integer = 0

        Try

            ' One pass per 4-byte record, slots from 0 upward: a data size of 324 would give
            ' passes at 1, 5, ..., 321, that is 81 passes for slots 0 to 80. Func goes before Mode
            ' through the shared buf_offset, so field order sets the buffer layout.
            For i = 1 To m_intTotalTableDataSize Step Len(P_Relay_Layout_Ver8(1))

                DalnoMex.Utilities.ElementConverterA(conv_buf, P_Relay_Layout_Ver8(index).Func, data_direction, buf_offset)
                DalnoMex.Utilities.ElementConverterA(conv_buf, P_Relay_Layout_Ver8(index).Mode, data_direction, buf_offset)

                index += 1

            Next i

        Catch ex As Exception
            ' Any exception ends the loop; slots not yet reached keep their previous values.
            MsgBox("error")
        End Try
    End Sub

#End Region

#Region "data grid display (Prepare the presentation grid properties and values.)"
    Private Sub UpdateRelayStatus(ByVal DownGridData As DalnoMex.GridProperties)
        'this function updates the data in the secondary grid
        '!!!!!!!!!!!!!!! this function adds data in the data!!!!!!!!!!!!!!

        'get the modified row num 
        Dim intRow As Integer = DownGridData.EditedCellRow
        Dim objUpDownGridData = New DalnoMex.GridProperties

        Try
            ' Grid row r shows relay r + 1.
            Dim cardType As String = GetCardTypeByRelayNumber(intRow + 1)

            ' The lower grid is refreshed only when the text changes, so hovering within one
            ' card's rows triggers no update.
            If m_objDtForDownGrid.Rows(0).Item(0) <> cardType Then
                m_objDtForDownGrid.Rows(0).Item(0) = cardType
                objUpDownGridData.Data = m_objDtForDownGrid
                m_objUpdateLowerGridMethod(objUpDownGridData)

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, m_strTableCaption)
        End Try
    End Sub
    ''' <summary>
    ''' Each card covers 5 relays. The first card that exists sets the range from its location:
    ''' location 3 gives relays 11 to 15. Every later card that exists sets the range from its own
    ''' location, so with locations 3 and 4 the second card is tested against 16 to 20.
    ''' </summary>
    Protected Function GetCardTypeByRelayNumber(ByVal switch_number As Integer) As String

        Dim min As Integer
        Dim max As Integer
        ' The first match across all entries and their status slots wins; the name comes from the
        ' entry's type, which all its slots share.
        For Each Relay_Card_Info As modConsts.Relay_Card_Info In _RelaysCardInfo
            With Relay_Card_Info
                For i = 0 To .status.Length - 1
                    If .status(i) = modConsts.CARD_STATUS.EXIST Then
                        ' Either branch sets the range from this slot's location alone, e.g.
                        ' location 4 gives 16 to 20.
                        If min = 0 Then
                            min = (.card_location(i) * 5) - 4
                            max = .card_location(i) * 5
                        Else
                            min = (.card_location(i) * 5) - 4
                            max = .card_location(i) * 5
                        End If
                        If DalnoMex.Utilities.CheckMinMaxValue(switch_number, min, max) Then
                            Return Language("RelayCardTypeNames_" & .type.ToString)
                        End If
                    End If
                Next
            End With
        Next
        ' Reached when the relay lies outside every existing card's range or no card is marked
        ' EXIST.
        Return Language("RelayCardTypeNames_NOT_AVIALBLE")

    End Function
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        ' Unlike the other entry points, this does not check Table_Version.
        Return DisplayDataGridVer8(dg_display)

    End Function
    'Display the grid for version 8 and higher:
    Private Function DisplayDataGridVer8(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_R_Layout0") 'pp
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_R_Layout1") 'relay number
        'create the column for "pp" and allow to edit relay number to can change place
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' Volume mode only: columns 2 to 4 become checkbox columns, one per mode bit, with headers
        ' PP_R_Layout2 to PP_R_Layout4.
        If m_enumVentMode = DalnoMex.VentMode.Volume Then
            For i As Integer = 2 To m_intTableTotalColumns - 1
                dg_display.TheDataGrid.Columns(i).HeaderText = Language("PP_R_Layout" & i)
                dg_display.ColumnPresentation(i) = New DataGridViewCheckBoxCell
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next
        End If

        'get the card type for the first relay number
        m_objDtForDownGrid.Rows(0).Item(0) = GetCardTypeByRelayNumber(1)
        ' The secondary cell now holds relay 1's card type, matching row 0 before any hover or
        ' edit.
        Return True

    End Function

    ''' <summary>
    ''' 80 rows for slots 1 to 80; 5 columns in volume mode (row number, relay, three mode bits),
    ''' otherwise 2.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        'set the rows num
        m_intTableTotalRows = 80
        If m_enumVentMode = DalnoMex.VentMode.Volume Then
            'set the cols num
            m_intTableTotalColumns = 5
        Else
            m_intTableTotalColumns = 2
        End If

    End Sub
#End Region

#Region "Copy data between array and presentation grid "

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 8 Then UpdateDataGridVer8(dg_table)
    End Sub

    Private Sub UpdateDataGridVer8(ByRef dg_table As DalnoMex.datagridTable)

        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table.AddData(i + 1, i, 0)
            ' Relay switches on Table_Version, while the mode columns read the version 8 array
            ' directly; this method runs only for version 8.
            dg_table.AddData(GetRelayLanguageString(Relay(i + 1)), i, 1)
            If m_enumVentMode = DalnoMex.VentMode.Volume Then
                ' Each mode bit shows as 0 or 1, so Mode 5 shows 1, 0, 1 in columns 2, 3, 4; the /
                ' divisions yield Doubles.
                dg_table.AddData(P_Relay_Layout_Ver8(i + 1).Mode And 1, i, 2)
                dg_table.AddData((P_Relay_Layout_Ver8(i + 1).Mode And 2) / 2, i, 3)
                dg_table.AddData((P_Relay_Layout_Ver8(i + 1).Mode And 4) / 4, i, 4)
            End If
        Next

        Me.UpdateHelpArray(dg_table)
    End Sub
#End Region

#Region "Set data presentation parameters and copy data between grid and array "


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        'Update the relay layout structure with the given data (from data grid)
        'According to document: SW-PCMS Rev. 1.3 pg. 81

        If Me.Table_Version = 8 Then UpdateStructVer8(dg_table, dg_display)

    End Sub
    Private Sub UpdateStructVer8(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        Dim arrBits(2) As Byte      'To hold all three bits value (00010100)
        ' Slot 0 is rewritten with Func 10 on every update; it lies outside the grid rows but is
        ' still sent by CopyDataVer8.
        P_Relay_Layout_Ver8(0).Func = 10

        For intRowIndex As Integer = 0 To m_intTableTotalRows - 1
            ' Row r writes slot r + 1, the inverse of UpdateDataGridVer8.
            P_Relay_Layout_Ver8(intRowIndex + 1).Func = dg_display.Item(intRowIndex, 1)
            ' Checkbox cells are compared as the text "True", and anything else counts as
            ' unchecked. Outside volume mode, Mode keeps its last loaded value.
            If m_enumVentMode = DalnoMex.VentMode.Volume Then
                If dg_table(intRowIndex, 2, -1) = "True" Then
                    arrBits(0) = 1 '01
                Else
                    arrBits(0) = 0 '00
                End If
                If dg_table(intRowIndex, 3, -1) = "True" Then
                    arrBits(1) = 1 '01
                Else
                    arrBits(1) = 0 '00
                End If
                If dg_table(intRowIndex, 4, -1) = "True" Then
                    arrBits(2) = 1 '01
                Else
                    arrBits(2) = 0 '00
                End If
                ' Unit and Ventilation checked give 1 + 0 + 4 = 5.
                P_Relay_Layout_Ver8(intRowIndex + 1).Mode = arrBits(0) + arrBits(1) * 2 + arrBits(2) * 4
            End If
        Next intRowIndex

    End Sub
    ''' <summary>
    ''' Performs no checks.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub

    Private Sub convert_relays()
        For i = 0 To P_Relay_Layout.Length - 1
            ' Renumbers the byte-layout functions in place across all 82 slots: 0 to 8 stay, 9 to
            ' 32 move up by 8 (9 becomes 17, 32 becomes 40), and 33 and above move up by 32 (33
            ' becomes 65).
            If P_Relay_Layout(i).Func >= 9 And P_Relay_Layout(i).Func <= 32 Then
                P_Relay_Layout(i).Func += 8
            ElseIf P_Relay_Layout(i).Func >= 33 Then
                P_Relay_Layout(i).Func += 32
            End If
        Next
    End Sub
    Public Function ToArray() As String()
        ' 162 strings, Func then Mode for slots 0 to 80, so slot n sits at indices 2n and 2n + 1
        ' in either branch (slot 3 at 6 and 7); slot 81 is left out.
        Dim arr_to_return(161) As String
        Dim value_index As Integer = 0
        For i = 0 To 80
            If Me.Table_Version = 8 Then
                arr_to_return(value_index) = P_Relay_Layout_Ver8(i).Func
                arr_to_return(value_index + 1) = P_Relay_Layout_Ver8(i).Mode
                value_index += 2
                ' Version 8 skips the byte-layout branch below.
                Continue For
            End If
            arr_to_return(value_index) = P_Relay_Layout(i).Func
            value_index += 1
            arr_to_return(value_index) = P_Relay_Layout(i).Mode
            value_index += 1
        Next
        Return arr_to_return
    End Function
    Public Overridable Sub UpdateRelayArray(ByRef relay_array() As Object)
        ' Fills indices 1 to 80 through Relay, so the caller's array needs at least 81 elements;
        ' index 0 keeps its value.
        For i = 1 To 80
            relay_array(i) = Relay(i)
        Next
    End Sub
#End Region

#End Region
End Class
