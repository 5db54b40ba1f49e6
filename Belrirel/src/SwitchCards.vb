''' <summary>
''' Keeps eight switch-card type codes for table command 21, copied byte for byte to or from
''' conv_buf when Table_Version is 1. The properties read those codes: a 1-based indexer returns a
''' code as RelayCardType, and EmergencyCardExist checks the last two cards for code 4. RelayType
''' turns a code into display text, and ToArray returns the codes as strings.
''' </summary>
Public Class SwitchCards
    Inherits SolnoLio.cTable

    Public Sub New()
        m_intTableCommandID = 21
    End Sub
    Private switch_cards(7) As Byte
    Default ReadOnly Property SwitchCard(ByVal index As Integer) As DalnoMex.RelayCardType
        Get
            ' Card numbers 1 to 8 map to slots 0 to 7; any other number shows a message box and
            ' returns 0.
            If index > 0 And index < 9 Then
                Return switch_cards(index - 1)
            Else
                MessageBox.Show("No switch card " & index)
                Return 0
            End If
        End Get
    End Property
    ReadOnly Property EmergencyCardExist As Boolean
        Get
            ' Returns True when card 7 or card 8 (slots 6 and 7) holds code 4.
            If (switch_cards(6) <> 4 And switch_cards(7) <> 4) Then
                Return False
            End If
            Return True
        End Get
    End Property
    ReadOnly Property RelayType(ByVal card_number As Integer, ByVal relay_num As Integer) As String
        Get
            ' card_number is 1-based and unchecked here, so 0 or 9 throws. Unlisted codes, and
            ' code 3 with a relay_num outside 1 to 5, give an empty string. For code 3, relay 1 or
            ' 3 gives Type4, relay 2 or 4 gives Type5, and relay 5 gives Type6.
            Select Case switch_cards(card_number - 1)
                Case 0 ' no card installed
                    Return Language("PPE_Switch_Card_Type0")
                Case 2 ' Bipolar
                    Return Language("PPE_Switch_Card_Type1")
                Case 1 '"Monostable"
                    Return Language("PPE_Switch_Card_Type2")
                Case 4
                    Return Language("PPE_Switch_Card_Type3")
                Case 3
                    Select Case relay_num - 1
                        Case 0, 2
                            Return Language("PPE_Switch_Card_Type4")
                        Case 1, 3
                            Return Language("PPE_Switch_Card_Type5")
                        Case 4
                            Return Language("PPE_Switch_Card_Type6")
                    End Select

            End Select
            Return ""

        End Get
    End Property
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer1(data_direction As DalnoMex.DataDirection)
        For i As Integer = 0 To 7
            DalnoMex.Utilities.ElementConverter(conv_buf, switch_cards(i), data_direction, i + 1)
        Next
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

    End Function

    Public Overrides Sub SetRowsAndColsNum()

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub
    Public Function ToArray() As String()
        Dim sr(7) As String
        For i As Integer = 0 To 7
            ' Each byte becomes its decimal text, so code 4 turns into "4".
            sr(i) = switch_cards(i)
        Next
        Return sr
    End Function
End Class
