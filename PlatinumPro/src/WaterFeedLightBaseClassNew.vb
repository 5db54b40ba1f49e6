' Maps a 50-row schedule table of day, start time, optional end time and one column per connected
' device between a received buffer, a grid and a buffer sent back. CreateColumnsTemplates numbers
' the columns from 0 in the order of the group lists, and the resulting m_listColumnTemplate is
' shared by every RowLayout. CopyDataForReceive parses conv_buf into m_listRowsData,
' ConvertDataFromStructureToDataTable fills the grid from those rows, UpdateStruct writes edited
' cells back into them, and CopyDataForTransmit serialises them again. The templates must exist
' before rows are read, and all 50 rows must be present before transmitting.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class WaterFeedLightBaseClassNew
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Row count of the table; the receive and transmit loops use the same bound as 0 To 49, and
    ''' SetRowsAndColsNum sets 50.
    ''' </summary>
    Protected Const TABLE_TOTAL_ROWS As Int16 = 50
    ''' <summary>
    ''' Fixed column numbers of the day and start-time cells, passed to GetColumsData when a row is
    ''' sent; they match the first two entries of the group lists below.
    ''' </summary>
    Protected Const DAY_COLUMN As Byte = 0
    Protected Const FROM_TIME_COLUMN As Byte = 1
    Protected Const TO_TIME_COLUMN As Byte = 2

    ''' <summary>
    ''' Column number that CopyDataForTransmit passes to GetColumsData, with the name TO_TIME, to
    ''' read a row's end time.
    ''' </summary>
    Protected m_intEndTimeColumn As Byte

    ''' <summary>
    ''' Parsed rows keyed by row number 0 to 49; a row whose parse threw has no key here.
    ''' </summary>
    Protected m_listRowsData As New Dictionary(Of Int16, RowLayout)
    Protected m_listStruct_DeviceData As Dictionary(Of Int16, RowLayout)

    Protected m_structRowLayout As RowLayout
    Protected m_strDayTimeColumnsHeaders As New List(Of String)

    Protected m_enumDeviceByColumn As SortedList(Of Int16, UInt32)

    Protected m_intTableTotalDevices As Int16

    Protected m_listTableConnectedDevices As Dictionary(Of String, List(Of Int16))

    ''' <summary>
    ''' Device numbers of the group being handled in CreateColumnsTemplates, replaced for each group
    ''' that has a connected device.
    ''' </summary>
    Protected m_listGroupConnectedDevices As List(Of Int16)

    Protected m_structColumnTemplate As ColumnTemplate
    ''' <summary>
    ''' Column templates keyed by column number, contiguous from 0; filled by CreateColumnsTemplates
    ''' and handed by reference to each RowLayout.
    ''' </summary>
    Protected m_listColumnTemplate As New Dictionary(Of Int16, ColumnTemplate)

    ' The day and time groups come first (CreateColumnsTemplates); a table adds its device groups after them.
    Protected m_listStrTableDevicesGroup As New List(Of String) From {"DAY", "FROM_TIME"}
    ''' <summary>
    ''' Parallel to m_listStrTableDevicesGroup: entry i gives the column type, IO type and card kind
    ''' of group i, so all four lists must keep the same length and order.
    ''' </summary>
    Protected m_listenumTableDevicesGroup As New List(Of COLUMN_TYPE) From {COLUMN_TYPE.DAY, COLUMN_TYPE.FROM_TIME}
    Protected m_listenumTableGroupsTypeOfIO As New List(Of DalnoMex.TypeOfIO) From {TypeOfIO.Group_EnumType, TypeOfIO.Group_EnumType}
    Protected m_listenumTableGroupsCardsKind As New List(Of DalnoMex.CARD_KIND) From {CARD_KIND.Card, CARD_KIND.Card}

    Protected m_intIndex As Int16
    Protected m_listDevicesValues As Object

    ' On/off devices show a check box, silos a weight, dimmers a percentage.
    Private m_listStrColumnsForamt As New Dictionary(Of COLUMN_TYPE, String) From {{COLUMN_TYPE.DAY, "{0:0}"}, {COLUMN_TYPE.FROM_TIME, ""}, {COLUMN_TYPE.TO_TIME, ""},
        {COLUMN_TYPE.WATER, "CheckBox"}, {COLUMN_TYPE.FEED, "CheckBox"}, {COLUMN_TYPE.AUGER, "CheckBox"}, {COLUMN_TYPE.LIGHT, "CheckBox"}, {COLUMN_TYPE.SILO, "{0:0.0}"}, {COLUMN_TYPE.LIGHT_DIMMER, "{0:0}"}}

    ''' <summary>
    ''' Number of device id and value pairs in each row record, both when reading and when writing
    ''' conv_buf.
    ''' </summary>
    Protected m_intTotalConectedDevices As Int16

    Public Sub New()
        ' The grid shows the headers PrepareGridForDisplay gives its day, time and device columns.
        _ShowColumnsHeader = True
    End Sub

    ''' <summary>
    ''' Day and time types are negative so AddColumn can tell them apart from device ids, which it
    ''' matches only when non-negative; device types start at 0.
    ''' </summary>
    Protected Enum COLUMN_TYPE As Short
        DAY = -3
        FROM_TIME = -2
        TO_TIME = -1
        WATER = 0
        FEED = 1
        AUGER = 2
        LIGHT = 3
        SILO = 4
        LIGHT_DIMMER = 5
        ' Names the subclasses use.
        TimeBranch = TO_TIME
        TimeRange = FROM_TIME
        Data = SILO
    End Enum

    ''' <summary>
    ''' One row record in conv_buf: Day, StartTime and EndTime once per row, then DeviceInfo and
    ''' Value repeated for each connected device; the same fields are reused for every row.
    ''' </summary>
    Public Structure structDeviceData
        Dim Day As Int16
        Dim StartTime As Int16
        Dim EndTime As Int16
        Dim DeviceInfo As Int32
        Dim Value As Int16
    End Structure
    Protected m_structDeviceData As structDeviceData

    ''' <summary>
    ''' One grid column; the same class serves as a template in m_listColumnTemplate and as a cell
    ''' in a RowLayout, where mValue holds the cell value.
    ''' </summary>
    Protected Class ColumnTemplate
        Public mDeviceName As String
        Public mDeviceID As Int32
        Public mDeviceDisplayName As String
        Public mDeviceNumber As Int16

        Public mValue As Object
        Public mColumnType As COLUMN_TYPE
        Public mColumnNumber As Int16
        Public mFormat As String

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Copies name, display name, device number, value, type and column number; a Nothing
        ''' source, or one with an empty mDeviceName, leaves every field at its default.
        ''' </summary>
        Public Sub New(ByVal existObj As ColumnTemplate)
            If existObj IsNot Nothing AndAlso existObj.mDeviceName <> "" Then
                mDeviceName = existObj.mDeviceName
                mDeviceDisplayName = existObj.mDeviceDisplayName
                mDeviceNumber = existObj.mDeviceNumber
                mValue = existObj.mValue
                mColumnType = existObj.mColumnType
                mColumnNumber = existObj.mColumnNumber
            End If

        End Sub

    End Class

    ''' <summary>
    ''' One schedule row, with its cells keyed by column number and built from the shared column
    ''' templates.
    ''' </summary>
    Protected Class RowLayout

        Public mRowColumnsData As Dictionary(Of Int16, ColumnTemplate)

        ''' <summary>
        ''' Group layouts keyed by group name, read by GetDeviceGroupData for the on/off types.
        ''' </summary>
        Public mlistRawGroupsLayout As Dictionary(Of String, Int16) = New Dictionary(Of String, Int16)
        Public mlistRawParsedGroupsLayout As Dictionary(Of String, Byte()) = New Dictionary(Of String, Byte())
        Public mbyteGroupDevicesLayoutAndValue As Byte()

        Private mColumnData As ColumnTemplate
        Private mlistDevicesColumnsTemplate As Dictionary(Of Int16, ColumnTemplate)

        ''' <summary>
        ''' Maps each column type to the group name of the first column of that type added to this
        ''' row.
        ''' </summary>
        Private mColumnTypeGroupName As Dictionary(Of COLUMN_TYPE, String)

        Public Sub New(ByVal DevicesColumnsTemplate As Dictionary(Of Int16, ColumnTemplate))

            ' The template dictionary is kept by reference, so later changes to the templates are
            ' seen by this row.
            mlistDevicesColumnsTemplate = DevicesColumnsTemplate
            mColumnTypeGroupName = New Dictionary(Of COLUMN_TYPE, String)
            mRowColumnsData = New Dictionary(Of Int16, ColumnTemplate)

        End Sub

        ''' <summary>
        ''' Puts RawData in the column its template assigns. A negative DeviceID is matched against
        ''' column types, so AddColumn(-2, start) finds the FROM_TIME template (column 1) and stores
        ''' the value under key 1; a non-negative id is matched by device id. With no matching
        ''' template the value is dropped without error, and a second cell for the same column
        ''' number makes Dictionary.Add throw ArgumentException.
        ''' </summary>
        Public Sub AddColumn(ByVal DeviceID As Int32, ByVal RawData As Object)

            Dim columnType As COLUMN_TYPE
            Dim ctColumnTemplate As ColumnTemplate

            If DeviceID < 0 Then
                ctColumnTemplate = mlistDevicesColumnsTemplate.Values.FirstOrDefault(Function(x) x.mColumnType = DeviceID)
            Else
                ctColumnTemplate = mlistDevicesColumnsTemplate.Values.FirstOrDefault(Function(x) x.mDeviceID = DeviceID)
            End If

            If Not IsNothing(ctColumnTemplate) Then
                columnType = ctColumnTemplate.mColumnType
                If Not mColumnTypeGroupName.ContainsKey(columnType) Then
                    mColumnTypeGroupName.Add(columnType, ctColumnTemplate.mDeviceName)
                End If

                mColumnData = New ColumnTemplate
                mColumnData.mColumnNumber = ctColumnTemplate.mColumnNumber
                mColumnData.mColumnType = columnType
                mColumnData.mDeviceName = ctColumnTemplate.mDeviceName
                mColumnData.mFormat = ctColumnTemplate.mFormat
                mColumnData.mValue = RawData
                mColumnData.mDeviceID = DeviceID

                mRowColumnsData.Add(ctColumnTemplate.mColumnNumber, mColumnData)
            End If

        End Sub

        Public Function GetColumsData(ByVal DeviceName As String, ByVal ColumnNumber As Int16) As Object

            ' Name and number must both match; with no match FirstOrDefault gives Nothing and
            ' reading mValue throws NullReferenceException.
            mColumnData = mRowColumnsData.Values.FirstOrDefault(Function(x) x.mDeviceName = DeviceName And x.mColumnNumber = ColumnNumber)

            Return mColumnData.mValue

        End Function

        ''' <summary>
        ''' Gathers the row's values for one device type: for on/off types the mlistRawGroupsLayout
        ''' entry under the group name, or 0 if no column of that type was added; for silos a list
        ''' of values in the order the row's dictionary yields them; for dimmers a
        ''' device-number-to-byte map. Day and time types, and silo or dimmer types with no columns,
        ''' give Nothing.
        ''' </summary>
        Public Function GetDeviceGroupData(ByVal columnType As COLUMN_TYPE) As Object

            Dim groupData As Object = Nothing

            Select Case columnType
                Case COLUMN_TYPE.WATER, COLUMN_TYPE.FEED, COLUMN_TYPE.AUGER, COLUMN_TYPE.LIGHT

                    groupData = 0
                    If mColumnTypeGroupName.ContainsKey(columnType) Then
                        ' Throws KeyNotFoundException if mlistRawGroupsLayout has no entry under
                        ' that group name.
                        groupData = mlistRawGroupsLayout(mColumnTypeGroupName(columnType))
                    Else

                    End If

                Case COLUMN_TYPE.SILO

                    Dim listSilosColunms As List(Of ColumnTemplate) = mRowColumnsData.Values.Where(Function(x) x.mColumnType = columnType).ToList
                    If listSilosColunms.Count > 0 Then
                        groupData = New List(Of Object)
                        For indexSilos = 0 To listSilosColunms.Count - 1
                            CType(groupData, List(Of Object)).Add(listSilosColunms(indexSilos).mValue)
                        Next
                    Else

                    End If

                Case COLUMN_TYPE.LIGHT_DIMMER
                    Dim listDimmersColunms As List(Of ColumnTemplate) = mRowColumnsData.Values.Where(Function(x) x.mColumnType = columnType).ToList
                    If listDimmersColunms.Count > 0 Then
                        Dim dictDimmerValueByNumber As Dictionary(Of Int16, Byte) = New Dictionary(Of Int16, Byte)
                        For indexDimmers = 0 To listDimmersColunms.Count - 1
                            ' CByte throws OverflowException for a value outside 0 to 255, and two
                            ' columns with the same mDeviceNumber make Add throw.
                            dictDimmerValueByNumber.Add(listDimmersColunms(indexDimmers).mDeviceNumber, CByte(listDimmersColunms(indexDimmers).mValue))
                        Next
                        groupData = dictDimmerValueByNumber
                    End If
            End Select

            Return groupData
        End Function

        ''' <summary>
        ''' Replaces the value of an existing cell; a column number the row lacks makes Item throw
        ''' KeyNotFoundException.
        ''' </summary>
        Public Sub UpdateColumnValue(ByVal ColumnNumber As Int16, ByVal value As Object)
            mColumnData = mRowColumnsData.Item(ColumnNumber)
            mRowColumnsData.Remove(ColumnNumber)
            mColumnData.mValue = value
            mRowColumnsData.Add(ColumnNumber, mColumnData)
        End Sub

        ''' <summary>
        ''' Tests the cell left in mColumnData by the last AddColumn, GetColumsData or
        ''' UpdateColumnValue call: true only for water, feed, auger and light, types 0 to 3.
        ''' </summary>
        Private Function IsOutputDeviceColumn() As Boolean
            Dim isOutputDevice As Boolean

            If CType(mColumnData.mColumnType, Int16) = COLUMN_TYPE.WATER Then
                isOutputDevice = True
            ElseIf mColumnData.mColumnType = COLUMN_TYPE.FEED Then
                isOutputDevice = True
            ElseIf mColumnData.mColumnType = COLUMN_TYPE.AUGER Then
                isOutputDevice = True
            ElseIf mColumnData.mColumnType = COLUMN_TYPE.LIGHT Then
                isOutputDevice = True
            Else
                isOutputDevice = False
            End If

            Return isOutputDevice
        End Function

    End Class

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' For platinum type 1103 only the day and start-time headers are added; any other type
        ' also gets an end-time header. CreateColumnsTemplates reads these headers by group index,
        ' so their order must match the day and time entries at the head of the group lists.
        If m_enumPlatinumType = 1103 Then
            m_strDayTimeColumnsHeaders.AddRange(New String() {CStr(Language("PP_Day")), CStr(Language("PP_FromTime"))})
        Else
            m_strDayTimeColumnsHeaders.AddRange(New String() {CStr(Language("PP_Day")), CStr(Language("PP_FromTime")), CStr(Language("PP_ToTime"))})
        End If
    End Sub

    ''' <summary>
    ''' Builds m_listColumnTemplate in group order, numbering columns from 0 with
    ''' m_intTableTotalColumns. Example: groups DAY, FROM_TIME, a water group with devices 1 and 2
    ''' connected, and a silo group with FeedByQuantity set give column 0 day, 1 start time, 2 and 3
    ''' water 1 and 2, and 4 silo 1. The dictionary is not cleared here, so on a second call the
    ''' first Add meets an existing key and throws ArgumentException.
    ''' </summary>
    Protected Sub CreateColumnsTemplates()
        Dim groupColumnType As COLUMN_TYPE

        m_intTableTotalColumns = 0

        ' Silo counter: each SILO group gets the next number from 1, used for its device id and
        ' display name.
        Dim valveNum As Byte = 1

        For i = 0 To m_listStrTableDevicesGroup.Count - 1
            ' This template serves the day and time cases; the device cases below build their own.
            m_structColumnTemplate = New ColumnTemplate
            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(i)
            m_structColumnTemplate.mColumnNumber = CType(m_intTableTotalColumns, Int16)
            m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(i))
            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup(i)
            m_structColumnTemplate.mDeviceNumber = -1

            groupColumnType = m_listenumTableDevicesGroup(i)
            Select Case groupColumnType
                Case COLUMN_TYPE.DAY, COLUMN_TYPE.FROM_TIME, COLUMN_TYPE.TO_TIME
                    ' Header i must exist, so a TO_TIME group needs the three-header list
                    ' InitializeTable builds for types other than 1103.
                    m_structColumnTemplate.mDeviceDisplayName = m_strDayTimeColumnsHeaders(i)
                    m_listColumnTemplate.Add(CType(m_intTableTotalColumns, Int16), m_structColumnTemplate)
                    m_intTableTotalColumns += 1

                Case COLUMN_TYPE.SILO
                    ' Silo columns exist only when feeding is by quantity; otherwise the group
                    ' adds no column and every later column number shifts down by one.
                    If (m_objProgramSetup.FeedByQuantity) Then
                        m_structColumnTemplate = New ColumnTemplate
                        m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(i)
                        m_structColumnTemplate.mColumnNumber = CType(m_intTableTotalColumns, Int16)
                        m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(i))
                        m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup(i)
                        m_structColumnTemplate.mDeviceID = m_objDevicesGroupsManager.ToDeviceID(m_structColumnTemplate.mDeviceName, CType(valveNum, Short), DeviceIOType.GroupDevice)
                        m_structColumnTemplate.mDeviceDisplayName = m_objDevicesGroupsManager.GroupNameForDisplay(CType(m_structColumnTemplate.mDeviceID, UInt32))
                        m_structColumnTemplate.mDeviceDisplayName &= " " & valveNum
                        m_structColumnTemplate.mDeviceNumber = valveNum
                        m_listColumnTemplate.Add(CType(m_intTableTotalColumns, Int16), m_structColumnTemplate)
                        m_intTableTotalColumns += 1
                        valveNum += CType(1, Byte)
                    End If

                Case COLUMN_TYPE.LIGHT_DIMMER
                    ' A group with no connected device adds no column.
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(m_listStrTableDevicesGroup(i), m_listenumTableGroupsTypeOfIO(i)) Then

                        m_listGroupConnectedDevices = m_objDevicesGroupsManager.GroupDevicesNumbers(m_listStrTableDevicesGroup(i), m_listenumTableGroupsCardsKind(i), True)
                        ' Dimmers on both card kinds are merged and sorted, so columns run in
                        ' ascending device number whatever card a dimmer sits on; for example [3,
                        ' 1] and [2] give columns for 1, 2 and 3.
                        m_listGroupConnectedDevices.AddRange(m_objDevicesGroupsManager.GroupDevicesNumbers(m_listStrTableDevicesGroup(i), CARD_KIND.Light_Dimmer8, True))
                        m_listGroupConnectedDevices.Sort()

                        For Each deviceNum In m_listGroupConnectedDevices
                            m_structColumnTemplate = New ColumnTemplate
                            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(i)
                            m_structColumnTemplate.mColumnNumber = CType(m_intTableTotalColumns, Int16)
                            m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(i))
                            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup(i)
                            ' Each column is tied to this device's id, which CopyDataForReceive
                            ' matches incoming pairs against and CopyDataForTransmit sends back.
                            m_structColumnTemplate.mDeviceID = m_objDevicesGroupsManager.GroupDeviceIDByDeviceNumber(m_structColumnTemplate.mDeviceName, deviceNum, m_listenumTableGroupsTypeOfIO(i))
                            m_structColumnTemplate.mDeviceDisplayName = m_objDevicesGroupsManager.GroupNameForDisplay(CType(m_structColumnTemplate.mDeviceID, UInt32))
                            m_structColumnTemplate.mDeviceDisplayName &= " " & deviceNum
                            m_structColumnTemplate.mDeviceNumber = deviceNum
                            m_listColumnTemplate.Add(CType(m_intTableTotalColumns, Int16), m_structColumnTemplate)
                            m_intTableTotalColumns += 1
                        Next
                    End If

                ' Any other type, including the four on/off types, gets one column per connected
                ' device in the order GroupDevicesNumbers returns them.
                Case Else
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(m_listStrTableDevicesGroup(i), m_listenumTableGroupsTypeOfIO(i)) Then

                        m_listGroupConnectedDevices = m_objDevicesGroupsManager.GroupDevicesNumbers(m_listStrTableDevicesGroup(i), m_listenumTableGroupsCardsKind(i), True)

                        For Each deviceNum In m_listGroupConnectedDevices
                            m_structColumnTemplate = New ColumnTemplate
                            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(i)
                            m_structColumnTemplate.mColumnNumber = CType(m_intTableTotalColumns, Int16)
                            m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(i))
                            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup(i)
                            m_structColumnTemplate.mDeviceID = m_objDevicesGroupsManager.GroupDeviceIDByDeviceNumber(m_structColumnTemplate.mDeviceName, deviceNum, m_listenumTableGroupsTypeOfIO(i))
                            m_structColumnTemplate.mDeviceDisplayName = m_objDevicesGroupsManager.GroupNameForDisplay(CType(m_structColumnTemplate.mDeviceID, UInt32))
                            m_structColumnTemplate.mDeviceDisplayName &= " " & deviceNum
                            m_structColumnTemplate.mDeviceNumber = deviceNum
                            m_listColumnTemplate.Add(CType(m_intTableTotalColumns, Int16), m_structColumnTemplate)
                            m_intTableTotalColumns += 1
                        Next
                    End If
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Needs template keys 0 to m_intTableTotalColumns - 1, which CreateColumnsTemplates numbers
    ''' without gaps; a CheckBox format turns the column into check-box cells, and any other format
    ''' string is applied as the column format.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        With dg_display

            For i As Integer = 0 To m_intTableTotalColumns - 1
                .TheDataGrid.Columns(i).HeaderText = m_listColumnTemplate(CType(i, Int16)).mDeviceDisplayName
                .ColumnAlignment(i) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
                If m_listColumnTemplate(CType(i, Int16)).mFormat = "CheckBox" Then

                    .ColumnPresentation(i) = New System.Windows.Forms.DataGridViewCheckBoxCell
                Else
                    .ColumnFormat(i) = m_listColumnTemplate(CType(i, Int16)).mFormat
                End If
            Next
        End With


        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Same count as TABLE_TOTAL_ROWS.
        m_intTableTotalRows = 50
    End Sub

    ''' <summary>
    ''' The grid's values go back into the rows CopyDataForTransmit sends, cell by cell.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Rows are looked up by key 0 to Count - 1, so this expects row keys without a gap; each
        ' row must also hold every column number below m_intTableTotalColumns, or
        ' UpdateColumnValue throws.
        For intRow As Integer = 0 To m_listRowsData.Count - 1
            For intColumn As Integer = 0 To m_intTableTotalColumns - 1
                m_listRowsData(CShort(intRow)).UpdateColumnValue(CShort(intColumn), dg_table.Item(intRow, intColumn, -1))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Fills the grid from m_listRowsData for all 50 rows, then lets the base class refresh its
    ''' help array from the grid table.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        For indexRow As Integer = 0 To TABLE_TOTAL_ROWS - 1
            ' Any exception, such as a row missing from m_listRowsData or a gap in a row's column
            ' keys, is swallowed: the rest of that row stays unfilled and the next row goes on.
            Try
                m_structRowLayout = m_listRowsData.Item(CType(indexRow, Int16))
                For i As Integer = 0 To m_structRowLayout.mRowColumnsData.Count - 1

                    m_structColumnTemplate = m_structRowLayout.mRowColumnsData.Item(CType(i, Int16))
                    ' Silo cells are found by name and converted to display weight in place, so
                    ' afterwards the row holds the shown weight, which CopyDataForTransmit
                    ' converts back with WeightToTransmit.
                    If m_structColumnTemplate.mDeviceName.Contains("Silo") Then
                        m_structColumnTemplate.mValue = WeightToViewNoFormat(CType(m_structColumnTemplate.mValue, Single))
                    End If

                    dg_table.AddData(m_structColumnTemplate.mValue, indexRow, i)
                Next

            Catch ex As Exception
            End Try
        Next

        MyBase.UpdateHelpArray(dg_table)

    End Sub


    ''' <summary>
    ''' Parses conv_buf, from position 1, into 50 RowLayouts stored in m_listRowsData.
    ''' m_listColumnTemplate must be built first, since every cell is placed by a template lookup.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()

        Dim intDeviceCounter As Int16
        Dim intRowCounter As Int16


        m_intIndex = 1

        For intRowCounter = 0 To 49
            m_structRowLayout = New RowLayout(m_listColumnTemplate)
            m_listDevicesValues = New List(Of Single)
            Dim intRowStart As Integer = m_intIndex
            Try

                ' All three header fields are read for every row, even when no end-time column is
                ' shown, so each record keeps the same layout.
                ElementConverterA(conv_buf, m_structDeviceData.Day, DataDirection.rcv_data, m_intIndex)
                ElementConverterA(conv_buf, m_structDeviceData.StartTime, DataDirection.rcv_data, m_intIndex)
                ElementConverterA(conv_buf, m_structDeviceData.EndTime, DataDirection.rcv_data, m_intIndex)

                ' The negative ids select the DAY and FROM_TIME templates by column type; the
                ' start time is stored as the text FromNumToTime returns.
                m_structRowLayout.AddColumn(-3, m_structDeviceData.Day)
                m_structRowLayout.AddColumn(-2, FromNumToTime(m_structDeviceData.StartTime))

                ' The end-time cell is added only when feeding is by quantity and the object is
                ' not one of the three named table types; otherwise the end time read is not kept
                ' in the row.
                If m_objProgramSetup.FeedByQuantity = 1 AndAlso (Me.GetType().Name <> "LightForFeedDaysNew" And Me.GetType().Name <> "LightForNoFeedDaysNew" And Me.GetType().Name <> "WaterAndFeedNew") Then
                    m_structRowLayout.AddColumn(-1, FromNumToTime(m_structDeviceData.EndTime))
                End If

                ' Each pair is placed by its device id; an id with no template is read past but
                ' not shown.
                For intDeviceCounter = 1 To m_intTotalConectedDevices
                    ElementConverterA(conv_buf, m_structDeviceData.DeviceInfo, DataDirection.rcv_data, m_intIndex)
                    ElementConverterA(conv_buf, m_structDeviceData.Value, DataDirection.rcv_data, m_intIndex)
                    m_structRowLayout.AddColumn(m_structDeviceData.DeviceInfo, m_structDeviceData.Value)
                Next

                ' Any exception in the row, including a duplicate column number in AddColumn,
                ' skips this Add. That row key is then missing from m_listRowsData, and the next
                ' row is read from the start of its own record.
                m_listRowsData.Add(CType(intRowCounter, Int16), m_structRowLayout)
            Catch ex As Exception
                ' Moves the read position to the start of the next record, m_intRecordSize past
                ' where this one began, however far the failed row had read.
                m_intIndex = intRowStart + m_intRecordSize
            End Try


        Next

    End Sub

    ''' <summary>
    ''' Writes the 50 rows back into conv_buf from position 1 in the layout CopyDataForReceive
    ''' reads. Every row key 0 to 49 must be present in m_listRowsData, or Item throws
    ''' KeyNotFoundException.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()

        Dim startindex As Int16 = 1

        Dim intDeviceCounter As Int16
        Dim intRowCounter As Int16

        m_intIndex = 1

        If Me.GetType().Name <> "LightForFeedDaysNew" And Me.GetType().Name <> "LightForNoFeedDaysNew" And Me.GetType().Name <> "WaterAndFeedNew" Then

            If m_objProgramSetup.FeedByQuantity = 1 AndAlso m_structRowLayout IsNot Nothing Then
                m_structDeviceData.EndTime = FromTimeToNum(CType(m_structRowLayout.GetColumsData("TO_TIME", m_intEndTimeColumn), String))
            End If
            ' startindex is the column just before the first device column: 1 for the three named
            ' types, 2 for any other. With 3 devices that gives columns 2 to 4 and 3 to 5.
            startindex = CType(startindex + 1, Short)

        End If

        For intRowCounter = 0 To 49

            m_structRowLayout = m_listRowsData.Item(CType(intRowCounter, Int16))

            ' Day and start time come from the fixed columns 0 and 1; the start-time text goes
            ' back to a number through FromTimeToNum.
            m_structDeviceData.Day = CType(m_structRowLayout.GetColumsData("DAY", DAY_COLUMN), Short)
            m_structDeviceData.StartTime = FromTimeToNum(CType(m_structRowLayout.GetColumsData("FROM_TIME", FROM_TIME_COLUMN), String))

            ' The end time is sent only when feeding is by quantity and the command id is neither
            ' 206 nor 207; otherwise 0 goes out, so the field stays in the record.
            If m_objProgramSetup.FeedByQuantity = 1 Then
                If m_intTableCommandID = CByte(206) Or m_intTableCommandID = CByte(207) Then
                    m_structDeviceData.EndTime = 0
                Else
                    m_structDeviceData.EndTime = FromTimeToNum(CType(m_structRowLayout.GetColumsData("TO_TIME", m_intEndTimeColumn), String))
                End If
            Else
                m_structDeviceData.EndTime = 0
            End If

            ElementConverterA(conv_buf, m_structDeviceData.Day, DataDirection.send_data, m_intIndex)
            ElementConverterA(conv_buf, m_structDeviceData.StartTime, DataDirection.send_data, m_intIndex)
            ElementConverterA(conv_buf, m_structDeviceData.EndTime, DataDirection.send_data, m_intIndex)

            For intDeviceCounter = 1 To m_intTotalConectedDevices

                ' Device cells are read from consecutive column numbers after startindex, so
                ' device columns must be contiguous and number m_intTotalConectedDevices; a silo
                ' cell holds display weight and is converted back with WeightToTransmit.
                If (m_structRowLayout.mRowColumnsData(CType(startindex + intDeviceCounter, Int16)).mDeviceName.Contains("Silo")) Then
                    m_structDeviceData.Value = CType(WeightToTransmit(CType(m_structRowLayout.mRowColumnsData(CType(startindex + intDeviceCounter, Int16)).mValue, Single)), Int16)
                Else
                    ' A check box cell comes back from the grid as True or False: on is sent as 1.
                    Dim objValue As Object = m_structRowLayout.mRowColumnsData(CType(startindex + intDeviceCounter, Int16)).mValue
                    ' A value that is not a boolean, such as a dimmer's 75, fails TryParse and is
                    ' converted directly; a value outside the Int16 range throws
                    ' OverflowException.
                    m_structDeviceData.Value = If(Boolean.TryParse(CStr(objValue), Nothing), CShort(If(CBool(objValue), 1, 0)), CType(objValue, Int16))
                End If
                ' Each device is sent with the id its column was made for.
                m_structDeviceData.DeviceInfo = m_structRowLayout.mRowColumnsData(CType(startindex + intDeviceCounter, Int16)).mDeviceID

                ElementConverterA(conv_buf, m_structDeviceData.DeviceInfo, DataDirection.send_data, m_intIndex)
                ElementConverterA(conv_buf, m_structDeviceData.Value, DataDirection.send_data, m_intIndex)

            Next

        Next

    End Sub


End Class
