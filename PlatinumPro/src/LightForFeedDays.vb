' Sizes a 50-row lighting schedule table and picks its caption. Each record holds one entry per
' connected light dimmer and light output, followed by a day, a start time and an end time. The
' derived class only sets the table command ID to 206, which selects the no-feed-days caption
' during initialization.
#Region "Imports"

Imports Ralsator
Imports DalnoMex
Imports System.Timers
#End Region 'Imports

Public Class LightForFeedDaysVer24
    Inherits WaterFeedLightBaseClassVer24

#Region "Properties"


#Region "Structures"
#End Region 'Structures
#Region "Constants"
#End Region 'Constants

#Region "Enum"
#End Region 'Enum

#Region "Properties"
    Private m_listIntIntensity As List(Of Byte)
    Private m_IntDimmerValue As Byte
    Private m_intTotalDimmers As Int16
    Private m_intTotalLight As Int16
#End Region 'Properties

#End Region 'Properties

#Region "Functions declarations"
#End Region 'Functions declarations

#Region "Methods"

#Region "Sub methods declarations"

    ''' <summary>
    ''' InitializeTable: 
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Counts only connected output devices in each group. The sum of the two counts drives
        ' both the record size and m_intTotalConectedDevices.
        m_intTotalDimmers = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("LightDimmer", TypeOfIO.Output)
        m_intTotalLight = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Light", TypeOfIO.Output)
        ' The per-device part (DeviceInfo plus Value) is repeated once per connected device, so
        ' with 2 dimmers and 3 lights it is multiplied by 5 before the day and time fields are
        ' added once.
        m_intRecordSize = (Utilities.sizeof(m_structDeviceData.DeviceInfo) + Utilities.sizeof(m_structDeviceData.Value)) * (m_intTotalDimmers + m_intTotalLight) + Utilities.sizeof(m_structDeviceData.Day) + Utilities.sizeof(m_structDeviceData.StartTime) + Utilities.sizeof(m_structDeviceData.EndTime)
        m_intTotalTableDataSize = m_intRecordSize * 50L
        m_intTotalConectedDevices = (m_intTotalDimmers + m_intTotalLight)
        If m_intTableCommandID = 206 Then
            m_strTableCaption = Language.Item("PP_Light_NoFeedDays")
        ElseIf m_intTableCommandID = 207 Then
            ' For ID 207 with this flag off, and for any other ID, the caption is left as the base
            ' initialization set it.
            If m_boolFeedCycleInCycle Then
                m_strTableCaption = Language.Item("PP_Light_FeedDays")
            End If
        End If

        m_intTableTotalRows = 50

        ' Runs last, so the counts, sizes and row count are already set when the column templates
        ' are built.
        CreateColumnsTemplates()
    End Sub

#End Region 'Sub methods declarations

#Region "Functions methods"
#End Region 'Functions methods

#End Region 'Methods
End Class
Public Class LightForNoFeedDaysVer24
    Inherits LightForFeedDaysVer24
    Public Sub New()
        MyBase.New()
        ' Set after MyBase.New so the 206 value is in place before InitializeTable chooses the
        ' caption.
        m_intTableCommandID = 206
    End Sub
End Class
