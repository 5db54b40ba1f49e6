' Builds and exchanges a 20-row breeder table in which each row holds a from/to time range and one
' mode value per connected Water, Feed and (when AdvanceFeed is off) Auger device. InitializeTable
' sizes the controller record and builds the column templates. CopyDataForReceive decodes conv_buf
' into m_listRowsData under row keys 0 to 19, and the display, table and transmit methods read the
' rows back by those keys. Columns 0 and 1 are treated as the times, and device columns start at
' 2. ChangeImages, wired up by RegisterForGridEvents, cycles a clicked cell's mode and passes the
' new image up through the shared event list.
Imports System.Runtime.CompilerServices
Imports DalnoMex

Public Class WaterAndFeedBreeder
    Inherits WaterFeedLightBaseClassNew

#Region "Fields"

#Region "Private Fields"
    Private m_listIntFeedTarget As List(Of Single)
    Private m_IntFeedTarget As Single
    ''' <summary>
    ''' Per-group connected device counts set in InitializeTable. Their sum is
    ''' m_intTotalConectedDevices, and AddImageCellsToGrid adds one grid column per counted device
    ''' in each group.
    ''' </summary>
    Private m_intTotalSilo, m_intTotalAuger, m_intTotalFeeder, m_intTotalWater As Short

#End Region


#Region "New Fields"


    ''' <summary>
    ''' Every row loop, the row count and m_intTotalTableDataSize (20 records) use this value.
    ''' </summary>
    Protected Const TOTAL_ROWS As Short = 20
    ''' <summary>
    ''' Read in parallel with m_listenumTableDevicesGroupBreeder by the same index in
    ''' CreateColumnsTemplates, so the two lists must keep the same length and order.
    ''' </summary>
    Protected m_listStrTableDevicesGroupBreeder As List(Of String)
    Dim m_listStrColumnsForamtBreeder As Dictionary(Of WaterFeedLightBaseClassNew.COLUMN_TYPE, String)
    Protected m_listenumTableDevicesGroupBreeder As List(Of WaterFeedLightBaseClassNew.COLUMN_TYPE)
    Protected m_strDayTimeColumnsHeadersBreeder As List(Of String)
    ''' <summary>
    ''' PutImages indexes this list by the mode byte, so it needs one image for each DeviceFanMode
    ''' value that can appear in row data.
    ''' </summary>
    Private FanModeImages As ImageList

    Private m_structWF_DeviceData As DeviceDataStruct
    Private m_listData As SortedList(Of Integer, Short)
    Private m_intFirstImagesColumnNumber As Integer
    ''' <summary>
    ''' The list passed to RegisterForGridEvents. ChangeImages writes its results into entry 0 of
    ''' it.
    ''' </summary>
    Private m_objTableGridEventListObject As List(Of TableGridEventsHandlerDefinition)
    Private mFanValuePerRow As List(Of Byte)

#End Region
#End Region


    ''' <summary>
    ''' Must run before any grid or buffer method, because it fixes the group list, device counts,
    ''' record size and column templates they rely on. Example, if every field were 2 bytes: 2
    ''' water, 3 feed and 1 auger device give (2+2)*6 + 2 + 2 = 28 bytes per row and 20*28 = 560
    ''' bytes in all.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The Auger group gets columns only when AdvanceFeed is off. The same condition sets
        ' m_intTotalAuger to 0 below, so the columns and the record size agree.
        If (m_objProgramSetup.AdvanceFeed = False) Then m_listStrTableDevicesGroupBreeder.AddRange(New String() {"Water", "Feed", "Auger"}) _
        Else m_listStrTableDevicesGroupBreeder.AddRange(New String() {"Water", "Feed"})
        m_strDayTimeColumnsHeadersBreeder.AddRange({Language("PP_FromTime"), Language("PP_ToTime")})

        m_intTotalWater = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Water", TypeOfIO.Hardware_Index)
        m_intTotalFeeder = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Feed", TypeOfIO.Hardware_Index)
        If (m_objProgramSetup.AdvanceFeed = False) Then m_intTotalAuger = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Auger", TypeOfIO.Hardware_Index) _
        Else m_intTotalAuger = 0

        m_intTotalConectedDevices = m_intTotalAuger + m_intTotalWater + m_intTotalFeeder
        ' The record layout is one DeviceInfo/Value pair per connected device plus the start and
        ' end times. CopyDataForReceive reads it and CopyDataForTransmit writes it.
        m_intRecordSize = (sizeof(m_structDeviceData.DeviceInfo) + sizeof(m_structDeviceData.Value)) * m_intTotalConectedDevices

        m_intRecordSize += (sizeof(m_structDeviceData.StartTime) + sizeof(m_structDeviceData.EndTime))
        m_intTotalTableDataSize = TOTAL_ROWS * m_intRecordSize

        m_intTableTotalRows = TOTAL_ROWS
        ' Clears rows left from an earlier setup, because CopyDataForReceive adds rows under keys
        ' 0 to 19 again.
        m_listRowsData.Clear()
        m_listStruct_DeviceData.Clear()
        CreateColumnsTemplates()


    End Sub
    ''' <summary>
    ''' Registers ChangeImages as a single-cell action that the upper level applies. Each action
    ''' list starts with one element (New Integer(0) {} has length 1). ChangeImages clears the lists
    ''' on every call and refills them only for device columns.
    ''' </summary>
    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of TableGridEventsHandlerDefinition))
        Dim TableGridEventObject As New TableGridEventsHandlerDefinition
        TableGridEventObject.GridEvent = DataGridViewEvents.CurrentCellChanged
        TableGridEventObject.EventHandler = AddressOf ChangeImages
        TableGridEventObject.PerformActionInUpperLevel = True
        TableGridEventObject.ActionToPerform = ActionToPerformInUpperLevel.ActionOnSingleCell
        TableGridEventObject.ActionColumns = New List(Of Integer)(New Integer(0) {})
        TableGridEventObject.ActionRows = New List(Of Integer)(New Integer(0) {})
        TableGridEventObject.ActionData = New List(Of Object)(New Object() {0})
        m_objTableGridEventListObject = TableGridEventListObject
        TableGridEventListObject.Add(TableGridEventObject)


    End Sub
    ''' <summary>
    ''' Time groups get one column each and advance m_intTableTotalColumns. Device groups get one
    ''' column per connected device, keyed at m_intTableTotalColumns plus a sub-index that is never
    ''' reset between groups, and do not advance the count. Example: two time groups followed by 3
    ''' water and 2 feed devices give keys 0, 1, then 2–4 and 5–6, with the count left at 2. Time
    ''' groups must come first, or a device key can collide with a later time column.
    ''' </summary>
    Protected Sub CreateColumnsTemplates()

        m_intTableTotalColumns = 0

        Dim byteSubIndex As Byte = &H0
        For iIndex As Integer = 0 To m_listStrTableDevicesGroupBreeder.Count - 1
            m_structColumnTemplate = New ColumnTemplate()
            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroupBreeder(iIndex)
            m_structColumnTemplate.mColumnNumber = m_intTableTotalColumns
            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroupBreeder(iIndex)
            m_structColumnTemplate.mDeviceNumber = -1
            Select Case m_listenumTableDevicesGroupBreeder(iIndex)
                Case COLUMN_TYPE.TimeBranch, COLUMN_TYPE.TimeRange
                    m_structColumnTemplate.mDeviceDisplayName = m_strDayTimeColumnsHeadersBreeder(iIndex)
                    m_listColumnTemplate.Add(m_intTableTotalColumns, m_structColumnTemplate)

                    m_structColumnTemplate.mFormat = m_listStrColumnsForamtBreeder(m_listenumTableDevicesGroupBreeder(iIndex))
                    m_intTableTotalColumns += 1
                Case Else
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(m_listStrTableDevicesGroupBreeder(iIndex), m_listenumTableGroupsTypeOfIO(iIndex)) Then
                        m_listGroupConnectedDevices = m_objDevicesGroupsManager.GroupDevicesNumbers(m_listStrTableDevicesGroupBreeder(iIndex), m_listenumTableGroupsCardsKind(iIndex), True)
                        For Each deviceNumber As Short In m_listGroupConnectedDevices

                            m_structColumnTemplate = New ColumnTemplate()
                            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroupBreeder(iIndex)
                            m_structColumnTemplate.mColumnNumber = m_intTableTotalColumns + byteSubIndex
                            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroupBreeder(iIndex)
                            m_structColumnTemplate.mDeviceID = m_objDevicesGroupsManager.GroupDeviceIDByDeviceNumber(m_structColumnTemplate.mDeviceName, deviceNumber, m_listenumTableGroupsTypeOfIO(iIndex))
                            m_structColumnTemplate.mDeviceDisplayName = m_objDevicesGroupsManager.GroupNameForDisplay(m_structColumnTemplate.mDeviceID)
                            ' Devices in one group share the group display name and differ only by
                            ' this trailing number.
                            m_structColumnTemplate.mDeviceDisplayName &= " " & deviceNumber
                            m_structColumnTemplate.mDeviceNumber = deviceNumber

                            m_listColumnTemplate.Add(m_intTableTotalColumns + byteSubIndex, m_structColumnTemplate)
                            byteSubIndex += 1

                        Next
                    End If

            End Select

        Next


    End Sub
    ''' <summary>
    ''' Reads 20 records from conv_buf starting at offset 1, following the layout sized in
    ''' InitializeTable. Each decoded row is stored under its row index. The two times are added
    ''' with -2 and -1 in place of a device info value.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        m_intIndex = 1
        For iRowIndex As Integer = 0 To TOTAL_ROWS - 1
            m_structRowLayout = New RowLayout(m_listColumnTemplate)
            Dim intRowStart As Integer = m_intIndex

            ' If a conversion throws, that row is skipped and m_listRowsData has no entry for its
            ' index. The next row is read from the start of its own record.
            Try

                ElementConverterA(conv_buf, m_structDeviceData.StartTime, DataDirection.Pc_From_Controller, m_intIndex)
                ElementConverterA(conv_buf, m_structDeviceData.EndTime, DataDirection.Pc_From_Controller, m_intIndex)
                m_structRowLayout.AddColumn(-2, FromNumToTime(m_structDeviceData.StartTime))
                m_structRowLayout.AddColumn(-1, FromNumToTime(m_structDeviceData.EndTime))

                For iColumnIndex As Integer = 1 To m_intTotalConectedDevices

                    ElementConverterA(conv_buf, m_structDeviceData.DeviceInfo, DataDirection.Pc_From_Controller, m_intIndex)
                    ElementConverterA(conv_buf, m_structDeviceData.Value, DataDirection.Pc_From_Controller, m_intIndex)
                    m_structRowLayout.AddColumn(m_structDeviceData.DeviceInfo, m_structDeviceData.Value)

                Next
                m_listRowsData.Add(iRowIndex, m_structRowLayout)
            Catch ex As Exception
                m_intIndex = intRowStart + m_intRecordSize
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The column count is left as CreateColumnsTemplates and AddImageCellsToGrid last set it.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = TOTAL_ROWS
        m_intTableTotalColumns = m_intTableTotalColumns
    End Sub

    ''' <summary>
    ''' Any exception, such as a row skipped by CopyDataForReceive, returns False without making the
    ''' grid visible. Each call adds the device columns again through AddImageCellsToGrid.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Try
            AddImageCellsToGrid(dg_display)


            For iColumn As Integer = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(iColumn) = DataGridViewContentAlignment.MiddleCenter
                dg_display.TheDataGrid.Columns(iColumn).HeaderText = m_listColumnTemplate(iColumn).mDeviceDisplayName
            Next

            For iRow As Integer = 0 To TOTAL_ROWS - 1
                ' Columns 0 and 1 hold the times, so only device columns get image cells.
                For iColumn As Integer = 2 To m_intTableTotalColumns - 1
                    dg_display.TheDataGrid.Rows(iRow).Cells(iColumn) = PutImages(m_listRowsData(iRow).mRowColumnsData(iColumn).mValue)
                Next
            Next
        Catch ex As Exception
            Return False
        End Try

        dg_display.TheDataGrid.Visible = True
        Return True
    End Function

    ''' <summary>
    ''' The mode byte is the image index, in DeviceFanMode order. A byte with no matching image
    ''' makes the ImageList lookup throw.
    ''' </summary>
    Protected Function PutImages(ByVal FanMode As Byte) As DataGridViewImageCell
        Return New DataGridViewImageCell() With {.Value = FanModeImages.Images(FanMode)}
    End Function

    Protected Sub ChangeImages(ByVal GridData As GridProperties)
        Dim iRow As Integer = GridData.EditedCellRow
        Dim iColumn As Integer = GridData.EditedCellColumn

        ' The lists are emptied on every call, so a change on a time column leaves nothing for the
        ' upper level to apply.
        If m_objTableGridEventListObject(0).ActionColumns IsNot Nothing Then m_objTableGridEventListObject(0).ActionColumns.Clear()
        If m_objTableGridEventListObject(0).ActionRows IsNot Nothing Then m_objTableGridEventListObject(0).ActionRows.Clear()
        If CType(m_objTableGridEventListObject(0).ActionData, List(Of Object)) IsNot Nothing Then CType(m_objTableGridEventListObject(0).ActionData, List(Of Object)).Clear()

        If iColumn >= 2 Then
            Dim FanMode As DeviceFanMode = CType(m_listRowsData(iRow).mRowColumnsData(iColumn).mValue, DeviceFanMode)
            m_structRowLayout = m_listRowsData(iRow)
            ' The row is removed and added again under the same key, so the stored layout carries
            ' the new value.
            m_listRowsData.Remove(iRow)
            ' Cycle (2) plus 1 gives 3, which is past Cycle, so the mode wraps to None (0).
            FanMode += 1
            If FanMode > DeviceFanMode.Cycle Then FanMode = DeviceFanMode.None
            m_structRowLayout.mRowColumnsData(iColumn).mValue = FanMode
            m_listRowsData.Add(iRow, m_structRowLayout)
            m_listRowsData(iRow).mRowColumnsData(iColumn).mValue = FanMode
            m_objTableGridEventListObject(0).ActionColumns.Add(iColumn)
            m_objTableGridEventListObject(0).ActionRows.Add(iRow)
            CType(m_objTableGridEventListObject(0).ActionData, List(Of Object)).Add(PutImages(CByte(FanMode)))
        End If
    End Sub

    ''' <summary>
    ''' Cycle must stay the last value, because ChangeImages wraps after it.
    ''' </summary>
    Protected Enum DeviceFanMode
        None
        Continues
        Cycle
    End Enum
    Private Enum DataType As Byte
        FanMode


    End Enum

    ''' <summary>
    ''' The constructor starts the mode list empty. Data can only reach rows already added to that
    ''' list, and any other row index throws.
    ''' </summary>
    Private Class DeviceDataStruct

        Private mDevice As UInt32
        Private mFanModePerRow As List(Of DeviceFanMode)
        Private mDeviceName As String

        Public Sub New(ByVal Device As UInt32, ByVal WFDataType As DataType, ByVal Name As String)
            mDeviceName = Name
            mDevice = Device
            mFanModePerRow = New List(Of DeviceFanMode)
            mStartTime = StartTime
            mEndTime = EndTime
        End Sub
        Private mStartTime As Int16
        Private mEndTime As Int16
        Default Public Property Data(ByVal Row As Byte) As Byte
            Get
                Return mFanModePerRow(Row)
            End Get
            Set(ByVal value As Byte)
                mFanModePerRow(Row) = value
            End Set
        End Property

        Public Property Device() As UInt32
            Get
                Return mDevice
            End Get
            Set(ByVal value As UInt32)
                mDevice = value
            End Set
        End Property

        Public Property StartTime As Short
            Get
                Return mStartTime
            End Get
            Set(ByVal value As Short)
                mStartTime = value
            End Set
        End Property

        Public Property EndTime As Short
            Get
                Return mEndTime
            End Get
            Set(ByVal value As Short)
                mEndTime = value
            End Set
        End Property
    End Class
    Dim FanModeIcons As Icon()
    ''' <summary>
    ''' The per-row values are written in the same order CopyDataForReceive reads them. Device
    ''' columns wDevice + 1 onward are columns 2 and up, after the two time columns. Any failure,
    ''' including a missing row key, is rethrown and stops partway through the buffer.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        'need to send the time range first
        Dim wDevice As Short = &H1
        m_intIndex = 1

        Try
            Dim wData As Short
            For iRowIndex As Integer = 0 To TOTAL_ROWS - 1
                m_structRowLayout = m_listRowsData(iRowIndex)
                m_structDeviceData.StartTime = FromTimeToNum(m_structRowLayout.GetColumsData("FROM_TIME", 0))
                m_structDeviceData.EndTime = FromTimeToNum(m_structRowLayout.GetColumsData("TO_TIME", 1))

                ElementConverterA(conv_buf, m_structDeviceData.StartTime, DataDirection.Controller_From_Pc, m_intIndex)
                ElementConverterA(conv_buf, m_structDeviceData.EndTime, DataDirection.Controller_From_Pc, m_intIndex)

                For iDeviceIndex As Integer = 1 To m_intTotalConectedDevices
                    ElementConverterA(conv_buf, m_listRowsData(iRowIndex).mRowColumnsData(wDevice + iDeviceIndex).mDeviceID, DataDirection.Controller_From_Pc, m_intIndex)
                    ' The value is copied into a Short, so it is written at Short width.
                    wData = m_listRowsData(iRowIndex).mRowColumnsData(wDevice + iDeviceIndex).mValue
                    ElementConverterA(conv_buf, wData, DataDirection.Controller_From_Pc, m_intIndex)
                Next

            Next
        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' If a row is missing or fails, the rest of that row is skipped silently, but cells it already
    ''' added stay. The base help array is updated afterwards in every case.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim iColIndex As Integer

        For iRowIndex As Integer = 0 To TOTAL_ROWS - 1
            Try
                m_structRowLayout = m_listRowsData(iRowIndex)
                For iColIndex = 0 To m_structRowLayout.mRowColumnsData.Count - 1
                    m_structColumnTemplate = m_structRowLayout.mRowColumnsData(iColIndex)
                    m_structColumnTemplate.mValue = m_structRowLayout.mRowColumnsData(iColIndex).mValue
                    dg_table.AddData(m_structColumnTemplate.mValue, iRowIndex, iColIndex)
                Next iColIndex
            Catch ex As Exception

            End Try
        Next


        MyBase.UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Device columns go in Water, Feed, Auger order, with the index as a header that
    ''' PrepareGridForDisplay later replaces. Each column raises m_intTableTotalColumns, so the
    ''' count then covers the time and device columns. Errors are only shown in a message box, and
    ''' the caller carries on.
    ''' </summary>
    Private Sub AddImageCellsToGrid(ByRef dg_display As datagridDisplay)
        Dim iDeviceIndex As Integer

        Try
            For iDeviceIndex = 0 To m_intTotalWater - 1
                dg_display.TheDataGrid.Columns().Add("Water" & iDeviceIndex, iDeviceIndex)
                m_intTableTotalColumns += 1
            Next

            For iDeviceIndex = 0 To m_intTotalFeeder - 1
                dg_display.TheDataGrid.Columns().Add("Feed" & iDeviceIndex, iDeviceIndex)
                m_intTableTotalColumns += 1
            Next

            For iDeviceIndex = 0 To m_intTotalAuger - 1
                dg_display.TheDataGrid.Columns().Add("Auger" & iDeviceIndex, iDeviceIndex)
                m_intTableTotalColumns += 1
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Water::CreateNewGrid")
        End Try

    End Sub

End Class
