' Holds a small byte array of card slot positions for table command 20, exposes some of its bytes
' as card positions, and builds a read-only three-column hardware test summary grid.
' InitializeTable must run first. It takes the six related tables out of the passed list by type
' name, and for table version 2 it enlarges the array from 5 to 7 bytes. CopyData then moves the
' bytes to or from the base-class conversion buffer. ConvertDataFromStructureToDataTable picks a
' version-specific routine that combines the channel bytes with alarm status, digital card,
' pressure, alarm card, relay card and switch card data to fill the grid. Nothing is ever written
' back from the grid.
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex

Public Class InputChannel
    Inherits cPlatinumTable
    ''' <summary>
    ''' An instance field rather than a constant, because InitializeTable raises it to 7 for version
    ''' 2, and CopyData's loop bound reads it, so the loop always matches the current array length.
    ''' </summary>
    Dim ARRAY_SIZE As Int16 = 5

    ''' <summary>
    ''' Created from ARRAY_SIZE when the object is built, giving 5 bytes at indices 0 to 4; for
    ''' version 2 InitializeTable replaces it with a new 7-byte array.
    ''' </summary>
    Private input_channel(ARRAY_SIZE - 1) As Byte

    'Table 31 input channels arrangement and size=5bytes  
    'These values comming from related tables, used in order to know which alarms and switches exist
    'This values should be sent from the SCADA
    'and should be updated for Chromo commands:
    '23 read values from FCC
    '25 read values from RAI

    Private _AlarmStatus As AlarmStatus
    ''' <summary>
    ''' Each of these is set only when InitializeTable receives an object whose runtime type name
    ''' matches. The grid routines read all six, so every one must be supplied before
    ''' ConvertDataFromStructureToDataTable runs.
    ''' </summary>
    Private _DigitalCard As DigitalCard
    Private _PressureTest As PressureTest
    Private _AlarmCards As AlarmCards
    Private _RelayCards As RelayCards
    Private _SwitchCards As SwitchCards

    Public Sub New()
        ' Command identifier 20 is kept in the base-class field; column headers are switched on so
        ' PrepareGridForDisplay's header texts are visible.
        m_intTableCommandID = 20
        _ShowColumnsHeader = True

    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        ' The base call runs first because the loop below reads _RelatedObjects and the version
        ' check reads Table_Version, both of which are base-class members.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i = 0 To _RelatedObjects.Count - 1
            ' Matching uses GetType.Name only, so an object of any other type name is silently
            ' skipped; if two objects share a name, the later one in the list wins.
            Select Case _RelatedObjects(i).GetType.Name
                Case "AlarmStatus"
                    _AlarmStatus = _RelatedObjects(i)
                Case "DigitalCard"
                    _DigitalCard = _RelatedObjects(i)
                Case "PressureTest"
                    _PressureTest = _RelatedObjects(i)
                Case "AlarmCards"
                    _AlarmCards = _RelatedObjects(i)
                Case "RelayCards"
                    _RelayCards = _RelatedObjects(i)
                Case "SwitchCards"
                    _SwitchCards = _RelatedObjects(i)
            End Select

        Next
        ' ReDim without Preserve discards any bytes already loaded, so CopyData must be called
        ' after InitializeTable or the version 2 data would be lost.
        If Me.Table_Version = 2 Then
            ARRAY_SIZE = 7
            ReDim input_channel(ARRAY_SIZE - 1)


        End If

    End Sub
    Public ReadOnly Property analog_input_1_card_position() As CARD_POSITION_IN_SLOT
        Get
            ' Index 0 is the only byte exposed without a version check.
            analog_input_1_card_position = input_channel(0)
        End Get
    End Property
    Public ReadOnly Property analog_input_2_card_position() As CARD_POSITION_IN_SLOT
        Get
            ' Only version 2 reads index 1; every other version reports Card_Not_Exist whatever
            ' that byte holds.
            If Table_Version = 2 Then
                analog_input_2_card_position = input_channel(1)
            Else
                analog_input_2_card_position = CARD_POSITION_IN_SLOT.Card_Not_Exist
            End If

        End Get
    End Property
    Public ReadOnly Property analog_output_card_position() As CARD_POSITION_IN_SLOT
        Get
            ' Note the index order: analog output is byte 3 while digital input is byte 2.
            analog_output_card_position = input_channel(3)
        End Get
    End Property
    Public ReadOnly Property digital_input_card_position() As CARD_POSITION_IN_SLOT
        Get
            digital_input_card_position = input_channel(2)
        End Get
    End Property
    Public ReadOnly Property scale_card_position() As CARD_POSITION_IN_SLOT
        Get
            ' Bytes 5 and 6, present only in version 2, have no property.
            scale_card_position = input_channel(4)
        End Get
    End Property

    Public Overrides Sub CopyData(data_direction As DataDirection)
        For i As Integer = 0 To ARRAY_SIZE - 1
            ' Array element i maps to position i + 1 of conv_buf, so a 5-byte table uses positions
            ' 1 to 5 and version 2 uses 1 to 7; data_direction decides which side is copied into
            ' the other.
            ElementConverter(conv_buf, input_channel(i), data_direction, i + 1)
        Next


    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean


        For i As Integer = 0 To m_intTableTotalColumns - 1
            ' With three columns the header keys are PP_Hardware1, PP_Hardware2 and PP_Hardware3.
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("PP_Hardware" & i + 1)
        Next


        ' Read-only fits the empty UpdateStruct and ValueValidation: grid edits would have nowhere
        ' to go.
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter

        For i As Integer = 0 To 4
            ' Cells (i, 1) for i from 0 to 4 become checkboxes, matching the five status rows that
            ' the update routines fill in column 1 with small flag values.
            dg_display.CellPresentation(i, 1) = New DataGridViewCheckBoxCell

        Next

        Return True

    End Function
    Public Overrides Sub SetRowsAndColsNum()
        ' Ten rows suit versions 1 and 9; version 2 has one more label row. The update routines
        ' use this count to write their labels PP_Test_Hardware0 onward.
        m_intTableTotalRows = 10
        If Table_Version = 2 Then
            m_intTableTotalRows = 11
        End If
        m_intTableTotalColumns = 3
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        'This function change the data showing in the grid, according to the data as it pass from the TP
        If Table_Version = 1 Or Table_Version = 9 Then
            UpdateDataGridVer1(dg_table)
        Else
            UpdateDataGridVer2(dg_table)
        End If

    End Sub
    ''' <summary>
    ''' Column 0 receives the labels, column 1 rows 0 to 4 receive status flags, column 1 rows 5 to
    ''' 9 receive counts, and column 2 rows 6 to 9 receive active counts multiplied by 5.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        ' One slot per switch, index 0 to 15 for switches 1 to 16; a slot that no branch touches
        ' stays 0 and so adds nothing to the totals.
        Dim normally_open(15), normally_close(15), exist_normally_open(15), exist_normally_close(15) As Byte
        Dim esd_normally_open(15), esd_normally_close(15), esd_exist_normally_open(15), esd_exist_normally_close(15) As Byte
        'Row 1 to = 8=Language.GetNumberOfItems("PP_Test_Hardware")
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table.AddData(Language("PP_Test_Hardware" & i), i, 0)
        Next

        ' Rows 0 to 4 are preset to 0, so a row that no channel byte selects still shows 0.
        dg_table.AddData(0, 0, 1)
        dg_table.AddData(0, 1, 1)
        dg_table.AddData(0, 2, 1)
        dg_table.AddData(0, 3, 1)
        dg_table.AddData(0, 4, 1)

        For i As Integer = 1 To 4
            ' Only bytes 1 to 4 are scanned; byte 0 never affects the grid. Code 3 sets row 0 from
            ' alarm entry 59, code 4 sets row 2 from entry 60, and code 5 sets row 3 from entry
            ' 61. Each row shows 0 when the entry equals 1 and 1 otherwise. For example, byte 2 =
            ' 4 with entry 60 = 0 writes 1 to row 2. If two bytes carry the same code, the later
            ' byte overwrites the earlier result.
            Select Case input_channel(i)
                Case 3
                    If _AlarmStatus(59) = 1 Then
                        dg_table.AddData(0, 0, 1)
                    Else
                        dg_table.AddData(1, 0, 1)
                    End If
                    'analog_input_2_alarm
                Case 4
                    If _AlarmStatus(60) = 1 Then
                        dg_table.AddData(0, 2, 1)
                    Else
                        dg_table.AddData(1, 2, 1)
                    End If
                    'digital_input_alarm

                Case 5
                    If _AlarmStatus(61) = 1 Then
                        dg_table.AddData(0, 3, 1)
                    Else
                        dg_table.AddData(1, 3, 1)
                    End If
                    'analog_output_alarm
            End Select
            ' Version 9 also treats code 6 like code 4, so row 2 comes from entry 60; in version 1
            ' a code 6 byte is ignored.
            If (Table_Version = 9 And input_channel(i) = 6) Then
                If _AlarmStatus(60) = 1 Then
                    dg_table.AddData(0, 2, 1)
                Else
                    dg_table.AddData(1, 2, 1)
                End If
                'digital_input_alarm
            End If
        Next
        'Row 2,
        If (_DigitalCard(0) = 1 And _DigitalCard(1) = 0) Then
            ' Row 1 depends on the two digital card flags. With only card 0 present it uses entry
            ' 57, and with only card 1 present it uses entry 58. With both present it shows 0 when
            ' both entries are 1 and 2 otherwise, and with neither present it shows 0. Example:
            ' both cards present, entry 57 = 1 and entry 58 = 0 give 2.
            If _AlarmStatus(57) = 1 Then
                dg_table.AddData(0, 1, 1)
            Else
                dg_table.AddData(1, 1, 1)
            End If
        ElseIf (_DigitalCard(0) = 0 And _DigitalCard(1) = 1) Then
            If _AlarmStatus(58) = 1 Then
                dg_table.AddData(0, 1, 1)
            Else
                dg_table.AddData(1, 1, 1)
            End If
        ElseIf (_DigitalCard(0) = 1 And _DigitalCard(1) = 1) Then
            If (_AlarmStatus(57) = 1 And _AlarmStatus(58) = 1) Then
                dg_table.AddData(0, 1, 1)
            Else
                dg_table.AddData(2, 1, 1)
            End If
        Else
            dg_table.AddData(0, 1, 1)
        End If
        'Row 3
        If _PressureTest.Pressure > 75 Then
            ' Row 4 is 1 only when Pressure is strictly above 75; exactly 75 gives 0.
            dg_table.AddData(1, 4, 1)
        Else
            dg_table.AddData(0, 4, 1)
        End If
        'Row 4
        dg_table.AddData(_AlarmCards.AlarmCard, 5, 1)
        Dim esd, esd_exist, normal, normal_exist As Object
        esd = 0 'Calculate which alarmed card
        esd_exist = 0 'Calculate which alarmed card
        normal = 0 'Calculate which alarmed card
        normal_exist = 0 'Calculate which alarmed card
        Dim alarm_cards, alarm_cards_exist, esd_alarm_card, esd_alarm_card_exist As Integer
        alarm_cards = 0 'Calculate which alarmed cards exist
        alarm_cards_exist = 0 'Calculate which alarmed cards exist
        esd_alarm_card = 0 'Calculate which alarmed cards exist
        esd_alarm_card_exist = 0 'Calculate which alarmed cards exist
        'Row5-8  71-82
        For i As Integer = 1 To 16
            ' Switch i (1 to 16) is classified by its code 1 to 4 together with alarm entry 40 + i
            ' and relay flag i. If the alarm entry is 1 and a relay is present, both flags are 0.
            ' If the entry is 0 and a relay is present, the exist flag is 1 and the active flag is
            ' 1 unless entry 55 + i is 1 or 2. If the entry is 0 and there is no relay, only the
            ' exist flag is 1. Any other combination sets nothing. Example: switch 3 with code 2,
            ' entry 43 = 0, relay 1 and entry 58 = 2 gives exist_normally_close(2) = 1 and
            ' normally_close(2) = 0.
            Select Case _SwitchCards(i)
                Case 1 ' normally close
                    If (_AlarmStatus(40 + i) = 1 And _RelayCards(i) = 1) Then
                        normally_open(i - 1) = 0
                        exist_normally_open(i - 1) = 0
                    ElseIf (_AlarmStatus(40 + i) = 0 And _RelayCards(i) = 1) Then
                        If (_AlarmStatus(55 + i) = 1 Or _AlarmStatus(55 + i) = 2) Then
                            normally_open(i - 1) = 0
                        Else
                            normally_open(i - 1) = 1
                        End If
                        exist_normally_open(i - 1) = 1
                    ElseIf _AlarmStatus(40 + i) = 0 Then
                        exist_normally_open(i - 1) = 1
                    End If
                Case 2 ' normally open
                    If (_AlarmStatus(40 + i) = 1 And _RelayCards(i) = 1) Then
                        normally_close(i - 1) = 0
                        exist_normally_close(i - 1) = 0
                    ElseIf (_AlarmStatus(40 + i) = 0 And _RelayCards(i) = 1) Then
                        If (_AlarmStatus(55 + i) = 1 Or _AlarmStatus(55 + i) = 2) Then
                            normally_close(i - 1) = 0
                        Else
                            normally_close(i - 1) = 1
                        End If
                        exist_normally_close(i - 1) = 1
                    ElseIf _AlarmStatus(40 + i) = 0 Then
                        exist_normally_close(i - 1) = 1
                    End If
                Case 3 ' esd_normally_open
                    If (_AlarmStatus(40 + i) = 1 And _RelayCards(i) = 1) Then
                        esd_normally_close(i - 1) = 0
                        esd_exist_normally_close(i - 1) = 0
                    ElseIf (_AlarmStatus(40 + i) = 0 And _RelayCards(i) = 1) Then
                        ' Code 3 differs from the other codes: with a relay present and entry 40 +
                        ' i at 0, the active flag is set to 1 without checking entry 55 + i.
                        esd_normally_close(i - 1) = 1
                        esd_exist_normally_close(i - 1) = 1
                    ElseIf _AlarmStatus(40 + i) = 0 Then
                        esd_exist_normally_close(i - 1) = 1
                    End If
                Case 4 'esd_normally_close
                    If (_AlarmStatus(40 + i) = 1 And _RelayCards(i) = 1) Then
                        esd_exist_normally_open(i - 1) = 0
                        esd_normally_open(i - 1) = 0
                    ElseIf (_AlarmStatus(40 + i) = 0 And _RelayCards(i) = 1) Then
                        If (_AlarmStatus(55 + i) = 1 Or _AlarmStatus(55 + i) = 2) Then
                            esd_normally_open(i - 1) = 0
                        Else
                            esd_normally_open(i - 1) = 1
                        End If
                        esd_exist_normally_open(i - 1) = 1
                    ElseIf _AlarmStatus(40 + i) = 0 Then
                        esd_exist_normally_open(i - 1) = 1
                    End If
            End Select
        Next
        'Rows 5+9 TOTAL ALARMED CARDS & TOTAL SWITCH NO.=1 EXIST & TOTAL SWITCH NO.=2 EXIST & TOTAL SWITCH NC.=1 EXIST &
        ' TOTAL SWITCH NC.=2 EXIST      & ESD NO.=1 & ESD NO.=2 & ESD NC.=1 & ESD NC.=2
        For i As Integer = 0 To 15
            ' Each total counts flagged switches, so it ranges from 0 to 16. The existence counts
            ' for codes 1, 2, 3 and 4 end up in esd, normal, alarm_cards and esd_alarm_card
            ' respectively, and the active counts in the matching second variable of each pair.
            esd = esd + exist_normally_open(i)
            esd_exist = esd_exist + normally_open(i)
            normal = normal + exist_normally_close(i)
            normal_exist = normal_exist + normally_close(i)
            alarm_cards = alarm_cards + esd_exist_normally_close(i)
            alarm_cards_exist = alarm_cards_exist + esd_normally_close(i)
            esd_alarm_card = esd_alarm_card + esd_exist_normally_open(i)
            esd_alarm_card_exist = esd_alarm_card_exist + esd_normally_open(i)
        Next
        'Adding to the table
        dg_table.AddData(esd_alarm_card, 6, 1)
        ' Rows 6 to 9 of column 1 receive the existence counts for codes 4, 1, 2 and 3, in that
        ' order.
        dg_table.AddData(esd, 7, 1)
        dg_table.AddData(normal, 8, 1)
        dg_table.AddData(alarm_cards, 9, 1)
        'Row 6 TOTAL SWITCH ALARMED .=1 EXIST 1=Cards & =2 EXIST 1=Cards&  TOTAL SWITCH NO.EXIST 1=relay & 2=relay 
        ' & TOTAL SWITCH NC.EXIST 1=relay & 2=relay
        dg_table.AddData(esd_alarm_card_exist * 5, 6, 2)
        ' Column 2 shows each active count multiplied by 5; for example, three active code 1
        ' switches put 15 in row 7.
        dg_table.AddData(esd_exist * 5, 7, 2)
        dg_table.AddData(normal_exist * 5, 8, 2)
        dg_table.AddData(alarm_cards_exist * 5, 9, 2)
    End Sub
    ''' <summary>
    ''' Fills the same rows and columns as UpdateDataGridVer1, with two differences: code 6 is
    ''' handled like code 4 for every version routed here, and the totals use Integer variables
    ''' named after the switch code they count.
    ''' </summary>
    Private Sub UpdateDataGridVer2(ByRef dg_table As DalnoMex.datagridTable)

        Dim normally_open(15), normally_close(15), exist_normally_open(15), exist_normally_close(15) As Byte
        Dim esd_normally_open(15), esd_normally_close(15), esd_exist_normally_open(15), esd_exist_normally_close(15) As Byte

        'Row 1 to = 8=Language.GetNumberOfItems("PP_Test_Hardware")
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' Version 2 sets one extra row, so this loop also writes the label PP_Test_Hardware10
            ' in row 10; no value is written beside it.
            dg_table.AddData(Language("PP_Test_Hardware" & i), i, 0)
        Next

        dg_table.AddData(0, 0, 1)
        dg_table.AddData(0, 1, 1)
        dg_table.AddData(0, 2, 1)
        dg_table.AddData(0, 3, 1)
        dg_table.AddData(0, 4, 1)

        For i As Integer = 1 To 4
            Select Case input_channel(i)
                Case 3
                    If _AlarmStatus(59) = 1 Then
                        dg_table.AddData(0, 0, 1)
                    Else
                        dg_table.AddData(1, 0, 1)
                    End If
                    'analog_input_2_alarm
                Case 4, 6 'analog input 1 - was used D.I
                    ' Codes 4 and 6 both drive row 2 from alarm entry 60, which UpdateDataGridVer1
                    ' does only for version 9.
                    If _AlarmStatus(60) = 1 Then
                        dg_table.AddData(0, 2, 1)
                    Else
                        dg_table.AddData(1, 2, 1)
                    End If
                    'digital_input_alarm

                Case 5
                    If _AlarmStatus(61) = 1 Then
                        dg_table.AddData(0, 3, 1)
                    Else
                        dg_table.AddData(1, 3, 1)
                    End If
                    'analog_output_alarm
            End Select
        Next
        'Row 2,
        If (_DigitalCard(0) = 1 And _DigitalCard(1) = 0) Then
            ' Row 1 follows the same rule as in UpdateDataGridVer1: entry 57, entry 58, or both (0
            ' only when both are 1, else 2), and 0 when neither digital card flag matches.
            If _AlarmStatus(57) = 1 Then
                dg_table.AddData(0, 1, 1)
            Else
                dg_table.AddData(1, 1, 1)
            End If
        ElseIf (_DigitalCard(0) = 0 And _DigitalCard(1) = 1) Then
            If _AlarmStatus(58) = 1 Then
                dg_table.AddData(0, 1, 1)
            Else
                dg_table.AddData(1, 1, 1)
            End If
        ElseIf (_DigitalCard(0) = 1 And _DigitalCard(1) = 1) Then
            If (_AlarmStatus(57) = 1 And _AlarmStatus(58) = 1) Then
                dg_table.AddData(0, 1, 1)
            Else
                dg_table.AddData(2, 1, 1)
            End If
        Else
            dg_table.AddData(0, 1, 1)
        End If
        'Row 3
        If _PressureTest.Pressure > 75 Then
            ' The pressure threshold of 75 is the same strict comparison as in the first layout.
            dg_table.AddData(1, 4, 1)
        Else
            dg_table.AddData(0, 4, 1)
        End If
        'Row 4

        dg_table.AddData(_AlarmCards.AlarmCard, 5, 1)

        'Row5-8  71-82
        Dim switch_no_1, switch_no_2, switch_nc_1, switch_nc_2, esd_no_1, esd_no_2, esd_nc_1, esd_nc_2 As Integer
        switch_no_1 = 0
        switch_no_2 = 0
        switch_nc_1 = 0
        switch_nc_2 = 0
        esd_no_1 = 0
        esd_no_2 = 0
        esd_nc_1 = 0
        esd_nc_2 = 0
        ' Switch classification matches UpdateDataGridVer1 exactly: code 1 fills the normally_open
        ' arrays, code 2 the normally_close arrays, code 3 the esd normally_close arrays with no
        ' entry 55 + i check, and code 4 the esd normally_open arrays.
        For i As Integer = 1 To 16
            Select Case _SwitchCards(i)
                Case 1 ' normally close
                    If (_AlarmStatus(40 + i) = 1 And _RelayCards(i) = 1) Then
                        normally_open(i - 1) = 0
                        exist_normally_open(i - 1) = 0
                    ElseIf (_AlarmStatus(40 + i) = 0 And _RelayCards(i) = 1) Then
                        If (_AlarmStatus(55 + i) = 1 Or _AlarmStatus(55 + i) = 2) Then
                            normally_open(i - 1) = 0
                        Else
                            normally_open(i - 1) = 1
                        End If
                        exist_normally_open(i - 1) = 1
                    ElseIf _AlarmStatus(40 + i) = 0 Then
                        exist_normally_open(i - 1) = 1
                    End If
                Case 2 ' normally open
                    If (_AlarmStatus(40 + i) = 1 And _RelayCards(i) = 1) Then
                        normally_close(i - 1) = 0
                        exist_normally_close(i - 1) = 0
                    ElseIf (_AlarmStatus(40 + i) = 0 And _RelayCards(i) = 1) Then
                        If (_AlarmStatus(55 + i) = 1 Or _AlarmStatus(55 + i) = 2) Then
                            normally_close(i - 1) = 0
                        Else
                            normally_close(i - 1) = 1
                        End If
                        exist_normally_close(i - 1) = 1
                    ElseIf _AlarmStatus(40 + i) = 0 Then
                        exist_normally_close(i - 1) = 1
                    End If
                Case 3 ' esd_normally_open
                    If (_AlarmStatus(40 + i) = 1 And _RelayCards(i) = 1) Then
                        esd_normally_close(i - 1) = 0
                        esd_exist_normally_close(i - 1) = 0
                    ElseIf (_AlarmStatus(40 + i) = 0 And _RelayCards(i) = 1) Then
                        esd_normally_close(i - 1) = 1
                        esd_exist_normally_close(i - 1) = 1
                    ElseIf _AlarmStatus(40 + i) = 0 Then
                        esd_exist_normally_close(i - 1) = 1
                    End If
                Case 4 'esd_normally_close
                    If (_AlarmStatus(40 + i) = 1 And _RelayCards(i) = 1) Then
                        esd_exist_normally_open(i - 1) = 0
                        esd_normally_open(i - 1) = 0
                    ElseIf (_AlarmStatus(40 + i) = 0 And _RelayCards(i) = 1) Then
                        If (_AlarmStatus(55 + i) = 1 Or _AlarmStatus(55 + i) = 2) Then
                            esd_normally_open(i - 1) = 0
                        Else
                            esd_normally_open(i - 1) = 1
                        End If
                        esd_exist_normally_open(i - 1) = 1
                    ElseIf _AlarmStatus(40 + i) = 0 Then
                        esd_exist_normally_open(i - 1) = 1
                    End If
            End Select
        Next

        'Rows 5+9 TOTAL ALARMED CARDS & TOTAL SWITCH NO.=1 EXIST & TOTAL SWITCH NO.=2 EXIST & TOTAL SWITCH NC.=1 EXIST &
        ' TOTAL SWITCH NC.=2 EXIST      & ESD NO.=1 & ESD NO.=2 & ESD NC.=1 & ESD NC.=2

        For i As Integer = 0 To 15
            ' Names ending in _1 sum the existence flags and names ending in _2 sum the active
            ' flags. Note that the esd_no totals come from the code 3 arrays and the esd_nc totals
            ' from the code 4 arrays.
            switch_no_1 = switch_no_1 + exist_normally_open(i)
            switch_no_2 = switch_no_2 + normally_open(i)
            switch_nc_1 = switch_nc_1 + exist_normally_close(i)
            switch_nc_2 = switch_nc_2 + normally_close(i)
            esd_no_1 = esd_no_1 + esd_exist_normally_close(i)
            esd_no_2 = esd_no_2 + esd_normally_close(i)
            esd_nc_1 = esd_nc_1 + esd_exist_normally_open(i)
            esd_nc_2 = esd_nc_2 + esd_normally_open(i)
        Next
        'Adding to the table
        dg_table.AddData(esd_nc_1, 6, 1)
        ' Rows 6 to 9 of column 1 take the existence counts for codes 4, 1, 2 and 3, the same row
        ' order as the first layout.
        dg_table.AddData(switch_no_1, 7, 1)
        dg_table.AddData(switch_nc_1, 8, 1)
        dg_table.AddData(esd_no_1, 9, 1)
        'Row 6 TOTAL SWITCH ALARMED .=1 EXIST 1=Cards & =2 EXIST 1=Cards&  TOTAL SWITCH NO.EXIST 1=relay & 2=relay 
        ' & TOTAL SWITCH NC.EXIST 1=relay & 2=relay
        dg_table.AddData(esd_nc_2 * 5, 6, 2)
        ' Active counts are multiplied by 5 here too; two active code 1 switches give 10 in row 7.
        dg_table.AddData(switch_no_2 * 5, 7, 2)
        dg_table.AddData(switch_nc_2 * 5, 8, 2)
        dg_table.AddData(esd_no_2 * 5, 9, 2)
    End Sub

    ''' <summary>
    ''' Left empty, so edits in the read-only grid never reach input_channel, and AbortTransmit
    ''' keeps its incoming value.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


    End Sub

    ''' <summary>
    ''' Left empty, so no cell value is ever rejected.
    ''' </summary>
    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub

End Class
