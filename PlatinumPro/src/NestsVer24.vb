' Converts a table of timed nest settings between the controller's byte buffer, in-memory rows and
' a data grid. InitializeTable sizes each record from the number of connected NestOpen devices,
' then calls CreateColumnsTemplates to number the columns: row, time, then one per connected
' device. CopyDataForReceive decodes the buffer into RowLayout objects held in m_listRowsData.
' PrepareGridForDisplay and ConvertDataFromStructureToDataTable show those rows, UpdateStruct
' writes grid edits back into them, and CopyDataForTransmit encodes them again. NestMode is read
' first from the buffer and decides how device cells look, so receive must run before the grid
' methods.
Imports DalnoMex
Imports System.Windows.Forms
Public Class NestsVer24
    Inherits cPlatinumProTable
#Region "Members"
    ''' <summary>
    ''' Mode byte at the head of the buffer. The grid methods test only for 1, where device cells
    ''' are check boxes holding 0 or 1, and 0, where device cells show one of three NestCol labels.
    ''' </summary>
    Dim NestMode As Byte
    Dim m_intTotalNest As Byte
    ''' <summary>
    ''' The negative members double as pseudo device IDs. ROW is -2 and TO_TIME takes the next
    ''' value, -1, so RowLayout.AddColumn can tell them apart from real device IDs, which are never
    ''' negative when looked up. NESTOPEN marks per-device columns.
    ''' </summary>
    Protected Enum COLUMN_TYPE As Int16
        ROW = -2
        TO_TIME
        NESTOPEN = 0

    End Enum
    Protected m_listIntDevicesID As List(Of Integer)
    Dim TABLE_TOTAL_ROWS As Int32
    Protected Class ColumnTemplate
        Public Sub New()

        End Sub
        Public mDeviceName As String
        Public mDeviceID As Integer
        Public mDeviceNumber As Int16
        Public mValue As Object
        Public mColumnType As COLUMN_TYPE
        Public mColumnNumber As Int16
        Public mFormat As String

        ''' <summary>
        ''' Copies name, device number, value, type and column number only when the source exists
        ''' and has a non-empty name; otherwise the new object keeps default field values.
        ''' </summary>
        Public Sub New(ByVal existObj As ColumnTemplate)
            With Me
                If existObj IsNot Nothing AndAlso Not existObj.mDeviceName = "" Then
                    .mDeviceName = existObj.mDeviceName
                    .mDeviceNumber = existObj.mDeviceNumber
                    .mValue = existObj.mValue
                    .mColumnType = existObj.mColumnType
                    .mColumnNumber = existObj.mColumnNumber
                End If
            End With

        End Sub
    End Class
    ''' <summary>
    ''' One table row, with cells keyed by column number. It is placed against the shared column
    ''' templates passed in, which it reads but never changes.
    ''' </summary>
    Protected Class RowLayout
        Public Sub New(ByVal DevicesColumnsTemplate As Dictionary(Of Int16, ColumnTemplate))
            mlistDevicesColumnsTemplate = DevicesColumnsTemplate
            mColumnTypeGroupName = New Dictionary(Of COLUMN_TYPE, String)
            mRowColumnsData = New Dictionary(Of Int16, ColumnTemplate)

        End Sub
        ''' <summary>
        ''' A negative DeviceID is matched to a template by column type, and any other value by
        ''' device ID; the cell is stored under that template's column number. For example, -1 finds
        ''' the TO_TIME template at column 1. A value with no matching template is dropped silently.
        ''' </summary>
        Public Sub AddColumn(ByVal DeviceID As Int32, ByVal RawData As Object)
            Dim enumColumnType As COLUMN_TYPE
            Dim structColumnTemplate As ColumnTemplate
            If DeviceID < 0 Then
                ' const
                structColumnTemplate = (From Info In mlistDevicesColumnsTemplate.Values Where
                                (Info.mColumnType = DeviceID)).FirstOrDefault
            Else
                structColumnTemplate = (From Info In mlistDevicesColumnsTemplate.Values Where
                                (Info.mDeviceID = DeviceID)).FirstOrDefault
            End If
            If Not IsNothing(structColumnTemplate) Then
                enumColumnType = structColumnTemplate.mColumnType
                ' Keeps the first device name seen for each column type; GetDeviceGroupData uses
                ' it as a key.
                If Not mColumnTypeGroupName.ContainsKey(enumColumnType) Then
                    mColumnTypeGroupName.Add(enumColumnType, structColumnTemplate.mDeviceName)
                End If
                mColumnData = New ColumnTemplate
                mColumnData.mColumnNumber = structColumnTemplate.mColumnNumber
                mColumnData.mColumnType = enumColumnType
                mColumnData.mDeviceName = structColumnTemplate.mDeviceName
                mColumnData.mFormat = structColumnTemplate.mFormat
                mColumnData.mDeviceID = DeviceID
                mColumnData.mValue = RawData
                ' Add throws ArgumentException if this column already has a cell, for example when
                ' one record repeats a device ID.
                mRowColumnsData.Add(structColumnTemplate.mColumnNumber, mColumnData)
            End If


        End Sub
        Public mRowColumnsData As Dictionary(Of Int16, ColumnTemplate)
        Public mlistRawGroupsLayout As New Dictionary(Of String, Int16)
        Public mlistRawParsedGroupsLayout As New Dictionary(Of String, Byte())
        Public mbyteGroupDevicesLayoutAndValue As Byte()
        Private mlistDevicesColumnsTemplate As Dictionary(Of Int16, ColumnTemplate)
        Private mColumnTypeGroupName As Dictionary(Of COLUMN_TYPE, String)
        Public mColumnData As ColumnTemplate
        ''' <summary>
        ''' Matches on both name and column number and leaves the match in mColumnData. When nothing
        ''' matches, FirstOrDefault yields Nothing and reading mValue throws NullReferenceException.
        ''' </summary>
        Public Function GetColumsData(ByVal DeviceName As String, ByVal ColumnNumber As Int16) As Object

            mColumnData = (From Info In mRowColumnsData.Values Where
                                (Info.mDeviceName = DeviceName And Info.mColumnNumber = ColumnNumber)).FirstOrDefault
            Return mColumnData.mValue

        End Function
        ''' <summary>
        ''' Returns 0 when no cell of this type was added. Otherwise it looks up
        ''' mlistRawGroupsLayout by the type's group name, which throws KeyNotFoundException if that
        ''' name is absent.
        ''' </summary>
        Public Function GetDeviceGroupData(ByVal columnType As COLUMN_TYPE) As Object
            Dim tempResult As Object = Nothing
            tempResult = 0
            If mColumnTypeGroupName.ContainsKey(columnType) Then
                tempResult = mlistRawGroupsLayout(mColumnTypeGroupName(columnType))
            End If
            Return tempResult
        End Function
        ''' <summary>
        ''' Throws KeyNotFoundException if the row has no cell at ColumnNumber. The cell keeps its
        ''' template details and only its value changes.
        ''' </summary>
        Public Sub UpdateColumnValue(ByVal ColumnNumber As Int16, ByVal value As Object)
            mColumnData = mRowColumnsData(ColumnNumber)
            mRowColumnsData.Remove(ColumnNumber)
            mColumnData.mValue = value
            mRowColumnsData.Add(ColumnNumber, mColumnData)
        End Sub

    End Class

    Dim m_ListNestCoulmns As Dictionary(Of Int16, Int32)
    Dim m_listStrColumnsForamt As Dictionary(Of COLUMN_TYPE, String)
    Protected m_structColumnTemplate As ColumnTemplate
    Protected m_listColumnTemplate As Dictionary(Of Int16, ColumnTemplate)
    ''' <summary>
    ''' These four lists are parallel. CreateColumnsTemplates reads all of them at the same index,
    ''' so they must keep the same length and order.
    ''' </summary>
    Protected m_listStrTableDevicesGroup As List(Of String)
    Protected m_listenumTableDevicesGroup As List(Of COLUMN_TYPE)
    Protected m_listenumTableGroupsTypeOfIO As List(Of TypeOfIO)
    Protected m_listenumTableGroupsCardsKind As List(Of CARD_KIND)

    Protected m_listGroupConnectedDevices As List(Of Int16)
    ''' <summary>
    ''' Maps a 0-based row index to its row. CopyDataForReceive fills it; transmit and the grid
    ''' methods expect every index from 0 to TABLE_TOTAL_ROWS - 1.
    ''' </summary>
    Protected m_listRowsData As Dictionary(Of Int16, RowLayout)
    Protected m_structRowLayout As RowLayout
    ''' <summary>
    ''' These fixed positions hold only while ROW and TO_TIME are the first two groups passed to
    ''' CreateColumnsTemplates.
    ''' </summary>
    Protected Const ROW_COLUMN As Byte = 0
    Protected Const TIME_COLUMN As Byte = 1
#End Region
    ''' <summary>
    ''' Numbers columns from 0 in group order. ROW and TO_TIME each get one column with device
    ''' number -1. Any other group gets one column per connected device, or none if no device in it
    ''' is connected. Example: ROW, TO_TIME and NestOpen with devices 1 and 3 connected give columns
    ''' 0, 1, 2 (device 1) and 3 (device 3), so m_intTableTotalColumns ends at 4.
    ''' </summary>
    Protected Sub CreateColumnsTemplates()
        m_intTableTotalColumns = 0

        For intIndex2 As Integer = 0 To m_listStrTableDevicesGroup.Count - 1
            m_structColumnTemplate = New ColumnTemplate
            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(intIndex2)
            m_structColumnTemplate.mColumnNumber = m_intTableTotalColumns
            ' The format lookup throws KeyNotFoundException if the group's column type has no
            ' entry.
            m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(intIndex2))
            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup(intIndex2)
            m_structColumnTemplate.mDeviceNumber = -1
            Select Case m_listenumTableDevicesGroup(intIndex2)
                Case COLUMN_TYPE.ROW, COLUMN_TYPE.TO_TIME
                    ' Add throws on an existing column number, so m_listColumnTemplate must be
                    ' empty on entry.
                    m_listColumnTemplate.Add(m_intTableTotalColumns, m_structColumnTemplate)
                    m_intTableTotalColumns += 1
                Case Else
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(m_listStrTableDevicesGroup(intIndex2), m_listenumTableGroupsTypeOfIO(intIndex2)) Then
                        m_listGroupConnectedDevices = m_objDevicesGroupsManager.GroupDevicesNumbers(m_listStrTableDevicesGroup(intIndex2), m_listenumTableGroupsCardsKind(intIndex2), True)

                        For Each intNumer As Int16 In m_listGroupConnectedDevices

                            m_structColumnTemplate = New ColumnTemplate
                            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(intIndex2)
                            m_structColumnTemplate.mColumnNumber = m_intTableTotalColumns
                            m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(intIndex2))

                            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup(intIndex2)

                            ' CopyDataForReceive later matches the IDs it reads from the buffer
                            ' against this ID.
                            m_structColumnTemplate.mDeviceID = m_objDevicesGroupsManager.GroupDeviceIDByDeviceNumber(m_structColumnTemplate.mDeviceName, intNumer, m_listenumTableGroupsTypeOfIO(intIndex2))
                            m_structColumnTemplate.mDeviceNumber = intNumer
                            m_listColumnTemplate.Add(m_intTableTotalColumns, m_structColumnTemplate)
                            m_intTableTotalColumns += 1
                        Next
                    End If
            End Select

        Next
    End Sub
    ''' <summary>
    ''' Must run before the data and grid methods, because it fixes the record size and column
    ''' layout they rely on.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTotalConectedDevices = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("NestOpen", CType(1, TypeOfIO))
        m_structDeviceData = New structDeviceData
        ' A record is one time value plus one ID/value pair per connected NestOpen device. If
        ' sizeof gave 4, 2 and 2 bytes for DeviceData, DeviceValue and NestTime, three connected
        ' devices would make a record (4 + 2) * 3 + 2 = 20 bytes.
        m_intRecordSize = (DalnoMex.Utilities.sizeof(m_structDeviceData.DeviceData) + DalnoMex.Utilities.sizeof(m_structDeviceData.DeviceValue)) * m_intTotalConectedDevices
        m_intRecordSize += DalnoMex.Utilities.sizeof(m_structDeviceData.NestTime)
        m_intTotalTableDataSize = TABLE_TOTAL_ROWS * m_intRecordSize + DalnoMex.Utilities.sizeof(NestMode)

        ' NestOpen is inserted into all four parallel lists at the same index so they stay
        ' aligned.
        m_listStrTableDevicesGroup.Insert(m_intIndex, "NestOpen")
        m_listenumTableDevicesGroup.Insert(m_intIndex, COLUMN_TYPE.NESTOPEN)
        m_listenumTableGroupsTypeOfIO.Insert(m_intIndex, CType(1, TypeOfIO))
        m_listenumTableGroupsCardsKind.Insert(m_intIndex, CARD_KIND.TYPE_CPL_NESTS)
        m_intTableTotalRows = TABLE_TOTAL_ROWS
        ' Rows are cleared so that the next receive can Add each row index fresh.
        m_listRowsData.Clear()
        CreateColumnsTemplates()

    End Sub
    ''' <summary>
    ''' Scratch holder for one decoded field set; each field's type sets how many bytes that element
    ''' takes in the buffer.
    ''' </summary>
    Public Class structDeviceData
        Public NestTime As Int16
        Public DeviceData As Int32
        Public DeviceValue As Int16

    End Class
    Protected m_structDeviceData As structDeviceData
    Protected m_intTotalConectedDevices As Int16
    Protected m_intIndex As Int16
    Private m_listConnectedNestOpen As List(Of Int16)

    Private m_listConnectedNestClose As List(Of Int16)

    ''' <summary>
    ''' Buffer layout from offset 1: the mode byte, then for each row a time value followed by one
    ''' device ID and value per connected device. i is the running offset, and each conversion
    ''' advances it.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        Dim i As Int32 = 1

        m_structRowLayout = New RowLayout(m_listColumnTemplate)

        DalnoMex.Utilities.ElementConverterA(conv_buf, NestMode, DataDirection.VTDTTransmit, i)

        For rowNumber As Integer = 0 To TABLE_TOTAL_ROWS - 1

            m_structRowLayout = New RowLayout(m_listColumnTemplate)

            ' A row that throws is logged and stored with default values, and i moves to the start
            ' of the next record so later rows are read from their own offsets.
            Dim intRowStart As Int32 = i
            Try

                DalnoMex.Utilities.ElementConverterA(conv_buf, m_structDeviceData.NestTime, DataDirection.VTDTTransmit, i)

                m_structRowLayout.AddColumn(COLUMN_TYPE.ROW, rowNumber + 1)
                m_structRowLayout.AddColumn(COLUMN_TYPE.TO_TIME, Utilities.FromNumToTime(m_structDeviceData.NestTime))


                For devicesCounter As Integer = 1 To m_intTotalConectedDevices
                    DalnoMex.Utilities.ElementConverterA(conv_buf, m_structDeviceData.DeviceData, DataDirection.VTDTTransmit, i)
                    DalnoMex.Utilities.ElementConverterA(conv_buf, m_structDeviceData.DeviceValue, DataDirection.VTDTTransmit, i)
                    ' DeviceData is treated as a device ID, so the value goes to the column whose
                    ' template has that ID.
                    m_structRowLayout.AddColumn(m_structDeviceData.DeviceData, m_structDeviceData.DeviceValue)
                Next
                ' Add throws if this row index already exists; the catch then stores a default row
                ' in its place.
                m_listRowsData.Add(rowNumber, m_structRowLayout)
            Catch ex As Exception
                Utilities.WriteErrorToFile("Nest Table", "CopyDataForReceive", CType(m_intControllerID, Byte), m_intTableCommandID, ex.ToString, 0, False, "", False)
                i = intRowStart + m_intRecordSize
                m_structRowLayout = New RowLayout(m_listColumnTemplate)
                m_structRowLayout.AddColumn(COLUMN_TYPE.ROW, rowNumber + 1)
                m_structRowLayout.AddColumn(COLUMN_TYPE.TO_TIME, Utilities.FromNumToTime(CShort(0)))
                ' Each NestOpen template gets a cell with value 0, so a default row has the same
                ' columns as a decoded one.
                For Each structTemplate As ColumnTemplate In m_listColumnTemplate.Values
                    If structTemplate.mColumnType = COLUMN_TYPE.NESTOPEN Then
                        m_structRowLayout.AddColumn(structTemplate.mDeviceID, CShort(0))
                    End If
                Next
                m_listRowsData(rowNumber) = m_structRowLayout
            End Try

        Next
    End Sub

    ''' <summary>
    ''' Mirrors CopyDataForReceive, writing the mode byte and then each row's time and device pairs
    ''' at the same offsets. It has no error handling, so a missing row or cell throws to the
    ''' caller.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Dim i As Int32 = 1
        DalnoMex.Utilities.ElementConverterA(conv_buf, NestMode, DataDirection.VTDTReceive, i)


        For intRowNumber As Integer = 0 To TABLE_TOTAL_ROWS - 1

            m_structRowLayout = m_listRowsData(intRowNumber)
            ' The time is fetched by the name "TO_TIME" at column 1, so the time template's device
            ' name must be that string.
            m_structDeviceData.NestTime = Utilities.FromTimeToNum(m_structRowLayout.GetColumsData("TO_TIME", TIME_COLUMN))
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_structDeviceData.NestTime, DataDirection.VTDTReceive, i)

            For intDeviceIDCounter As Integer = 1 To m_intTotalConectedDevices
                ' Device cells start at column 2, so 1 + counter walks them in order; a row needs
                ' one cell per connected device.
                m_structDeviceData.DeviceData = m_structRowLayout.mRowColumnsData(1 + intDeviceIDCounter).mDeviceID
                m_structDeviceData.DeviceValue = m_structRowLayout.mRowColumnsData(1 + intDeviceIDCounter).mValue
                DalnoMex.Utilities.ElementConverterA(conv_buf, m_structDeviceData.DeviceData, DataDirection.VTDTReceive, i)
                DalnoMex.Utilities.ElementConverterA(conv_buf, m_structDeviceData.DeviceValue, DataDirection.VTDTReceive, i)
            Next
        Next

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = TABLE_TOTAL_ROWS
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim intColumnCounter As Byte = 1

        dg_display.TheDataGrid.Columns(ROW_COLUMN).ReadOnly = True
        For intColumn As Integer = 0 To m_intTableTotalColumns - 1

            dg_display.ColumnAlignment(intColumn) = DataGridViewContentAlignment.MiddleCenter
        Next
        dg_display.TheDataGrid.Columns(ROW_COLUMN).HeaderText = Language.Item("PP_Nest0")


        dg_display.TheDataGrid.Columns(TIME_COLUMN).HeaderText = Language.Item("History_Time")

        dg_display.ColumnFormat(ROW_COLUMN) = "{0:0}"

        dg_display.ColumnFormat(TIME_COLUMN) = "{0:00:00}"

        ' Walks every possible NestOpen index and gives each connected device the next column from
        ' 2 upward, headed by its index. This lines up with the template columns when connected
        ' devices are numbered in ascending order.
        For intIndex As Int16 = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("NestOpen", CType(1, TypeOfIO))

            If m_objDevicesGroupsManager.IsDeviceConnected("NestOpen", intIndex, CType(1, TypeOfIO)) Then
                intColumnCounter += 1
                If NestMode = 1 Then
                    dg_display.ColumnPresentation(intColumnCounter) = New DataGridViewCheckBoxCell
                Else
                    ' Three-state choices need a connected device in both NestOpen and NestClose;
                    ' otherwise the device columns are read-only.
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("NestOpen", CType(1, TypeOfIO)) And m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("NestClose", CType(1, TypeOfIO)) Then
                        dg_display.ColumnPresentation(intColumnCounter) = New DataGridViewComboBoxCell
                        For intRowNumber As Int16 = 0 To CType(m_intTableTotalRows - 1, Int16)
                            dg_display.ComboCellList(intRowNumber, intColumnCounter) = Language.Item("NestCol0")
                            dg_display.ComboCellList(intRowNumber, intColumnCounter) = Language.Item("NestCol1")
                            dg_display.ComboCellList(intRowNumber, intColumnCounter) = Language.Item("NestCol2")
                        Next
                    Else
                        dg_display.TheDataGrid.Columns(intColumnCounter).ReadOnly = True
                    End If
                End If

                dg_display.TheDataGrid.Columns(intColumnCounter).HeaderText = intIndex
            End If

        Next
        Return True
    End Function
    ''' <summary>
    ''' A row that throws is logged and its remaining columns stay unfilled; the loop then moves to
    ''' the next row.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        For rowCounter As Integer = 0 To m_listRowsData.Count - 1

            Try


                m_structRowLayout = m_listRowsData(rowCounter)

                For columnNumber As Integer = 0 To m_structRowLayout.mRowColumnsData.Count - 1
                    If NestMode = 0 And columnNumber > 1 Then
                        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("NestOpen", CType(1, TypeOfIO)) And m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("NestClose", CType(1, TypeOfIO)) Then
                            If m_structRowLayout.mRowColumnsData.ContainsKey(columnNumber) Then
                                m_structColumnTemplate = m_structRowLayout.mRowColumnsData(columnNumber)
                                ' The stored value picks the label: a value of 2 gives the key
                                ' "NestCol2", one of the same labels the combo cells offer.
                                dg_table.AddData(Language.Item("NestCol" & m_structColumnTemplate.mValue), rowCounter, columnNumber)
                            End If
                        Else
                            ' Unless both groups have a connected device, device cells show a
                            ' placeholder instead of their value.
                            dg_table.AddData(Language.Item("---"), rowCounter, columnNumber)
                        End If
                    Else
                        If m_structRowLayout.mRowColumnsData.ContainsKey(columnNumber) Then
                            m_structColumnTemplate = m_structRowLayout.mRowColumnsData(columnNumber)
                            dg_table.AddData(m_structColumnTemplate.mValue, rowCounter, columnNumber)
                        End If

                    End If
                Next
            Catch ex As Exception
                Utilities.WriteErrorToFile("NestVer24", "ConvertDataFromStructureToDataTable", CType(m_intControllerID, Byte), m_intTableCommandID, ex.ToString, 0, False, "", False)
            End Try
        Next
        MyBase.UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Copies grid edits into m_listRowsData so that CopyDataForTransmit sends them. Any exception
    ''' is logged and sets AbortTransmit, telling the caller to skip sending.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try

            For intColumn As Integer = 0 To m_intTableTotalColumns - 1
                If NestMode = 1 And intColumn > 1 Then
                    For rowCounter As Integer = 0 To m_intTableTotalRows - 1
                        Dim objTempObject As Object = dg_table.Item(rowCounter, intColumn, -1)
                        ' Check-box cells are compared as text: "True" becomes 1 and anything else
                        ' becomes 0.
                        If objTempObject = "True" Then
                            objTempObject = 1
                        Else
                            objTempObject = 0
                        End If
                        m_listRowsData(rowCounter).UpdateColumnValue(intColumn, objTempObject)
                    Next
                Else
                    For rowCounter As Integer = 0 To m_intTableTotalRows - 1
                        Dim objTempObject As Object
                        ' In the other modes, device columns take the display value when both
                        ' groups are connected and 0 otherwise; the row and time columns take the
                        ' table value.
                        If intColumn > 1 Then
                            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("NestOpen", CType(1, TypeOfIO)) And m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("NestClose", CType(1, TypeOfIO)) Then
                                objTempObject = dg_display.Item(rowCounter, intColumn)
                            Else
                                objTempObject = 0
                            End If
                        Else
                            objTempObject = dg_table.Item(rowCounter, intColumn, -1)
                        End If
                        m_listRowsData(rowCounter).UpdateColumnValue(intColumn, objTempObject)
                    Next
                End If
            Next

        Catch ex As Exception
            Utilities.WriteErrorToFile("Device", "UpdateStruct", 0, 0, ex.Message, 0, False, "", False)
            AbortTransmit = True
        End Try
    End Sub
End Class
