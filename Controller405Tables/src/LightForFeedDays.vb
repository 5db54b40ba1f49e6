' Builds the light-relay columns of the feed-day table from the relays actually present in the
' controller layout. InitializeTable runs the base initialization, then rebuilds the light name
' and bit lists and counts one column per present light. SetRowsAndColsNum fixes 50 rows and two
' leading columns, then adds one column per present light relay and per present analog output 5 to
' 8. Both methods set m_intTableTotalColumns, so whichever runs last decides the count.
Imports DalnoMex.Utilities

Public Class LightForFeedDays
    Inherits Global.Controller_403_Tables.LightForFeedDays

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        'set certain values after initialize
        m_strListLightString.Clear()
        m_ExistLightRelay.Clear()
        ' Restart the count so only the present lights found below are counted.
        m_intTableTotalColumns = 0
        For RelayIndex As modConsts.Relays = modConsts.Relays.LIGHT1 To modConsts.Relays.LIGHT4
            ' SearchedValue carries the relay to look for into the FindItemInArray predicate, so
            ' it must be set before each Array.Exists call.
            SearchedValue = RelayIndex
            If Array.Exists(_RelaysLayout, AddressOf FindItemInArray) Then
                m_strListLightString.Add(GetRelayLanguageString(CShort(RelayIndex)))
                ' Stores a one-bit mask for this light, for example an offset of 2 gives 2 ^ 2 =
                ' 4.
                m_ExistLightRelay.Add(CByte(2 ^ CShort(RelayIndex - &H94S)))
                m_intTableTotalColumns = (m_intTableTotalColumns + 1)
            End If
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 50

        ' The first two columns will be time in day and total PPFD.
        m_intTableTotalColumns = 2

        Dim relayExists As Boolean
        ' Light relays
        For RelayIndex As modConsts.Relays = modConsts.Relays.LIGHT1 To modConsts.Relays.LIGHT4
            SearchedValue = RelayIndex
            relayExists = Array.Exists(_RelaysLayout, AddressOf FindItemInArray)

            If relayExists Then
                m_intTableTotalColumns += 1
                m_strListRelaysColumnsHeaders.Add(GetRelayLanguageString(CShort(RelayIndex)))
                ' Each relay column keeps its mask, header and type at the same list position, and
                ' the later column code relies on that alignment.
                m_intListRelayColumnsValuesMask.Add(RELAYS_PRESENT_MASK(CShort(RelayIndex - &H94S)))

                m_intListColumnRelayType.Add(COLUMN_TYPE.IO_CHANNELS)
            End If
        Next

        For AnalogOutIndex As Ralsator.modConsts.Analog_Outputs = 5 To 8
            SearchedValue = AnalogOutIndex
            relayExists = Array.Exists(m_arrayAnalogOutputs, AddressOf FindItemInArray)

            If relayExists Then
                m_intTableTotalColumns += 1
                m_strListRelaysColumnsHeaders.Add(CStr(Language("INTENSITY_" & AnalogOutIndex.ToString)))
                ' Intensity columns store the zero-based output offset instead of a bit mask, for
                ' example output 7 stores 2.
                m_intListRelayColumnsValuesMask.Add(AnalogOutIndex - 5)

                m_intListColumnRelayType.Add(COLUMN_TYPE.INTENSITY)
            End If
        Next

    End Sub
End Class
