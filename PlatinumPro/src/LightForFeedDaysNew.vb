Public Class LightForFeedDaysNew
    Inherits WaterFeedLightBaseClassNew
    'Different button light days and normal light days
    'the table view shows light intensity and dimmers of all the active channels (all light devices)
    'Command 206 or 207

    Dim m_listIntIntensity As List(Of Byte)
    Dim m_IntDimmerValue As Byte
    Dim m_intTotalDimmers As Short
    Dim m_intTotalLight As Short

    Public Sub New()
        m_intTableCommandID = 207
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        'Sets the data to the table (common data for all tables)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTotalDimmers = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("LightDimmer", DalnoMex.TypeOfIO.Output)
        m_intTotalLight = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Light", DalnoMex.TypeOfIO.Output)
        ' Each record holds one DeviceInfo and Value pair per connected dimmer and light, so the
        ' counts above must come first. For example, 2 dimmers and 3 lights give 5 pairs.
        m_intRecordSize = (DalnoMex.Utilities.sizeof(m_structDeviceData.DeviceInfo) + (DalnoMex.Utilities.sizeof(m_structDeviceData.Value))) * (m_intTotalDimmers + m_intTotalLight)
        ' Day, start time and end time appear only once per record.
        m_intRecordSize += DalnoMex.Utilities.sizeof(m_structDeviceData.Day) + DalnoMex.Utilities.sizeof(m_structDeviceData.StartTime) + DalnoMex.Utilities.sizeof(m_structDeviceData.EndTime)
        ' 50 records, matching the 50 table rows set below.
        m_intTotalTableDataSize = 50 * m_intRecordSize
        m_intTotalConectedDevices = m_intTotalDimmers + m_intTotalLight

        If m_intTableCommandID = 206 Then
            m_strTableCaption = Language.Item("PP_Light_NoFeedDays")
        ElseIf m_intTableCommandID = 207 AndAlso m_boolFeedCycleInCycle Then
            m_strTableCaption = Language.Item("PP_Light_FeedDays")
        End If
        m_intTableTotalRows = 50
        ' The lights and their dimmers follow the day and time columns.
        m_listStrTableDevicesGroup.AddRange({"Light", "LightDimmer"})
        m_listenumTableDevicesGroup.AddRange({COLUMN_TYPE.LIGHT, COLUMN_TYPE.LIGHT_DIMMER})
        m_listenumTableGroupsTypeOfIO.AddRange({DalnoMex.TypeOfIO.Output, DalnoMex.TypeOfIO.Output})
        m_listenumTableGroupsCardsKind.AddRange({DalnoMex.CARD_KIND.RELAY, DalnoMex.CARD_KIND.Light_Dimmer8})
        CreateColumnsTemplates()
    End Sub
End Class
