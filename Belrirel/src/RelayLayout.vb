' Keeps the relay layout as 42 RelayLayout_Struct elements, each with Func and Mode, and shows the
' function of relays 1 to 40 in a read-only grid. Below it, a one-cell lower grid shows the relay
' type that SwitchCards reports for the row the user clicks or edits. That cell lives in
' m_objDtForDownGrid and is refreshed by UpdateRelayStatus. InitializeTable must run first to pick
' up SwitchCards, because both DisplayDataGridVer6 and UpdateRelayStatus read it. Only table
' version 6 is handled.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

Public Class RelayLayout
    Inherits cPlatinumTable

    ''' <summary>
    ''' Slot 0 is set to 10 on save, and grid rows map to slots 1 to 40. Slot 41 is reached by
    ''' RelayExist, RelayPlace and, when the data size allows, CopyData, but never by the grid or
    ''' ToArray.
    ''' </summary>
    Private P_Relay_Layout(41) As RelayLayout_Struct

    Private m_objSwitchCards As SwitchCards
    Private m_objInstallSetup As Setup

    Public Sub New()
        m_intTableCommandID = &H3C
        _ShowColumnsHeader = True
        m_strTableName = "Menu_8_2P"

        m_boolShowDownGrid = True

        ' One column and one empty row: the single cell that holds the relay type shown in the
        ' lower grid.
        m_objDtForDownGrid = New DataTable
        m_objDtForDownGrid.Columns.Add()
        m_objDtForDownGrid.Rows.Add(New Object() {})

    End Sub

    Default Public ReadOnly Property Relay(ByVal index As Integer) As Relays
        Get
            ' Valid for 1 to 40; any other index shows a message and returns Relays.NONE instead
            ' of throwing.
            If index > 0 And index <= 40 Then
                Return P_Relay_Layout(index).Func
            Else
                MessageBox.Show("No relay number " & index)
                Return Relays.NONE
            End If

        End Get
    End Property

    Public ReadOnly Property RelayExist(ByVal number As Integer) As Boolean
        Get
            ' Scans slots 1 to 41 for a matching Func; slot 0 is never checked.
            For i As Integer = 1 To 41
                If P_Relay_Layout(i).Func = number Then
                    Return True
                End If
            Next

            Return False
        End Get
    End Property

    Public ReadOnly Property RelayPlace(ByVal number As Integer) As Integer
        Get
            ' Returns the first slot from 1 to 41 whose Func equals number, or 0 when none does.
            ' If slots 3 and 7 both match, it returns 3.
            For i As Integer = 1 To 41
                If P_Relay_Layout(i).Func = number Then
                    Return i
                End If
            Next

            Return 0
        End Get
    End Property

#Region "DownGridTable Commands"
    Public Overrides ReadOnly Property DownGridProperties As DalnoMex.GridProperties
        Get
            ' Built fresh on each read but shares the m_objDtForDownGrid instance, so later
            ' changes to its cell show through.
            Dim down_gp As New DalnoMex.GridProperties

            down_gp.TotalColumns = 1
            down_gp.TotalRows = 1

            down_gp.ColumnsAlignment = New List(Of System.Windows.Forms.DataGridViewContentAlignment)
            down_gp.ColumnsAlignment.Add(DataGridViewContentAlignment.MiddleCenter)

            down_gp.Data = m_objDtForDownGrid

            Return down_gp

        End Get
    End Property

#End Region

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        For Each item In _RelatedObjects
            Select Case item.GetType.Name
                Case "SwitchCards"
                    m_objSwitchCards = item
                Case "Setup"
                    m_objInstallSetup = item
            End Select

        Next


    End Sub

    ''' <summary>
    ''' Both the click and the value-change events on the grid run UpdateRelayStatus locally, and no
    ''' action is passed to the upper level.
    ''' </summary>
    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of TableGridEventsHandlerDefinition))
        Dim new_event_handler As TableGridEventsHandlerDefinition

        new_event_handler = New TableGridEventsHandlerDefinition

        new_event_handler.GridEvent = DataGridViewEvents.CellContentClick
        new_event_handler.EventHandler = AddressOf UpdateRelayStatus
        new_event_handler.PerformActionInUpperLevel = False
        new_event_handler.ActionToPerform = DalnoMex.ActionToPerformInUpperLevel.None

        TableGridEventListObject.Add(new_event_handler)

        new_event_handler = New TableGridEventsHandlerDefinition

        With new_event_handler
            .GridEvent = DataGridViewEvents.CellValueChanged
            .EventHandler = AddressOf UpdateRelayStatus
            .PerformActionInUpperLevel = False
            .ActionToPerform = DalnoMex.ActionToPerformInUpperLevel.None

        End With

        TableGridEventListObject.Add(new_event_handler)


    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case Table_Version

            Case 6
                CopyDataVer6(data_direction)


        End Select
    End Sub

    Private Sub CopyDataVer6(ByVal data_direction As DataDirection)
        Dim i As Integer = 0
        Dim index As Integer = 1

        Dim counter As Integer
        Dim len_per_element As Integer

        ' Len gives the size of one element, so the loop runs once per element that fits in
        ' m_intTotalTableDataSize. It converts Func and then Mode of element i, starting from
        ' element 0.
        len_per_element = Len(P_Relay_Layout(1))

        For counter = 1 To m_intTotalTableDataSize Step len_per_element
            Utilities.ElementConverter(conv_buf, P_Relay_Layout(i).Func, data_direction, index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, P_Relay_Layout(i).Mode, data_direction, index, IsBigEndian)
            i += 1
        Next
    End Sub

    Private Sub UpdateRelayStatus(ByVal DownGridData As GridProperties)

        Dim cGp As GridProperties

        Dim rowN As Integer = DownGridData.EditedCellRow
        cGp = New GridProperties

        Try
            ' Grid rows are grouped five to a SwitchCards row. For zero-based row r, the position
            ' is (r+1) mod 5 with 0 read as 5, and the group is (r+1) \ 5 rounded up. Row 7 gives
            ' group 2, position 3; row 9 gives group 2, position 5.
            Dim reminderN As Integer = (DownGridData.EditedCellRow + 1) Mod 5
            If reminderN = 0 Then reminderN = 5
            rowN = (DownGridData.EditedCellRow + 1) \ 5
            If (DownGridData.EditedCellRow + 1) Mod 5 <> 0 Then rowN += 1

            ' Only a changed type is pushed through m_objUpdateLowerGridMethod, so clicks on
            ' relays of the same type make no call.
            If m_objDtForDownGrid.Rows(0).Item(0) <> m_objSwitchCards.RelayType(rowN, reminderN) Then
                m_objDtForDownGrid.Rows(0).Item(0) = m_objSwitchCards.RelayType(rowN, reminderN)
                cGp.Data = m_objDtForDownGrid
                m_objUpdateLowerGridMethod(cGp)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, m_strTableCaption)
        End Try


    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' For other versions the function ends without a Return, so it yields the default False.
        Select Case Table_Version

            Case 6
                Return DisplayDataGridVer6(dg_display)


        End Select
    End Function

    Private Function DisplayDataGridVer6(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns.Item(0).HeaderText = Language("PPE_Install_Relay0")
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = Language("PPE_Install_Relay1")

        dg_display.TheDataGrid.Columns(0).ReadOnly = True ' actually the grid should be read only

        ' With the whole grid read-only, the lower cell is then seeded from group 1, position 1,
        ' which matches row 0.
        dg_display.TheDataGrid.ReadOnly = True

        'update down format
        m_objDtForDownGrid.Rows(0).Item(0) = m_objSwitchCards.RelayType(1, 1)

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        Select Case Table_Version

            Case 6
                m_intTableTotalColumns = 2
                ' One row for each relay from 1 to 40.
                m_intTableTotalRows = 40

        End Select
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Select Case Table_Version

            Case 6
                UpdateDataGridVer6(dg_table)


        End Select
    End Sub

    Private Sub UpdateDataGridVer6(ByRef dg_table As datagridTable)

        ' Row i shows relay i+1 and its function label; UpdateHelpArray then runs on the filled
        ' table.
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table.AddData(i + 1, i, 0)

            dg_table.AddData(GetRelayLanguageString(Relay(i + 1)), i, 1)

        Next

        UpdateHelpArray(dg_table)

    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Table_Version

            Case 6
                UpdateStructVer6(dg_table, dg_display)


        End Select

    End Sub

    Private Sub UpdateStructVer6(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        P_Relay_Layout(0).Func = 10 'compatibility issues

        ' Row index writes slot index+1 from the display value; slot 41 and every Mode value are
        ' left as they were.
        For index As Integer = 0 To m_intTableTotalRows - 1
            P_Relay_Layout(index + 1).Func = dg_display.Item(index, 1)

        Next

    End Sub

    Public Function ToArray() As String()
        ' 82 strings holding Func then Mode for each of slots 0 to 40, so positions 2 and 3 hold
        ' slot 1; slot 41 is left out.
        Dim retArray As String() = New String(81) {}
        Dim type_index As Integer = 0
        Dim arr_index As Integer = 0

        For i As Integer = 0 To 40
            retArray(type_index) = P_Relay_Layout(arr_index).Func
            type_index += 1
            retArray(type_index) = P_Relay_Layout(arr_index).Mode
            type_index += 1
            arr_index += 1
        Next

        Return retArray

    End Function

    ''' <summary>
    ''' Fills positions 1 to 40 of the caller's array, which must therefore have at least 41
    ''' elements; position 0 is not touched.
    ''' </summary>
    Public Sub UpdateRelayArray(ByRef relay_array() As Object)
        For index As Integer = 1 To 40
            relay_array(index) = Relay(index)
        Next


    End Sub

End Class
