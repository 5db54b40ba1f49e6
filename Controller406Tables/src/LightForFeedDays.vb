Imports DalnoMex.Utilities
Imports Ralsator.modConsts

''' <summary>
''' Lighting-by-feed-day table for the 406 controller. Its columns come only from the fitted LIGHT
''' relays and light outputs.
''' </summary>
Public Class LightForFeedDays
    Inherits Controller_405_Tables.LightForFeedDays

    ''' <summary>
    ''' Generate for all the relays that exist in the controller the relay string
    ''' </summary>
    ''' <remarks>The main purpose is to find how many rellays are availabe for use</remarks>

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As Generic.List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Cleared after base initialization, so repeated calls do not add entries twice.
        m_strListLightString.Clear()
        m_ExistLightRelay.Clear()

        m_intTableTotalColumns = 0

        'Go over all the releys and check which relay exists on hadrawe
        'If relay exists, then the [relay .toString] will be added to a list that will represent the relays
        'If relay doen't exists, the string will not be added and the relay will not be displayed in the table
        For relay_num As Relays = Relays.LIGHT1 To Relays.LIGHT4
            ' Set before each search, because the predicate receives only the array element.
            SearchedValue = relay_num

            'Because all relays are using a bit mask of 32 bits for each bit
            'we can use the "CheckBitExist" at order to check if relay exists on the bit mask by the value of 2 increasing in power of 2
            'With this way we can check in one order if relay exists and recieve the [exist relay value -- by powering the relay number by 2]
            'The exist relay value we insert to our list in addition to the string
            If (Array.Exists(_RelaysLayout, AddressOf FindItemInArray)) Then
                m_strListLightString.Add(GetRelayLanguageString(relay_num))
                ' Bit by offset from LIGHT1: LIGHT1 gives 1, LIGHT2 gives 2, LIGHT3 gives 4,
                ' LIGHT4 gives 8.
                m_ExistLightRelay.Add(Math.Pow(2, relay_num - Relays.LIGHT1))
                'pass to the next relay
                m_intTableTotalColumns += 1
            End If

        Next

    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalRows = 50
        ' Two fixed columns come first. Each fitted relay or output adds one more.
        m_intTableTotalColumns = 2
        'Go over all the releys and check which relay exists on hadrawe
        'If relay exists, then the [relay .toString] will be added to a list that will represent the relays
        'If relay doen't exists, the string will not be added and the relay will not be displayed in the table

        For relay_num As Relays = Relays.LIGHT1 To Relays.LIGHT4
            SearchedValue = relay_num
            If (Array.Exists(_RelaysLayout, AddressOf FindItemInArray)) Then
                m_intTableTotalColumns += 1
                m_strListRelaysColumnsHeaders.Add(GetRelayLanguageString(relay_num))
                m_intListRelayColumnsValuesMask.Add(RELAYS_PRESENT_MASK(relay_num - Relays.LIGHT1))
                m_intListColumnRelayType.Add(COLUMN_TYPE.COLUMN_TYPE_RELAY)
            End If
        Next

        ' Output columns follow all relay columns. The header, mask and type lists are added to
        ' together, so entry k of each describes the same column.
        For analog_out_num As Analog_Outputs = Analog_Outputs.LIGHT_DIMMER_1 To Analog_Outputs.LIGHT_DIMMER_4
            SearchedValue = analog_out_num
            If (Array.Exists(m_arrayAnalogOutputs, AddressOf FindItemInArray)) Then
                m_intTableTotalColumns += 1
                m_strListRelaysColumnsHeaders.Add(Language.Item("INTENSITY_" & analog_out_num.ToString))
                m_intListRelayColumnsValuesMask.Add(analog_out_num - 5) 'To be accessed in array for values
                m_intListColumnRelayType.Add(COLUMN_TYPE.COLUMN_TYPE_ANALOG_OUTPUT)
            End If
        Next

    End Sub

End Class
