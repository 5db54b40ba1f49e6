' Builds a fixed 20-row time-slot table in which water, feed and, when AdvanceFeed is off, auger
' devices each get one image column holding a three-state DeviceFanMode. InitializeTable sizes
' each record and rebuilds the group list, and CreateColumnsTemplates then lays out two time
' columns followed by one column per connected device. CopyDataForReceive reads conv_buf into
' m_listRowsData, and PrepareGridForDisplay turns those rows into a grid of images. ChangeImages
' cycles a cell's mode after each edit and passes the new image back through the event entry saved
' by RegisterForGridEvents. CopyDataForTransmit writes the rows back in the same layout, and
' m_intIndex is the shared read/write position in conv_buf for both directions.
Imports DalnoMex

Public Class WaterAndFeedBreederVer24
Inherits PlatinumPro.WaterFeedLightBaseClassVer24
    Private m_listIntFeedTarget As List(Of Single)
    Private m_IntFeedTarget As Single
    Private m_intTotalSilo As Short
    ''' <summary>
    ''' Relay counts per group are set in InitializeTable and used twice: for the record size and
    ''' for the number of image columns that AddImageCellsToGrid adds.
    ''' </summary>
    Private m_intTotalAuger As Short
    Private m_intTotalFeeder As Short
    Private m_intTotalWater As Short


    ''' <summary>
    ''' Receive, display and transmit all loop over this many rows, but InitializeTable uses a
    ''' literal 20 for the row count and data size, so the two values must stay equal.
    ''' </summary>
    Protected Const TOTAL_ROWS As Short = 20

    ''' <summary>
    ''' Group names in column order, matched by index with m_listenumTableDevicesGroupBreeder and
    ''' the base class's TypeOfIO and card-kind lists inside CreateColumnsTemplates.
    ''' </summary>
    Protected m_listStrTableDevicesGroupBreeder As List(Of String)
    Private m_listStrColumnsForamtBreeder As Dictionary(Of COLUMN_TYPE, String)
    Protected m_listenumTableDevicesGroupBreeder As List(Of COLUMN_TYPE)
    ''' <summary>
    ''' CreateColumnsTemplates reads this list with the same index as the group list, so the two
    ''' header strings apply only when the time entries are at group positions 0 and 1.
    ''' </summary>
    Protected m_strDayTimeColumnsHeadersBreeder As List(Of String)

    ''' <summary>
    ''' PutImages picks an image by the mode byte as its index, so this list needs one image for
    ''' each DeviceFanMode value from 0 to 2.
    ''' </summary>
    Private FanModeImages As ImageList
    ''' <summary>
    ''' The values are 0, 1 and 2, and ChangeImages steps through them in that order, wrapping from
    ''' Cycle back to None.
    ''' </summary>
    Protected Enum DeviceFanMode
        None = 0
        Continues
        Cycle
    End Enum
    Private Class DeviceDataStruct
        Private mDevice As UInt32
        Private mFanModePerRow As List(Of DeviceFanMode)
        Private mDeviceName As String
        Private mStartTime As Integer
        Private mEndTime As Integer
        Public Sub New(ByVal Device As UInt32, ByVal WFDataType As WaterAndFeedBreederVer24.DataType, ByVal Name As String)
            mDeviceName = Name
            mDevice = Device
            mFanModePerRow = New List(Of DeviceFanMode)
            mStartTime = StartTime
            mEndTime = EndTime
        End Sub
        ''' <summary>
        ''' Row indexes mFanModePerRow and converts between byte and DeviceFanMode; the list starts
        ''' empty, so the row must be added before it is read or set, or the List indexer throws.
        ''' </summary>
        Public Property Data(Optional ByVal Row As Byte = 0) As Byte
            Get
                Return CByte(mFanModePerRow.Item(Row))
            End Get
            Set(ByVal value As Byte)
                mFanModePerRow.Item(Row) = CType(value, WaterAndFeedBreederVer24.DeviceFanMode)
            End Set
        End Property
        Public Property Device As UInt32
            Get
                Return mDevice
            End Get
            Set(ByVal Value As UInt32)
                mDevice = Value
            End Set
        End Property
        Public Property StartTime As Integer
            Get
                Return mStartTime
            End Get
            Set(ByVal Value As Integer)
                mStartTime = Value
            End Set
        End Property
        Public Property EndTime As Integer
            Get
                Return mEndTime
            End Get
            Set(ByVal Value As Integer)
                mEndTime = Value
            End Set
        End Property
    End Class
    Private Enum DataType As Byte
        FanMode = 0
    End Enum
    Private m_structWF_DeviceData As DeviceDataStruct
    Private m_listData As SortedList(Of Integer, Short)
    Private m_intFirstImagesColumnNumber As Integer
    ''' <summary>
    ''' ChangeImages always writes to item 0 of this list, which is the entry added in
    ''' RegisterForGridEvents only when the list was empty beforehand.
    ''' </summary>
    Private m_objTableGridEventListObject As List(Of TableGridEventsHandlerDefinition)

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The three groups are removed and then appended again, so repeated initialization does
        ' not duplicate them, and they always end up at the end of the list.
        m_listStrTableDevicesGroupBreeder.RemoveAll(Function(s) s = "Water" OrElse s = "Feed" OrElse s = "Auger")
        ' With AdvanceFeed on, the auger group gets no column and the auger count is forced to
        ' zero below, so it adds nothing to the record size either.
        If Not m_objProgramSetup.AdvanceFeed Then
            m_listStrTableDevicesGroupBreeder.AddRange(New String() {"Water", "Feed", "Auger"})
        Else
            m_listStrTableDevicesGroupBreeder.AddRange(New String() {"Water", "Feed"})
        End If
        m_strDayTimeColumnsHeadersBreeder.Clear()
        m_strDayTimeColumnsHeadersBreeder.AddRange(New String() {Language("PP_FromTime"), Language("PP_ToTime")})
        m_intTotalWater = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Water", TypeOfIO.RELAY)
        m_intTotalFeeder = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Feed", TypeOfIO.RELAY)
        If Not m_objProgramSetup.AdvanceFeed Then
            m_intTotalAuger = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Auger", TypeOfIO.RELAY)
        Else
            m_intTotalAuger = 0
        End If
        m_intTotalConectedDevices = m_intTotalAuger + m_intTotalWater + m_intTotalFeeder
        ' Each device takes one DeviceInfo and one Value per record, and the two time fields are
        ' added once; for example, 2 water, 1 feed and 1 auger relays give 4 times the size of
        ' DeviceInfo plus Value, plus both time sizes.
        m_intRecordSize = (Utilities.sizeof(m_structDeviceData.DeviceInfo) + Utilities.sizeof(m_structDeviceData.Value)) * m_intTotalConectedDevices
        m_intRecordSize += Utilities.sizeof(m_structDeviceData.StartTime) + Utilities.sizeof(m_structDeviceData.EndTime)
        m_intTotalTableDataSize = 20 * m_intRecordSize

        m_intTableTotalRows = 20
        ' Cached rows and templates are cleared so that CreateColumnsTemplates and the next
        ' receive start from nothing.
        m_listRowsData.Clear()
        m_listStruct_DeviceData.Clear()
        m_listColumnTemplate.Clear()

        CreateColumnsTemplates()
    End Sub

    ''' <summary>
    ''' ChangeImages is hooked to the end of a cell edit, and the upper level is told to replace
    ''' cell content; the single 0 entries are only placeholders, which ChangeImages clears and
    ''' refills.
    ''' </summary>
    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of TableGridEventsHandlerDefinition))
        Dim TableGridEventObject As TableGridEventsHandlerDefinition = Nothing 'must be the first statment in the override method
        TableGridEventObject.GridEvent = DataGridViewEvents.EditedCellBeingEnded
        TableGridEventObject.EventHandler = AddressOf ChangeImages
        TableGridEventObject.PerformActionInUpperLevel = True
        TableGridEventObject.ActionToPerform = ActionToPerformInUpperLevel.ChangeCellContent
        TableGridEventObject.ActionColumns = New List(Of Integer)(New Integer() {0})
        TableGridEventObject.ActionRows = New List(Of Integer)(New Integer() {0})
        TableGridEventObject.ActionData = New List(Of Object)(New Object() {0})
        ' The reference is kept so ChangeImages can later fill in the action lists of the
        ' registered entry.
        m_objTableGridEventListObject = TableGridEventListObject
        TableGridEventListObject.Add(TableGridEventObject)

    End Sub 'RegisterForGridEvents


    ''' <summary>
    ''' Each time-type entry makes one template, and every other group makes one template per
    ''' connected device, all keyed by column number.
    ''' </summary>
    Protected Sub CreateColumnsTemplates()
        Dim _ColumnNumber As Byte
        m_intTableTotalColumns = 0
        _ColumnNumber = 0
        For i As Integer = 0 To m_listStrTableDevicesGroupBreeder.Count - 1
            m_structColumnTemplate = New ColumnTemplate
            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroupBreeder.Item(i)
            m_structColumnTemplate.mColumnNumber = CShort(m_intTableTotalColumns)
            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroupBreeder.Item(i)
            m_structColumnTemplate.mDeviceNumber = -1
            Select Case m_listenumTableDevicesGroupBreeder.Item(i)
                Case COLUMN_TYPE.START_TIME, COLUMN_TYPE.EMPTY_INTERVAL
                    m_structColumnTemplate.mDeviceDisplayName = m_strDayTimeColumnsHeadersBreeder.Item(i)
                    m_listColumnTemplate.Add(CShort(m_intTableTotalColumns), m_structColumnTemplate)
                    m_structColumnTemplate.mFormat = m_listStrColumnsForamtBreeder(m_listenumTableDevicesGroupBreeder.Item(i))
                    m_intTableTotalColumns += 1
                Case Else
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(m_listStrTableDevicesGroupBreeder.Item(i), m_listenumTableGroupsTypeOfIO.Item(i)) Then
                        m_listGroupConnectedDevices = m_objDevicesGroupsManager.GroupDevicesNumbers(m_listStrTableDevicesGroupBreeder.Item(i), m_listenumTableGroupsCardsKind.Item(i), True)
                        For Each _deviceNumber As Short In m_listGroupConnectedDevices
                            m_structColumnTemplate = New ColumnTemplate
                            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroupBreeder.Item(i)
                            ' m_intTableTotalColumns counts only the time columns, and
                            ' _ColumnNumber counts device columns across all groups; for example,
                            ' two time columns and then water devices 1 and 2 give columns 2 and
                            ' 3, and a feed device gives column 4.
                            m_structColumnTemplate.mColumnNumber = CShort(m_intTableTotalColumns + _ColumnNumber)
                            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroupBreeder.Item(i)
                            m_structColumnTemplate.mDeviceID = CInt(m_objDevicesGroupsManager.GroupDeviceIDByDeviceNumber(m_structColumnTemplate.mDeviceName, _deviceNumber, m_listenumTableGroupsTypeOfIO.Item(i)))
                            m_structColumnTemplate.mDeviceDisplayName = m_objDevicesGroupsManager.GroupNameForDisplay(CUInt(m_structColumnTemplate.mDeviceID))
                            ' The header becomes the group's display name, a space and the device
                            ' number.
                            m_structColumnTemplate.mDeviceDisplayName &= " " & _deviceNumber
                            m_structColumnTemplate.mDeviceNumber = _deviceNumber
                            m_listColumnTemplate.Add(CShort(m_intTableTotalColumns + _ColumnNumber), m_structColumnTemplate)
                            _ColumnNumber += 1
                        Next 'For Each _deviceNumber As Short In m_listGroupConnectedDevices
                    End If
            End Select
        Next 'For i As Integer = 0 To m_listStrTableDevicesGroupBreeder.Count - 1
    End Sub

    ''' <summary>
    ''' Each of the TOTAL_ROWS records holds StartTime, EndTime and then a DeviceInfo/Value pair per
    ''' connected device, and rows are keyed 0 to 19.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        Dim _RowCounter As Integer
        Dim _RowStart As Integer
        m_intIndex = 1
        _RowCounter = 0

        Do
            ' The row start is saved so that a failed row can move the position forward by exactly
            ' one record.
            _RowStart = m_intIndex
            m_structRowLayout = New RowLayout(m_listColumnTemplate)
            Try
                ' Reading starts at index 1, and each converter call moves m_intIndex past the
                ' field it read.
                Utilities.ElementConverterA(conv_buf, m_structDeviceData.StartTime, DataDirection.DevToPC, m_intIndex)
                Utilities.ElementConverterA(conv_buf, m_structDeviceData.EndTime, DataDirection.DevToPC, m_intIndex)
                m_structRowLayout.AddColumn(COLUMN_TYPE.START_TIME, Utilities.FromNumToTime(m_structDeviceData.StartTime))
                m_structRowLayout.AddColumn(COLUMN_TYPE.EMPTY_INTERVAL, Utilities.FromNumToTime(m_structDeviceData.EndTime))
                For i As Integer = 1 To m_intTotalConectedDevices
                    Utilities.ElementConverterA(conv_buf, m_structDeviceData.DeviceInfo, DataDirection.DevToPC, m_intIndex)
                    Utilities.ElementConverterA(conv_buf, m_structDeviceData.Value, DataDirection.DevToPC, m_intIndex)
                    m_structRowLayout.AddColumn(m_structDeviceData.DeviceInfo, m_structDeviceData.Value)
                Next
                m_listRowsData.Add(_RowCounter, m_structRowLayout)
            Catch ex As Exception
                ' A failed row is not added to m_listRowsData; reading resumes at the next record
                ' boundary.
                m_intIndex = _RowStart + m_intRecordSize
            End Try
            _RowCounter += 1
        Loop While _RowCounter <= TOTAL_ROWS - 1
    End Sub

    ''' <summary>
    ''' The row count is reset to TOTAL_ROWS, and the column count keeps whatever
    ''' CreateColumnsTemplates and AddImageCellsToGrid left.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows =TOTAL_ROWS
        m_intTableTotalColumns = m_intTableTotalColumns
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim _RowCounter As Integer
        Dim _ColumnCounter As Integer
        Try
            ' One grid column is added per water, feed and auger device, and
            ' m_intTableTotalColumns rises by the same amount, so the header loop below also
            ' covers the device columns.
            AddImageCellsToGrid(dg_display)
            For _ColumnCounter = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(_ColumnCounter) = DataGridViewContentAlignment.MiddleCenter
                dg_display.TheDataGrid.Columns(_ColumnCounter).HeaderText = m_listColumnTemplate(CShort(_ColumnCounter)).mDeviceDisplayName
            Next
            For _RowCounter = 0 To TOTAL_ROWS - 1
                ' Columns 0 and 1 are the time columns and keep their text, while every column
                ' from 2 on gets an image for the stored mode value.
                For _ColumnCounter = 2 To m_intTableTotalColumns - 1
                    dg_display.TheDataGrid.Rows(_RowCounter).Cells(_ColumnCounter) = PutImages(CByte(m_listRowsData(CShort(_RowCounter)).mRowColumnsData(CShort(_ColumnCounter)).mValue))
                Next
            Next
        Catch ex As Exception
            dg_display.TheDataGrid.Visible = True
            Return False
        End Try
        dg_display.TheDataGrid.Visible = True
        Return True
    End Function


    ''' <summary>
    ''' The returned cell is new each time, and its image is FanModeImages at index FanMode.
    ''' </summary>
    Protected Function PutImages(ByVal FanMode As Byte) As DataGridViewImageCell
        Dim _FullImagesList As ImageList
        Dim cel As DataGridViewImageCell
        _FullImagesList = New ImageList()
        cel = New DataGridViewImageCell()
        cel.Value = FanModeImages.Images(FanMode)
        Return cel
    End Function
    Private mFanValuePerRow As List(Of Byte)
    Private FanModeIcons() As Icon

    ''' <summary>
    ''' Only the edited cell's mode changes; the new image is returned through the action lists of
    ''' event entry 0 so that the upper level can replace that cell.
    ''' </summary>
    Protected Sub ChangeImages(ByVal GridData As GridProperties)
        Dim _editedCell As DataGridViewCell
        Dim _gridRow As Integer
        Dim _gridCol As Integer
        Dim _newFanMode As DeviceFanMode
        _gridRow = GridData.EditedCellRow
        _gridCol = GridData.EditedCellColumn
        ' The lists from the previous edit are emptied, so an edit in a time column reports no
        ' change.
        If Not m_objTableGridEventListObject(0).ActionColumns Is Nothing Then m_objTableGridEventListObject(0).ActionColumns.Clear()
        If Not m_objTableGridEventListObject(0).ActionRows Is Nothing Then m_objTableGridEventListObject(0).ActionRows.Clear()
        If Not CType(m_objTableGridEventListObject(0).ActionData, List(Of Object)) Is Nothing Then CType(m_objTableGridEventListObject(0).ActionData, List(Of Object)).Clear()

        If _gridCol >= 2 Then
            _newFanMode = CInt(m_listRowsData.Item(_gridRow).mRowColumnsData.Item(_gridCol).mValue)
            m_structRowLayout = m_listRowsData.Item(_gridRow)
            m_listRowsData.Remove(_gridRow)
            ' The mode advances by one and wraps; Continues (1) becomes Cycle (2), and Cycle (2)
            ' becomes 3, which is past Cycle, so it resets to None (0).
            _newFanMode = CType(_newFanMode + 1, DeviceFanMode)
            If _newFanMode > DeviceFanMode.Cycle Then _newFanMode = DeviceFanMode.None
            m_structRowLayout.mRowColumnsData.Item(_gridCol).mValue = _newFanMode
            m_listRowsData.Add(_gridRow, m_structRowLayout)
            m_listRowsData.Item(_gridRow).mRowColumnsData.Item(_gridCol).mValue = CType(_newFanMode, DeviceFanMode)
            ' Column, row and image are added at the same positions so that the upper level can
            ' pair them.
            m_objTableGridEventListObject(0).ActionColumns.Add(_gridCol)
            m_objTableGridEventListObject(0).ActionRows.Add(_gridRow)
            CType(m_objTableGridEventListObject(0).ActionData, List(Of Object)).Add(PutImages(CByte(_newFanMode)))

        End If
    End Sub
    ''' <summary>
    ''' The layout written is the one CopyDataForReceive reads: for each of the TOTAL_ROWS rows, the
    ''' two times and then an ID/value pair per connected device.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Dim _StructureColumnCounter As Int16
        Dim _RowDeviceValue As Int16
        Dim _RowCounter As Integer
        ' Device i is read from column 1 + i, so the first device comes from column 2, just after
        ' the two time columns.
        _StructureColumnCounter = 1
        m_intIndex = 1
        Try
            For _RowCounter = 0 To TOTAL_ROWS - 1

                ' Every row 0 to 19 must exist in m_listRowsData; a missing row throws, and the
                ' Catch passes the exception on to the caller.
                m_structRowLayout = m_listRowsData.Item(CShort(_RowCounter))
                m_structDeviceData.StartTime = Utilities.FromTimeToNum(CStr(m_structRowLayout.GetColumsData("FROM_TIME", 0)))
                m_structDeviceData.EndTime = Utilities.FromTimeToNum(CStr(m_structRowLayout.GetColumsData("TO_TIME", 1)))
                Utilities.ElementConverterA(conv_buf, m_structDeviceData.StartTime, DataDirection.PCToDev, m_intIndex)
                Utilities.ElementConverterA(conv_buf, m_structDeviceData.EndTime, DataDirection.PCToDev, m_intIndex)

                For i As Integer = 1 To m_intTotalConectedDevices
                    ' The template's mDeviceID goes where CopyDataForReceive read DeviceInfo.
                    Utilities.ElementConverterA(conv_buf, m_listRowsData.Item(CShort(_RowCounter)).mRowColumnsData.Item(CShort(_StructureColumnCounter + i)).mDeviceID, DataDirection.PCToDev, m_intIndex)
                    ' The value is narrowed to Int16, so a value outside the Int16 range throws an
                    ' overflow error.
                    _RowDeviceValue = CShort(m_listRowsData.Item(CShort(_RowCounter)).mRowColumnsData.Item(CShort(_StructureColumnCounter + i)).mValue)
                    Utilities.ElementConverterA(conv_buf, _RowDeviceValue, DataDirection.PCToDev, m_intIndex)
                Next i
            Next _RowCounter
        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' The row key becomes the table row index and the position within the row becomes the column,
    ''' and the base class updates its help array only after all rows are copied.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim _columnCounter As Integer
        Dim _rowCounter As Integer
        ' Rows are looked up by their keys. A row that fails is left out of dg_table, and
        ' the loop continues.
        For Each _rowCounter In m_listRowsData.Keys
            Try
                m_structRowLayout = m_listRowsData.Item(CShort(_rowCounter))
                For _columnCounter = 0 To m_structRowLayout.mRowColumnsData.Count - 1
                    m_structColumnTemplate = m_structRowLayout.mRowColumnsData(CShort(_columnCounter))
                    m_structColumnTemplate.mValue = m_structRowLayout.mRowColumnsData.Item(CShort(_columnCounter)).mValue
                    dg_table.AddData(m_structColumnTemplate.mValue, _rowCounter, _columnCounter)
                Next _columnCounter
            Catch ex As Exception

            End Try
        Next _rowCounter
        MyBase.UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' The columns are added in water, feed and auger order, with the device index as a provisional
    ''' header that PrepareGridForDisplay then replaces.
    ''' </summary>
    Private Sub AddImageCellsToGrid(ByRef dg_display As datagridDisplay)
        Try
            For i As Integer = 0 To m_intTotalWater - 1
                dg_display.TheDataGrid.Columns.Add("Water" & i, CStr(i))
                m_intTableTotalColumns += 1
            Next
            For i As Integer = 0 To m_intTotalFeeder - 1
                dg_display.TheDataGrid.Columns.Add("Feed" & i, CStr(i))
                m_intTableTotalColumns += 1
            Next
            For i As Integer = 0 To m_intTotalAuger - 1
                dg_display.TheDataGrid.Columns.Add("Auger" & i, CStr(i))
                m_intTableTotalColumns += 1
            Next
        Catch ex As Exception
            ' On failure, the columns already added stay, and the column count keeps their
            ' increments.
            MessageBox.Show(ex.Message, "Water::CreateNewGrid")
        End Try
    End Sub
End Class
