' Sets up a 50-row water-and-feed table whose extra device columns depend on the feed setup. With
' FeedByQuantity on, silo columns and a TO_TIME column are added; otherwise auger columns are
' added unless the controller is version 18 or later, one of four listed types, and FeedScaleFlag
' is on. Each record holds Day, StartTime and EndTime plus one DeviceInfo/Value pair per device.
' The counts are found first, then the record size, then the matching entries are inserted into
' the base class's four parallel group lists, and CreateColumnsTemplates runs last, once those
' lists are complete.
Imports DalnoMex

Partial Public Class WaterAndFeedVer24
Inherits PlatinumPro.WaterFeedLightBaseClassVer24
    Private m_listIntFeedTarget As List(Of Single)
    Private m_IntFeedTarget As Single

#Region "Variables"
    Private m_intTotalSilo As Short
    Private m_intTotalAuger As Short
    Private m_intTotalFeeder As Short
    Private m_intTotalWater As Short
#End Region

    ''' <summary>
    ''' The base class runs first, so the group lists and the setup object are filled before they
    ''' are counted and extended here.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTotalWater = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Water", TypeOfIO.RELAY)
        m_intTotalFeeder = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Feed", TypeOfIO.RELAY)
        If m_objProgramSetup.FeedByQuantity Then
            ' The silo count is the group's maximum analog-output size, not the connected count,
            ' so every silo slot takes record space.
            m_intTotalSilo = m_objDevicesGroupsManager.MaxDevicesInGroup("Silo", TypeOfIO.ANALOG_OUTPUT)
            m_intTotalConectedDevices = m_intTotalSilo + m_intTotalWater + m_intTotalFeeder
            m_intRecordSize = (Utilities.sizeof(m_structDeviceData.DeviceInfo) + Utilities.sizeof(m_structDeviceData.Value)) * m_intTotalConectedDevices
        Else
            ' For the four listed controller types at version 18 or later, FeedScaleFlag on leaves
            ' m_intTotalAuger unchanged, which is zero on a new instance.
            If m_intMemoryVersion >= 18 Then
                Select Case m_enumPlatinumType
                    Case ControllerType.P1101, ControllerType.P1104, ControllerType.P1108, ControllerType.P1111
                        If Not m_objProgramSetup.FeedScaleFlag Then
                            m_intTotalAuger = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Auger", TypeOfIO.RELAY)
                        End If
                    Case Else
                        m_intTotalAuger = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Auger", TypeOfIO.RELAY)
                End Select
            Else
                m_intTotalAuger = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Auger", TypeOfIO.RELAY)
            End If
            m_intTotalConectedDevices = m_intTotalAuger + m_intTotalWater + m_intTotalFeeder
            m_intRecordSize = (Utilities.sizeof(m_structDeviceData.DeviceInfo) + Utilities.sizeof(m_structDeviceData.Value)) * m_intTotalConectedDevices
        End If
        ' The Day and time fields are added once per record, and the table holds 50 records.
        m_intRecordSize += Utilities.sizeof(m_structDeviceData.Day) + Utilities.sizeof(m_structDeviceData.StartTime) + Utilities.sizeof(m_structDeviceData.EndTime)
        m_intTotalTableDataSize = 50 * m_intRecordSize

        If m_objProgramSetup.FeedByQuantity Then
            m_intEndTimeColumn = 2 ' to be used in CopyDataForTransmit() method
            ' The same index is used in all four parallel lists, so entries at the same position
            ' still describe the same column.
            m_listStrTableDevicesGroup.Insert(m_intEndTimeColumn, "TO_TIME")
            m_listenumTableDevicesGroup.Insert(m_intEndTimeColumn, PlatinumPro.WaterFeedLightBaseClassVer24.COLUMN_TYPE.EMPTY_INTERVAL) 'it is a dummy place holder just to complete the array. 
            m_listenumTableGroupsTypeOfIO.Insert(m_intEndTimeColumn, TypeOfIO.DURATION_INPUT)
            m_listenumTableGroupsCardsKind.Insert(m_intEndTimeColumn, CARD_KIND.WATER)

            ' Silo entries go right after "Feed"; inserting each one at the same index stacks
            ' m_intTotalSilo entries there, and if "Feed" is missing, IndexOf gives -1 and the
            ' entries go to the front.
            m_intIndex = CShort(m_listStrTableDevicesGroup.IndexOf("Feed") + 1)
            For i As Integer = 1 To m_intTotalSilo
                m_listStrTableDevicesGroup.Insert(m_intIndex, "Silo")
                m_listenumTableDevicesGroup.Insert(m_intIndex, PlatinumPro.WaterFeedLightBaseClassVer24.COLUMN_TYPE.SILO)
                m_listenumTableGroupsTypeOfIO.Insert(m_intIndex, TypeOfIO.ANALOG_OUTPUT)
                m_listenumTableGroupsCardsKind.Insert(m_intIndex, CARD_KIND.SILO)
            Next
        Else
            ' The auger entry takes the same position right after "Feed", under the same version
            ' and controller rules used for counting.
            m_intIndex = CShort(m_listStrTableDevicesGroup.IndexOf("Feed") + 1)
            If m_intMemoryVersion >= 18 Then
                Select Case m_enumPlatinumType
                    Case ControllerType.P1101, ControllerType.P1104, ControllerType.P1108, ControllerType.P1111
                        If Not m_objProgramSetup.FeedScaleFlag Then
                            m_listStrTableDevicesGroup.Insert(m_intIndex, "Auger")
                            m_listenumTableDevicesGroup.Insert(m_intIndex, PlatinumPro.WaterFeedLightBaseClassVer24.COLUMN_TYPE.AUGER)
                            m_listenumTableGroupsTypeOfIO.Insert(m_intIndex, TypeOfIO.RELAY)
                            m_listenumTableGroupsCardsKind.Insert(m_intIndex, CARD_KIND.AUGER)      'Q2.1
                        End If
                    Case Else
                        m_listStrTableDevicesGroup.Insert(m_intIndex, "Auger")
                        m_listenumTableDevicesGroup.Insert(m_intIndex, PlatinumPro.WaterFeedLightBaseClassVer24.COLUMN_TYPE.AUGER)
                        m_listenumTableGroupsTypeOfIO.Insert(m_intIndex, TypeOfIO.RELAY)
                        m_listenumTableGroupsCardsKind.Insert(m_intIndex, CARD_KIND.AUGER)      'Q2.1
                End Select
            Else
                m_listStrTableDevicesGroup.Insert(m_intIndex, "Auger")
                m_listenumTableDevicesGroup.Insert(m_intIndex, PlatinumPro.WaterFeedLightBaseClassVer24.COLUMN_TYPE.AUGER)
                m_listenumTableGroupsTypeOfIO.Insert(m_intIndex, TypeOfIO.RELAY)
                m_listenumTableGroupsCardsKind.Insert(m_intIndex, CARD_KIND.AUGER)      'Q2.1
            End If
        End If

        ' The row count and cleared row cache must match the 50 records sized above.
        m_intTableTotalRows = 50
        m_listRowsData.Clear()

        CreateColumnsTemplates()
    End Sub

End Class
