Imports System.Windows.Forms

''' <summary>Contains information regarding the different relay cards, in fixed-positions, or installed in the emergency switch locations.</summary>
Public Class SwitchCards
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' Sixteen card positions: card numbers 1 to 16 are stored at positions 0 to 15.
    ''' </summary>
    Private Const SWITCH_CARDS_MAX_INDEX As Short = 16
    Private switch_cards(SWITCH_CARDS_MAX_INDEX - 1) As Byte

    Public Sub New()
        m_intTableCommandID = 19
        ' The emergency slot list starts empty here; CopyDataVer1 adds slot numbers 7 and 8 to it.
        m_intArrayEmergencyCardSlotLocation.Clear()
    End Sub

    ''' <summary>Returns the switch card type according to the card number (1 to 16).</summary>
    ''' <value>Card number (1 to 16)</value>
    ''' <returns>switch card type (RelayCardType)</returns>
    Default Public ReadOnly Property SwitchCard(ByVal index As Integer) As DalnoMex.RelayCardType
        Get
            ' Outside 1 to 16 the user sees a message box and the result is False converted to the
            ' enum, which is its zero value.
            If index > 0 And index < 17 Then
                Return switch_cards(index - 1)
            Else
                MessageBox.Show("No switch card " & index)
                Return False
            End If
        End Get
    End Property

    ''' <summary>Returns the relay type according to the card number (1 to 16) and relay number (1 to 5).</summary>
    ''' <param name="card_number">switch card number</param>
    ''' <param name="relay_num">relay number 1 to 5</param>
    ''' <returns>Relay type as string
    '''         0 - "no type"
    '''         1 - "reset"
    '''         2 - "date and time"
    '''         3 - "reserved"
    ''' </returns>
    Public ReadOnly Property RelayType(ByVal card_number As Integer, ByVal relay_num As Integer) As String
        Get
            ' card_number is not range checked here; a value outside 1 to 16 throws
            ' IndexOutOfRangeException.
            Select Case switch_cards(card_number - 1)
                Case DalnoMex.RelayCardType.NoCard
                    Return Language("PP_Switch_Card_Type0")
                Case DalnoMex.RelayCardType.ResetCard
                    Return Language("PP_Switch_Card_Type1")
                Case DalnoMex.RelayCardType.DateTimeCard
                    Return Language("PP_Switch_Card_Type2")
                Case DalnoMex.RelayCardType.NA
                    Return Language("PP_Switch_Card_Type3")
                Case DalnoMex.RelayCardType.GeneralCard
                    ' relay_num matters only for a general card: relays 1 and 3 share one text, 2
                    ' and 4 another, 5 a third. Any other relay number, or an unlisted card type,
                    ' falls through to the empty string.
                    Select Case relay_num
                        Case 1, 3 : Return Language("PP_Switch_Card_Type4")
                        Case 2, 4 : Return Language("PP_Switch_Card_Type5")
                        Case 5 : Return Language("PP_Switch_Card_Type6")
                    End Select
            End Select
            Return ""
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        ' Buffer elements are 1-based: element i + 1 fills switch_cards(i), e.g. element 7 fills
        ' switch_cards(6), which is card 7.
        For i As Integer = 0 To SWITCH_CARDS_MAX_INDEX - 1
            DalnoMex.Utilities.ElementConverter(conv_buf, switch_cards(i), data_direction, i + 1)
        Next

        'check if the emergency card location is available for usage
        'if the emergency slot is reserved but a relay card is not installed there, a wrong message if errors is / were displayed in LCD 
        'slots 7 and 8 are optional locations for installation of emergency shutdown card. Card locations 9 to 16 are for switch cards only.
        m_intArrayEmergencyCardSlotLocation.Clear()
        If switch_cards(6) <> DalnoMex.RelayCardType.NA Then
            m_intArrayEmergencyCardSlotLocation.Add(7)
        End If
        If switch_cards(7) <> DalnoMex.RelayCardType.NA Then
            m_intArrayEmergencyCardSlotLocation.Add(8)
        End If
    End Sub


    ''' <summary>
    ''' This function has no Return, so it yields the Boolean default False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
    End Function

    Public Overrides Sub SetRowsAndColsNum()
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
    End Sub

    Public Overrides Sub UpdateStruct( _
            ByRef dg_table As DalnoMex.datagridTable, _
            ByRef dg_display As DalnoMex.datagridDisplay, _
            Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
    End Sub

    Public Function ToArray() As String()
        Dim values(SWITCH_CARDS_MAX_INDEX - 1) As String

        For i As Integer = 0 To SWITCH_CARDS_MAX_INDEX - 1
            ' Each byte becomes its decimal text, e.g. a card type of 4 gives "4"; localized names
            ' come from RelayType instead.
            values(i) = switch_cards(i)
        Next

        Return values
    End Function
End Class
