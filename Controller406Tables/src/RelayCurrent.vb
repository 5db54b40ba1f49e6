' Moves 80 relay current records between the conversion buffer and m_objListRelayCurrent in either
' direction, with one ElementConverterA call per field in a fixed order that must match the buffer
' layout. A read builds a record for every slot but keeps only slots on an expanded relay switch
' card, keyed by 1-based relay number. A write takes records from the list in the order of its
' Keys for those slots and sends new records for the rest. Any exception is logged with the
' controller and command IDs and rethrown.
Imports DalnoMex.modConsts
Imports DalnoMex.Utilities
Imports Ralsator

Public Class RelayCurrent
    Inherits Controller_405_Tables.RelayCurrent


    Public Sub New()


    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        Dim i As Integer
        Dim b As Byte
        Dim l_count As Integer
        ' Computed once and passed to every field conversion of every slot.
        Dim record_size As Integer = m_intRecordSize + 2


        Try

            '------------------------------------------------------------------------
            ' Copy data from Table structure to general data struct
            '------------------------------------------------------------------------
            If data_direction = DalnoMex.DataDirection.TABLE_TO_PC Then
                ' Only a read clears the list; on a write the list is the source of the records.
                m_objListRelayCurrent.Clear()
            End If

            For i = 0 To 79 Step 1

                '---------------------------
                ' Prepare general data
                '---------------------------
                If data_direction = DalnoMex.DataDirection.TABLE_TO_PC Then

                    m_objRelayCurrentData = New CompleteRelayCurrentRecord
                    '----------------------------
                Else
                    ' It is PC TO TABLE
                    If Me.m_enumListRelaySwitchCardType(i) = DalnoMex.SWITCHED_CARD_TYPE.EXPANDED_RELAY_SWITCH Then
                        '---------------------
                        ' Controller Program
                        '---------------------

                        m_objRelayCurrentData = m_objListRelayCurrent(m_objListRelayCurrent.Keys(l_count))
                        ' l_count advances only on expanded slots, so the list must hold at least
                        ' as many records as there are such slots, in matching order; a shortage
                        ' makes Keys(l_count) throw, which the handler logs and rethrows.
                        l_count += 1

                    Else
                        ' Erase values 
                        m_objRelayCurrentData = New CompleteRelayCurrentRecord
                    End If
                End If

                'calebrated
                ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Calibrated, data_direction, record_size)

                ' alrm
                ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Alarm, data_direction, record_size)


                'voltage
                ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Voltage, data_direction, record_size)

                'Config
                ElementConverterA(conv_buf, b, data_direction, record_size)

                ' Cal-off
                ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Cal_off, data_direction, record_size)

                ' Cal-on
                ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Cal_on, data_direction, record_size)

                ' Noiminal
                ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Nominal, data_direction, record_size)

                ' Min
                ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Min, data_direction, record_size)

                ' Max
                ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Max, data_direction, record_size)

                ' On a read, records for expanded slots take their function from _RelaysLayout,
                ' which is indexed from 1, and are stored under relay number i + 1; records for
                ' other slots are discarded.
                If (Me.m_enumListRelaySwitchCardType(i) = DalnoMex.SWITCHED_CARD_TYPE.EXPANDED_RELAY_SWITCH) And (data_direction = DalnoMex.DataDirection.TABLE_TO_PC) Then

                    m_objRelayCurrentData.RelayFunction = CType(Me._RelaysLayout(i + 1), Integer)
                    m_objRelayCurrentData.RelayNumber = i + 1
                    m_objRelayCurrentData.IsAuger = False
                    ' IsAuger becomes True only when the layout value lies from AUGER1 to AUGER4
                    ' inclusive.
                    If Me._RelaysLayout(i + 1) >= Relays.AUGER1 And Me._RelaysLayout(i + 1) <= Relays.AUGER4 Then m_objRelayCurrentData.IsAuger = True


                    ' Keys cannot repeat here because the list was cleared before the loop and
                    ' each slot gives a different relay number.
                    m_objListRelayCurrent.Add(m_objRelayCurrentData.RelayNumber, m_objRelayCurrentData)

                End If

            Next

        Catch ex As Exception
            WriteErrorToFile("RelayCurrent", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString())
            Throw ex
        End Try

    End Sub
End Class
