' Shows the status of up to two emergency backup relays as a read-only grid of seven rows and two
' columns, for table command 78. CopyData unpacks a version-1 record from conv_buf into a private
' structure holding two battery codes, two temperatures, a set value and on/off cycle counts.
' ConvertDataFromStructureToDataTable then writes the captions and values into the grid. Which
' relay rows get values depends on _EmergencyCardsData: with no cards the slot list
' m_intArrayEmergencyCardSlotLocation decides, otherwise the card locations decide. Only
' Table_Version 1 is handled, and other versions leave both the structure and the grid untouched.
Imports SolnoLio
Imports DalnoMex
Public Class EmergencyStatus
    Inherits cPlatinumTable
    ''' <summary>
    ''' Index 0 of Battery and temp feeds grid rows 0 and 3, and index 1 feeds rows 1 and 4.
    ''' </summary>
    Private Structure EmergencyStatus_Struct
        Dim Battery() As Byte
        Dim Cycle_On As Short
        Dim Cycle_Off As Short
        Dim P_Set As Single
        Dim temp() As Single 'Ventilation temperature sensors
        ''' <summary>
        ''' Must run before CopyData, because ReDim(1) gives each array two elements (indices 0 and
        ''' 1), which CopyDataVer1 and the grid code index directly.
        ''' </summary>
        Public Sub Initialize()
            ReDim Battery(1)
            ReDim temp(1)
        End Sub
    End Structure
    Private emerg As EmergencyStatus_Struct
    Private _EmergencyCardsData As Relay_Card_Info
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 78
        emerg.Initialize()
        ' A count of zero makes UpdateDataGridVer1 take the switch-card path until
        ' EmergencyCardsData is assigned.
        _EmergencyCardsData.count = 0
        _ShowColumnsHeader = False
    End Sub
    Public Property EmergencyCardsData
        Get
            Return _EmergencyCardsData
        End Get
        Set(ByVal value)
            _EmergencyCardsData = value
        End Set
    End Property
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If MyBase.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    ''' <summary>
    ''' Offsets are fixed byte positions in conv_buf starting at 1: the two 1-byte battery codes sit
    ''' at 1 and 2, the two 2-byte Shorts at 3 and 5, and the three 4-byte Singles at 7, 11 and 15.
    ''' The record therefore spans bytes 1 to 18.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        Utilities.ElementConverter(conv_buf, emerg.Battery(0), data_direction, 1)
        Utilities.ElementConverter(conv_buf, emerg.Battery(1), data_direction, 2)
        Utilities.ElementConverter(conv_buf, emerg.Cycle_On, data_direction, 3)
        Utilities.ElementConverter(conv_buf, emerg.Cycle_Off, data_direction, 5)
        Utilities.ElementConverter(conv_buf, emerg.P_Set, data_direction, 7)
        Utilities.ElementConverter(conv_buf, emerg.temp(0), data_direction, 11)
        Utilities.ElementConverter(conv_buf, emerg.temp(1), data_direction, 15)
    End Sub
    ''' <summary>
    ''' Any version other than 1 returns the function's default, False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If MyBase.Table_Version = 1 Then
            PrepareGridForDisplay = DisplayDataGridVer1(dg_display)
        Else
        End If
    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True
        ' Uses a one-decimal format for the value cells at (0,1) and (2,1), so 23.46 shows as
        ' 23.5.
        dg_display.CellFormat(0, 1) = "{0:0.0}"
        dg_display.CellFormat(2, 1) = "{0:0.0}"
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        If MyBase.Table_Version = 1 Then
            m_intTableTotalColumns = 2
            m_intTableTotalRows = 7
        End If
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If MyBase.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        Else
        End If
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        ' Row captions come from the language keys PP_Backup_Status_Caption0 to
        ' PP_Backup_Status_Caption6, one key per row.
        For i As Integer = 0 To MyBase.m_intTableTotalRows - 1
            dg_table.AddData(Language("PP_Backup_Status_Caption" & i), i, 0)
        Next
        If _EmergencyCardsData.count = 0 Then
            UpdateDataGrid_withSwitchCard(dg_table)
        Else
            UpdateDataGrid_withPCI(dg_table)
        End If
        ' Rows 2, 5 and 6 are the same on both card paths, so they are written after the branch.
        dg_table.AddData(TempToView(emerg.P_Set, False), 2, 1)
        dg_table.AddData(emerg.Cycle_On, 5, 1)
        dg_table.AddData(emerg.Cycle_Off, 6, 1)
    End Sub
    Private Sub UpdateDataGrid_withPCI(ByRef dg_table As datagridTable)
        Dim RelayLine As Integer
        dg_table.AddData(Language("PP_na"), 0, 1)
        dg_table.AddData(Language("PP_na"), 1, 1)
        dg_table.AddData(Language("PP_na"), 3, 1)
        dg_table.AddData(Language("PP_na"), 4, 1)
        ' For a single card, the location picks the relay: 7 maps to 0, 8 maps to 1, and any other
        ' value keeps RelayLine at its initial 0. With more cards, the card index is used
        ' directly. For example, one card at location 8 puts temp(1) in row 1 and Battery(1) in
        ' row 4, leaving rows 0 and 3 at the n/a text written above.
        For emer_card As Integer = 0 To _EmergencyCardsData.count - 1
            If _EmergencyCardsData.count = 1 Then
                If _EmergencyCardsData.card_location(0) = 7 Then RelayLine = 0
                If _EmergencyCardsData.card_location(0) = 8 Then RelayLine = 1
            Else
                RelayLine = emer_card
            End If
            ' A temperature of exactly 100.0 is shown as dashes instead of a value.
            If emerg.temp(RelayLine) = 100.0 Then
                dg_table.AddData("---", RelayLine, 1)
            Else
                dg_table.AddData(TempToView(emerg.temp(RelayLine), False), RelayLine, 1)
            End If
            ' Battery codes 0, 1 and 2 map to their captions; any other code leaves the cell at
            ' the n/a text written above.
            If emerg.Battery(RelayLine) = 0 Then
                dg_table.AddData(Language("PP_Backup_Status_Batt0"), RelayLine + 3, 1)
            ElseIf emerg.Battery(RelayLine) = 1 Then
                dg_table.AddData(Language("PP_Backup_Status_Batt1"), RelayLine + 3, 1)
            ElseIf emerg.Battery(RelayLine) = 2 Then
                dg_table.AddData(Language("PP_Backup_Status_Batt2"), RelayLine + 3, 1)
            End If
        Next
    End Sub
    Private Sub UpdateDataGrid_withSwitchCard(ByRef dg_table As datagridTable)
        ' With two slot locations both relays are shown. Here a 100.0 temperature shows the n/a
        ' text rather than the dashes used on the PCI path.
        If m_intArrayEmergencyCardSlotLocation.Count = 2 Then
            For emer_card As Integer = 0 To 1
                If emerg.temp(emer_card) = 100.0 Then
                    dg_table.AddData(Language("PP_na"), emer_card, 1)
                Else
                    dg_table.AddData(TempToView(emerg.temp(emer_card), False), emer_card, 1)
                End If
                If emerg.Battery(emer_card) = 0 Then
                    dg_table.AddData(Language("PP_Backup_Status_Batt0"), emer_card + 3, 1)
                ElseIf emerg.Battery(emer_card) = 1 Then
                    dg_table.AddData(Language("PP_Backup_Status_Batt1"), emer_card + 3, 1)
                ElseIf emerg.Battery(emer_card) = 2 Then
                    dg_table.AddData(Language("PP_Backup_Status_Batt2"), emer_card + 3, 1)
                End If
            Next
        Else
            ' True only when exactly one slot is listed and its location is odd. Location 3 (3 Mod
            ' 2 = 1) shows index 0 in rows 0 and 3, while location 4, or no slots at all, takes
            ' the Else branch and shows index 1 in rows 1 and 4.
            Dim second_relay As Boolean = m_intArrayEmergencyCardSlotLocation.Count = 1 AndAlso m_intArrayEmergencyCardSlotLocation(0) Mod 2 <> 0
            If second_relay Then
                If emerg.temp(0) = 100.0 Then
                    dg_table.AddData(Language("PP_na"), 0, 1)
                Else
                    dg_table.AddData(TempToView(emerg.temp(0), False), 0, 1)
                End If
                If emerg.Battery(0) = 0 Then
                    dg_table.AddData(Language("PP_Backup_Status_Batt0"), 3, 1)
                ElseIf emerg.Battery(0) = 1 Then
                    dg_table.AddData(Language("PP_Backup_Status_Batt1"), 3, 1)
                ElseIf emerg.Battery(0) = 2 Then
                    dg_table.AddData(Language("PP_Backup_Status_Batt2"), 3, 1)
                End If
                dg_table.AddData(Language("PP_na"), 1, 1)
                dg_table.AddData(Language("PP_na"), 4, 1)
            Else
                If emerg.temp(1) = 100.0 Then
                    dg_table.AddData(Language("PP_na"), 1, 1)
                Else
                    dg_table.AddData(TempToView(emerg.temp(1), False), 1, 1)
                End If
                If emerg.Battery(1) = 0 Then
                    dg_table.AddData(Language("PP_Backup_Status_Batt0"), 4, 1)
                ElseIf emerg.Battery(1) = 1 Then
                    dg_table.AddData(Language("PP_Backup_Status_Batt1"), 4, 1)
                ElseIf emerg.Battery(1) = 2 Then
                    dg_table.AddData(Language("PP_Backup_Status_Batt2"), 4, 1)
                End If
                dg_table.AddData(Language("PP_na"), 0, 1)
                dg_table.AddData(Language("PP_na"), 3, 1)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Left empty: the grid is set read-only, and no grid edits are copied back into the structure.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)

    End Sub
End Class
