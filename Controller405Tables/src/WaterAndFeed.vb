Imports DalnoMex.Utilities

Public Class WaterAndFeed
    Inherits Global.Controller_403_Tables.WaterAndFeed

    Public Overrides Sub SetRowsAndColsNum()
        ' The row count is fixed at 50, whatever relays are present.
        m_intTableTotalRows = 50

        ' The first two columns will be day and time.
        m_intTableTotalColumns = 2

        Dim relayExists As Boolean
        ' Water
        For RelayIndex As modConsts.Relays = modConsts.Relays.WATER1 To modConsts.Relays.WATER4
            ' Column order is water, then feed, then auger, each in relay order. UpdateStruct
            ' relies on this order through colIndex.
            SearchedValue = RelayIndex
            relayExists = Array.Exists(_RelaysLayout, AddressOf FindItemInArray)

            If relayExists Then
                m_intTableTotalColumns += 1
                m_strListRelaysColumnsHeaders.Add(GetRelayLanguageString(CShort(RelayIndex)))
                ' The offset subtracted differs per group (&H8C, &H90, &H98), so each group
                ' indexes RELAYS_PRESENT_MASK from its own base.
                m_intListRelayColumnsValuesMask.Add(RELAYS_PRESENT_MASK(CShort(RelayIndex - &H8CS)))

                m_intListColumnRelayType.Add(COLUMN_RELAY_TYPE.WATER)
            End If
        Next

        ' Feed
        For RelayIndex As modConsts.Relays = modConsts.Relays.FEED1 To modConsts.Relays.FEED4
            SearchedValue = RelayIndex
            relayExists = Array.Exists(_RelaysLayout, AddressOf FindItemInArray)

            If relayExists Then
                m_intTableTotalColumns += 1
                m_strListRelaysColumnsHeaders.Add(GetRelayLanguageString(CShort(RelayIndex)))
                m_intListRelayColumnsValuesMask.Add(RELAYS_PRESENT_MASK(CShort(RelayIndex - &H90S)))

                m_intListColumnRelayType.Add(COLUMN_RELAY_TYPE.FEED)
            End If
        Next

        ' Auger
        For RelayIndex As modConsts.Relays = modConsts.Relays.AUGER1 To modConsts.Relays.AUGER4
            SearchedValue = RelayIndex
            relayExists = Array.Exists(_RelaysLayout, AddressOf FindItemInArray)

            If relayExists Then
                m_intTableTotalColumns += 1
                m_strListRelaysColumnsHeaders.Add(GetRelayLanguageString(CShort(RelayIndex)))
                m_intListRelayColumnsValuesMask.Add(RELAYS_PRESENT_MASK(CShort(RelayIndex - &H98S)))

                m_intListColumnRelayType.Add(COLUMN_RELAY_TYPE.AUGER)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Writes every grid row back into m_structWaterFeed. Grid row i goes to element i + 1, and
    ''' element 0 is never written here.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            Dim RelayValue As Integer
            Dim col_index As Integer

            ' Clear the Water/Feed parameters.
            For i As Integer = 0 To (m_intTableTotalRows - 1)

                m_structWaterFeed(i + 1).Day = dg_table.CellValue(i, 0)
                m_structWaterFeed(i + 1).Time = FromTimeToNum(dg_table.CellValue(i, 1))

                Dim colIndex As Integer = 0
                ' The totals are rebuilt from zero on each row, so masks left from the previous
                ' struct contents cannot carry over.
                m_structWaterFeed(i + 1).Water = 0
                m_structWaterFeed(i + 1).Feed = 0
                m_structWaterFeed(i + 1).Auger = 0


                ' colIndex starts at 0 while j starts at 2. This lines up the first relay column
                ' with the first entry of the mask and type lists.
                For j As Integer = 2 To m_intTableTotalColumns - 1
                    ' Search for the mask byte in the mask table.
                    col_index = m_intListRelayColumnsValuesMask(colIndex)

                    ' The calculated search value will be returned from the table only if this column is enabled.
                    ' Otherwise 0 will be returned. This filters the column that are not present in the Size of the controller.
                    RelayValue = col_index

                    ' If the value of the cell is 'False' or 0 ==> no relay is activated then the RELAY_VALUE will be 0 and
                    ' this relay will not turn on.

                    If (dg_table.CellValue(i, j) = "False") Then
                        RelayValue = 0
                    End If

                    Select Case m_intListColumnRelayType(colIndex)
                        Case COLUMN_RELAY_TYPE.WATER
                            ' Masks of one type are summed. If two water masks are 1 and 4 and
                            ' both cells are on, Water becomes 5. This gives a bitwise OR only
                            ' while masks of one type share no bits.
                            m_structWaterFeed(i + 1).Water += RelayValue
                        Case COLUMN_RELAY_TYPE.FEED
                            m_structWaterFeed(i + 1).Feed += RelayValue
                        Case COLUMN_RELAY_TYPE.AUGER
                            m_structWaterFeed(i + 1).Auger += RelayValue
                    End Select

                    colIndex += 1
                Next
            Next

        Catch ex As Exception
            ' Throw without an argument rethrows the same exception and keeps its stack trace.
            Throw
        End Try
    End Sub

End Class
