' Sets up the 50-row water and feed table on top of the base class lists. It appends the Water and
' Feed groups, then adds either Silo columns (feed by quantity) or an Auger column after Feed, and
' sizes each record to match. Four parallel lists (names, column types, IO types, card kinds) are
' kept aligned by index for CreateColumnsTemplates. The same conditions (FeedByQuantity, memory
' version, controller type, FeedScaleFlag) decide both the device count and the columns.
Imports System.Runtime.CompilerServices
Imports DalnoMex

Partial Public Class WaterAndFeedNew
    Inherits WaterFeedLightBaseClassNew

    Private m_listIntFeedTarget As List(Of Single)
    Private m_IntFeedTarget As Single
    Private m_intTotalSilo, m_intTotalAuger, m_intTotalFeeder, m_intTotalWater As Short

    Public Sub New()
        ' The Water And Feed command of the older memory versions (Ralsator's WaterAndFeed).
        m_intTableCommandID = 39
    End Sub


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The water and feed devices follow the day and time columns, as the lights do in LightForFeedDaysNew.
        m_listStrTableDevicesGroup.AddRange({"Water", "Feed"})
        m_listenumTableDevicesGroup.AddRange({COLUMN_TYPE.WATER, COLUMN_TYPE.FEED})
        m_listenumTableGroupsTypeOfIO.AddRange({TypeOfIO.Hardware_Index, TypeOfIO.Hardware_Index})
        m_listenumTableGroupsCardsKind.AddRange({CARD_KIND.RELAY, CARD_KIND.RELAY})

        m_intTotalWater = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Water", TypeOfIO.Hardware_Index)
        m_intTotalFeeder = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Feed", TypeOfIO.Hardware_Index)
        ' With feed by quantity, silos are counted by the group's maximum size rather than by
        ' connected devices, and augers are not counted.
        If m_objProgramSetup.FeedByQuantity Then
            m_intTotalSilo = m_objDevicesGroupsManager.MaxDevicesInGroup("Silo", TypeOfIO.Relay)
            m_intTotalConectedDevices = m_intTotalSilo + m_intTotalWater + m_intTotalFeeder
            m_intRecordSize = (sizeof(m_structDeviceData.DeviceInfo) + sizeof(m_structDeviceData.Value)) * m_intTotalConectedDevices
        Else
            ' Augers are left at 0 only on these four controller types with memory version 18 or
            ' later when FeedScaleFlag is set.
            If (m_intMemoryVersion >= 18) Then
                Select Case m_enumPlatinumType
                    Case ControllerType.Velvono06PBig, ControllerType.Velvono06PSmall, ControllerType.Velvono1820, ControllerType.Velvono32P
                        If Not m_objProgramSetup.FeedScaleFlag Then
                            m_intTotalAuger = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Auger", TypeOfIO.Hardware_Index)
                        End If
                    Case Else
                        m_intTotalAuger = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Auger", TypeOfIO.Hardware_Index)
                End Select
            Else
                m_intTotalAuger = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Auger", TypeOfIO.Hardware_Index)
            End If
            m_intTotalConectedDevices = m_intTotalAuger + m_intTotalWater + m_intTotalFeeder
            m_intRecordSize = (sizeof(m_structDeviceData.DeviceInfo) + sizeof(m_structDeviceData.Value)) * m_intTotalConectedDevices
        End If

        ' Each record also carries a day along with the start and end times.
        m_intRecordSize += sizeof(m_structDeviceData.Day) + sizeof(m_structDeviceData.StartTime) + sizeof(m_structDeviceData.EndTime)
        m_intTotalTableDataSize = 50 * m_intRecordSize

        If m_objProgramSetup.FeedByQuantity Then
            ' TO_TIME is inserted at position 2 in all four lists so they stay aligned.
            m_intEndTimeColumn = 2
            m_listStrTableDevicesGroup.Insert(m_intEndTimeColumn, "TO_TIME")
            m_listenumTableDevicesGroup.Insert(m_intEndTimeColumn, COLUMN_TYPE.TimeBranch)
            m_listenumTableGroupsTypeOfIO.Insert(m_intEndTimeColumn, TypeOfIO.Group_EnumType)
            m_listenumTableGroupsCardsKind.Insert(m_intEndTimeColumn, CARD_KIND.Card)

            m_intIndex = m_listStrTableDevicesGroup.IndexOf("Feed") + 1
            ' m_intIndex is used here as a list position. Repeated inserts at the same index are
            ' identical, so the Silo columns end up together right after Feed.
            For iSilo As Integer = 1 To m_intTotalSilo
                m_listStrTableDevicesGroup.Insert(m_intIndex, "Silo")
                m_listenumTableDevicesGroup.Insert(m_intIndex, COLUMN_TYPE.Data)
                m_listenumTableGroupsTypeOfIO.Insert(m_intIndex, TypeOfIO.Relay)
                m_listenumTableGroupsCardsKind.Insert(m_intIndex, CARD_KIND.Silo)
            Next
        Else
            m_intIndex = m_listStrTableDevicesGroup.IndexOf("Feed") + 1
            If (m_intMemoryVersion >= 18) Then
                Select Case m_enumPlatinumType
                    Case ControllerType.Velvono06PBig, ControllerType.Velvono06PSmall, ControllerType.Velvono1820, ControllerType.Velvono32P
                        If Not m_objProgramSetup.FeedScaleFlag Then
                            m_listStrTableDevicesGroup.Insert(m_intIndex, "Auger")
                            m_listenumTableDevicesGroup.Insert(m_intIndex, COLUMN_TYPE.Auger)
                        End If
                    Case Else
                        m_listStrTableDevicesGroup.Insert(m_intIndex, "Auger")
                        m_listenumTableDevicesGroup.Insert(m_intIndex, COLUMN_TYPE.Auger)
                End Select
            Else
                m_listStrTableDevicesGroup.Insert(m_intIndex, "Auger")
                m_listenumTableDevicesGroup.Insert(m_intIndex, COLUMN_TYPE.Auger)
            End If
            ' IO type and card kind entries are added only when the names list has outgrown them,
            ' that is, when Auger was inserted. This keeps lists that were aligned before still
            ' aligned.
            If m_listStrTableDevicesGroup.Count > m_listenumTableGroupsTypeOfIO.Count Then
                m_listenumTableGroupsTypeOfIO.Insert(m_intIndex, TypeOfIO.Hardware_Index)
                m_listenumTableGroupsCardsKind.Insert(m_intIndex, CARD_KIND.FeederCard)
            End If
        End If

        m_intTableTotalRows = 50
        m_listRowsData.Clear()
        CreateColumnsTemplates()

    End Sub
End Class
