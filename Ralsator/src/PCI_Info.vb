' Reads a PCI hardware configuration out of a table buffer and shows it as a read-only
' three-column grid of card presence, relay card counts and switch counts. CopyData passes each
' bus field between the buffer and the _PCI structure, then rebuilds two derived lists: a presence
' status for each fixed card, and one entry per relay card type built from the relay card bytes.
' InitializeTable builds the same lists plus slot positions. UpdateDataGridVer1 reads only those
' lists, so they must be rebuilt after _PCI changes and before the grid is filled. A small
' emergency status structure with two-element arrays follows.
Imports DalnoMex

Public Class PCI_Info
    Inherits SolnoLio.cTable

    ''' <summary>
    ''' Used as an inclusive upper bound, so rows 0 through 5 of column 1 get checkbox cells.
    ''' </summary>
    Private ARRAY_SIZE As Short = 5
    Private _PCI As modConsts.PCI
    Private _cardsStatus As New List(Of Object)
    Private _relayCardsInfo As New List(Of Object)
    Private _CardsSlotPosition As New List(Of Object)
    ''' <summary>
    ''' Fixes the order of the four relay card rows written after the status rows of the grid.
    ''' </summary>
    Private _cardOrder() As DalnoMex.SWITCHED_CARD_TYPE = {SWITCHED_CARD_TYPE.EMERGENCY_CARD, _
                                                           SWITCHED_CARD_TYPE.MISC_CARD, _
                                                           SWITCHED_CARD_TYPE.LOW_CURRENT_CARD, _
                                                           SWITCHED_CARD_TYPE.HIGH_CURRENT_CARD}
    ''' <summary>
    ''' Takes the given structure as is; the parameterless base constructor still runs implicitly.
    ''' </summary>
    Public Sub New(ByVal pci As modConsts.PCI)
        _PCI = pci
        Me.m_intTableCommandID = 20
    End Sub
    Public Sub New()
        Call MyBase.New()
        Me.m_intTableCommandID = 20
        ' The parameterless form initialises its own structure instead of receiving one.
        _PCI.init(TableVersion.Release)
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        Call MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' These lists are only filled here and in CopyData; until then CardExist reports NOT_EXIST
        ' and the slot lookup has nothing to index.
        Call UpdateCardsStatus()
        Call UpdateCardsSlotPostion()
        Call ParseRelayCardsInfoFromBuffer()

    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Integer
        ' The same counter n, starting at 1, is handed to every conversion call, so the call order
        ' below decides which buffer position each field meets.
        Dim n As Integer = 1
        Call ElementConverterA(conv_buf, _PCI.LBus.RAIC11(0), data_direction, n)
        Call ElementConverterA(conv_buf, _PCI.LBus.RAIC11(1), data_direction, n)
        Call ElementConverterA(conv_buf, _PCI.LBus.RAOC8, data_direction, n)
        Call ElementConverterA(conv_buf, _PCI.LBus.RDIC8, data_direction, n)
        Call ElementConverterA(conv_buf, _PCI.LBus.RLCC4, data_direction, n)
        Call ElementConverterA(conv_buf, _PCI.LBus.RALC2, data_direction, n)
        Call ElementConverterA(conv_buf, _PCI.LBus.RPS, data_direction, n)
        Call ElementConverterA(conv_buf, _PCI.LBus.BUS, data_direction, n)
        ' Sixteen relay card bytes follow the local bus fields, then the extension card.
        For i = 0 To 15
            Call ElementConverterA(conv_buf, _PCI.IBus.Relays_Cards(i), data_direction, n)
        Next
        Call ElementConverterA(conv_buf, _PCI.IBus.Extension_Card, data_direction, n)

        ' Derived lists are rebuilt after every copy so the grid reflects the new structure; slot
        ' positions are not refreshed here.
        Call UpdateCardsStatus()
        Call ParseRelayCardsInfoFromBuffer()
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim i As Integer

        For i = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("PP_Hardware" & (i + 1))
        Next

        dg_display.TheDataGrid.ReadOnly = True
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        ' ARRAY_SIZE is 5 and the bound is inclusive, giving six checkbox rows.
        For i = 0 To ARRAY_SIZE
            dg_display.CellPresentation(i, 1) = New DataGridViewCheckBoxCell
        Next
        PrepareGridForDisplay = True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalRows = 11
        Me.m_intTableTotalColumns = 3
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        ' Only version 1 and later fill the grid; earlier versions leave it untouched.
        If Me.Table_Version >= 1 Then
            Call UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim j As Short
        Dim i As Short
        Dim status As modConsts.CARD_STATUS
        Dim num_of_cards As Integer
        Dim num_of_switches As Integer

        dg_table.AddData(Language("PP_Test_Hardware0") & " - 1", DalnoMex.increase(j), 0)
        ' A second analog input label row appears only when both analog input flags are set, which
        ' shifts every later label down by one row.
        If Me.NumberOfAnalogInputCards = 2 Then
            dg_table.AddData(Language("PP_Test_Hardware0") & " - 2", DalnoMex.increase(j), 0)
        End If


        ' The label index j - 1 follows the row counter, so the labels keep lining up with rows
        ' whichever analog rows were added.
        For i = j To Me.m_intTableTotalRows - 1
            dg_table.AddData(Language("PP_Test_Hardware" & (j - 1)), DalnoMex.increase(j), 0)
        Next i

        ' Writes statuses 0 through 6 into column 1; the eighth entry, for the extension card, is
        ' not shown. When the loop ends j is 7.
        For j = 0 To 6
            status = _cardsStatus.Item(j)
            dg_table.AddData(status, j, 1)
        Next j

        ' Starting at row 7, each of the four types in _cardOrder gets its card count in column 1
        ' and switch count in column 2, filling rows 7 to 10 of the 11-row table.
        For i = 0 To _cardOrder.Length - 1
            num_of_cards = NumberOfCardsExist(_cardOrder(i))
            num_of_switches = NumberOfSwitches(_cardOrder(i))
            dg_table.AddData(num_of_cards, j, 1)
            dg_table.AddData(num_of_switches, DalnoMex.increase(j), 2)
        Next i
    End Sub

    ''' <summary>
    ''' Left empty; PrepareGridForDisplay makes the grid read-only, so no edited values come back
    ''' into the structure.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
    End Sub

    Public ReadOnly Property NumberOfAnalogInputCards() As Byte
        Get
            ' Counts the two analog input flags, giving 0, 1 or 2.
            NumberOfAnalogInputCards = 0
            If _PCI.LBus.RAIC11(0) Then NumberOfAnalogInputCards += 1
            If _PCI.LBus.RAIC11(1) Then NumberOfAnalogInputCards += 1
        End Get
    End Property

    Private Sub UpdateCardsStatus()
        Dim ex As Exception
        ' Entries are added in a fixed order and CardExist indexes them by CARDS_NAMES value, so
        ' that order is the index mapping. IIf evaluates both branches, and any exception leaves a
        ' partly filled list.
        _cardsStatus.Clear()

        Try
            _cardsStatus.Add(IIf(_PCI.LBus.RAIC11(0) = False, CARD_STATUS.NOT_EXIST, CARD_STATUS.EXIST))
            _cardsStatus.Add(IIf(_PCI.LBus.RAIC11(1) = False, CARD_STATUS.NOT_EXIST, CARD_STATUS.EXIST))
            _cardsStatus.Add(IIf(_PCI.LBus.RDIC8 = False, CARD_STATUS.NOT_EXIST, CARD_STATUS.EXIST))
            _cardsStatus.Add(IIf(_PCI.LBus.RAOC8 = False, CARD_STATUS.NOT_EXIST, CARD_STATUS.EXIST))
            _cardsStatus.Add(IIf(_PCI.LBus.RLCC4 = False, CARD_STATUS.NOT_EXIST, CARD_STATUS.EXIST))
            _cardsStatus.Add(IIf(_PCI.LBus.RPS = False, CARD_STATUS.NOT_EXIST, CARD_STATUS.EXIST))
            _cardsStatus.Add(IIf(_PCI.LBus.RALC2 = False, CARD_STATUS.NOT_EXIST, CARD_STATUS.EXIST))
            _cardsStatus.Add(IIf(_PCI.IBus.Extension_Card = 0, CARD_STATUS.NOT_EXIST, CARD_STATUS.EXIST))

        Catch ex
        End Try
    End Sub

    Private Sub UpdateCardsSlotPostion()
        Dim ex As Exception
        _CardsSlotPosition.Clear()

        Try
            ' When a field is set, the field value itself is stored as the position, except RPS
            ' and RALC2, which always get First_Slot and Seventh_slot.
            _CardsSlotPosition.Add(IIf(_PCI.LBus.RAIC11(0) = False, CARD_POSITION_IN_SLOT.Card_Not_Exist, _PCI.LBus.RAIC11(0)))
            _CardsSlotPosition.Add(IIf(_PCI.LBus.RAIC11(1) = False, CARD_POSITION_IN_SLOT.Card_Not_Exist, _PCI.LBus.RAIC11(1)))
            _CardsSlotPosition.Add(IIf(_PCI.LBus.RDIC8 = False, CARD_POSITION_IN_SLOT.Card_Not_Exist, _PCI.LBus.RDIC8))
            _CardsSlotPosition.Add(IIf(_PCI.LBus.RAOC8 = False, CARD_POSITION_IN_SLOT.Card_Not_Exist, _PCI.LBus.RAOC8))
            _CardsSlotPosition.Add(IIf(_PCI.LBus.RLCC4 = False, CARD_POSITION_IN_SLOT.Card_Not_Exist, _PCI.LBus.RLCC4))
            _CardsSlotPosition.Add(IIf(_PCI.LBus.RPS = False, CARD_POSITION_IN_SLOT.Card_Not_Exist, CARD_POSITION_IN_SLOT.First_Slot))
            _CardsSlotPosition.Add(IIf(_PCI.LBus.RALC2 = False, CARD_POSITION_IN_SLOT.Card_Not_Exist, CARD_POSITION_IN_SLOT.Seventh_slot))
        Catch ex
        End Try
    End Sub

    Private Sub ParseRelayCardsInfoFromBuffer()
        Dim ex As Exception
        Dim i As Short
        Dim relay_card_data As Byte

        _relayCardsInfo.Clear()
        Try
            For i = 0 To _PCI.IBus.Relays_Cards.Length - 1
                relay_card_data = _PCI.IBus.Relays_Cards(i)
                ' Relay card locations are one-based, so the byte at array index 0 is recorded as
                ' location 1.
                Call UpdateRelayCardsInfo(relay_card_data, i + 1)
            Next
        Catch ex
        End Try
    End Sub

    ''' <summary>
    ''' Groups relay cards by type: the low three bits of each byte give the type and bit 7 marks
    ''' the card as connected. For example, &amp;H83 gives type 3, connected, while &amp;H02 gives
    ''' type 2, not connected.
    ''' </summary>
    Private Sub UpdateRelayCardsInfo(ByVal card_data As Byte, ByVal index As Byte)
        Dim temp_relay_card_info As Relay_Card_Info
        Dim assigned As Boolean = False

        temp_relay_card_info.type = CType(card_data And &H7, SWITCHED_CARD_TYPE) 'relay card type
        For i As Short = 0 To _relayCardsInfo.Count - 1
            If DirectCast(_relayCardsInfo.Item(i), Relay_Card_Info).type = temp_relay_card_info.type Then
                If CType(card_data And &H7, Byte) <> 0 Then
                    ' The entry is a value copied out of the list, so it is updated on the copy
                    ' and then written back with RemoveAt and Insert at the same index.
                    temp_relay_card_info = _relayCardsInfo.Item(i)
                    ' ReDim Preserve to count grows each array by one; with count 2 the arrays
                    ' reach three elements, the new card goes at index 2 and count becomes 3.
                    ReDim Preserve temp_relay_card_info.card_location(temp_relay_card_info.count)
                    temp_relay_card_info.card_location(temp_relay_card_info.count) = index


                    ReDim Preserve temp_relay_card_info.status(temp_relay_card_info.count)
                    temp_relay_card_info.status(temp_relay_card_info.count) = CARD_STATUS.EXIST

                    ReDim Preserve temp_relay_card_info.relay_card_conected(temp_relay_card_info.count)
                    ' Masking with &H80 and dividing by 128 yields 1 only when bit 7 is set.
                    temp_relay_card_info.relay_card_conected(temp_relay_card_info.count) = IIf(CDbl(card_data And &H80) / 128 = 1, True, False)
                    temp_relay_card_info.count += 1
                    _relayCardsInfo.RemoveAt(i)
                    _relayCardsInfo.Insert(i, temp_relay_card_info)

                    assigned = True
                End If
            End If
        Next

        ' A type with no matching entry starts a new entry holding one card; bytes whose type is
        ' No_Card are not recorded.
        If (assigned = False) And (temp_relay_card_info.type <> SWITCHED_CARD_TYPE.No_Card) Then
            temp_relay_card_info.count = 1
            ReDim Preserve temp_relay_card_info.card_location(0)
            temp_relay_card_info.card_location(0) = index
            ReDim Preserve temp_relay_card_info.status(0)
            temp_relay_card_info.status(0) = IIf(CType(card_data And &H7, Byte) <> 0, CARD_STATUS.EXIST, CARD_STATUS.NOT_EXIST)
            ReDim Preserve temp_relay_card_info.relay_card_conected(0)
            temp_relay_card_info.relay_card_conected(0) = IIf(CDbl(card_data And &H80) / 128 = 1, True, False)

            _relayCardsInfo.Add(temp_relay_card_info)

        End If
    End Sub

    Private Function NumberOfCardsExist(ByVal relay_card_type As DalnoMex.SWITCHED_CARD_TYPE) As Integer
        Dim it As modConsts.Relay_Card_Info

        ' Returns the count of the first entry of that type, or 0 when no card of that type was
        ' found.
        For Each it In _relayCardsInfo
            If it.type = relay_card_type Then
                Return (it.count)
            End If
        Next
        NumberOfCardsExist = 0
    End Function
    Private Function NumberOfSwitches(ByVal relay_card_type As DalnoMex.SWITCHED_CARD_TYPE) As Integer
        Dim it As modConsts.Relay_Card_Info
        Dim i As Integer
        Dim num_of_switches As Integer = 0

        For Each it In _relayCardsInfo
            If it.type = relay_card_type Then
                ' Counts cards whose connected flag is set and multiplies by 5; for example, three
                ' connected cards of one type give 15 switches.
                For i = 0 To it.status.Length - 1
                    If it.relay_card_conected(i) = True Then
                        num_of_switches += 1
                    End If
                Next
            End If
        Next
        Return num_of_switches * 5
    End Function
    Public ReadOnly Property CardExist(ByVal Card As CARDS_NAMES) As CARD_STATUS
        Get
            ' An empty list, as before any refresh, reports NOT_EXIST instead of failing on the
            ' index.
            If _cardsStatus Is Nothing Then
                Return CARD_STATUS.NOT_EXIST
            End If
            If _cardsStatus.Count = 0 Then
                Return CARD_STATUS.NOT_EXIST
            End If
            Return _cardsStatus.Item(Card)
        End Get
    End Property
    Public ReadOnly Property GetCardsStatusList() As List(Of Object)
        Get
            Return _cardsStatus
        End Get
    End Property
    Public ReadOnly Property GetRelayCardsInfoList() As List(Of Object)
        Get
            Return _relayCardsInfo
        End Get
    End Property
    ''' <summary>
    ''' Returns the first emergency relay card entry as a boxed value, or Nothing when none was
    ''' recorded.
    ''' </summary>
    Public ReadOnly Property EmergencyCardData()
        Get
            For Each card As Relay_Card_Info In _relayCardsInfo
                If card.type = SWITCHED_CARD_TYPE.EMERGENCY_CARD Then
                    Return card
                End If
            Next
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' Indexes the slot list by CARDS_NAMES value; it holds seven entries and is filled only by
    ''' InitializeTable.
    ''' </summary>
    Default Public ReadOnly Property CardSlutPosition(ByVal card As CARDS_NAMES) As CARD_POSITION_IN_SLOT
        Get
            CardSlutPosition = _CardsSlotPosition.Item(card)
        End Get
    End Property
End Class

Friend Structure EmergencyStatus_Struct
    <VBFixedArray(1)> Dim Battery() As Byte
    Dim Cycle_On As Short
    Dim Cycle_Off As Short
    Dim P_Set As Single
    <VBFixedArray(1)> Dim temp() As Single
    ''' <summary>
    ''' The arrays are Nothing until this runs; ReDim to 1 gives each array two elements, indices 0
    ''' and 1.
    ''' </summary>
    Public Sub Initialize()
        ReDim Me.Battery(1)
        ReDim temp(1)
    End Sub
End Structure
