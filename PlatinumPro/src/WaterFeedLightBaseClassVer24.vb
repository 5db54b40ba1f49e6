' Moves a fixed 50-row schedule table between a packed buffer and a display grid. Each record
' holds a day, a start time, an end time and then a run of device ID/value pairs. InitializeTable
' sets the time formats and day/time headers, and CreateColumnsTemplates turns the parallel group
' lists into numbered column templates. Those templates then drive RowLayout.AddColumn while
' CopyDataForReceive parses records, and PrepareGridForDisplay when it sets headers and formats.
' CopyDataForTransmit writes rows back in the same field order that was read. Option Strict Off
' lets the Object-typed cell values convert implicitly, and the shared scratch fields carry state
' between these steps.
Option Strict Off

Imports DalnoMex

Public Class WaterFeedLightBaseClassVer24
    Inherits cPlatinumProTable

#Region "Variables"
    ''' <summary>
    ''' Fixed row count. Receive, display and transmit all loop over keys 0 to 49 of m_listRowsData.
    ''' </summary>
    Protected Const TABLE_TOTAL_ROWS As Int16 = 50
    ''' <summary>
    ''' Column numbers that CopyDataForTransmit passes to GetColumsData for the day and start-time
    ''' cells. They only match when the day and time groups come first in the group lists.
    ''' </summary>
    Protected Const DAY_COLUMN As Byte = 0
    Protected Const FROM_TIME_COLUMN As Byte = 1
    Protected Const TO_TIME_COLUMN As Byte = 2

    ''' <summary>
    ''' Column number used to look up the TO_TIME cell on transmit, in place of TO_TIME_COLUMN.
    ''' </summary>
    Protected m_intEndTimeColumn As Byte

    ''' <summary>
    ''' Parsed rows keyed by row number. A key is missing when its record failed to parse.
    ''' </summary>
    Protected m_listRowsData As Dictionary(Of Short, RowLayout)
    Protected m_listStruct_DeviceData As Dictionary(Of Short, RowLayout)

    ''' <summary>
    ''' Scratch row shared by receive, transmit and display. After each call it holds whichever row
    ''' was handled last.
    ''' </summary>
    Protected m_structRowLayout As RowLayout

    ''' <summary>
    ''' Header texts read by group position, so entry n labels the group at index n of
    ''' m_listStrTableDevicesGroup.
    ''' </summary>
    Protected m_strDayTimeColumnsHeaders As List(Of String)

    Protected m_enumDeviceByColumn As SortedList(Of Short, UInteger)

    Protected m_intTableTotalDevices As Short
    ''' <summary>
    ''' Column templates keyed by column number, running 0 to m_intTableTotalColumns - 1 with no
    ''' gaps.
    ''' </summary>
    Protected m_listTableConnectedDevices As Dictionary(Of String, List(Of Short))
    Protected m_listGroupConnectedDevices As List(Of Short)

    Protected m_structColumnTemplate As ColumnTemplate
    Protected m_listColumnTemplate As Dictionary(Of Short, ColumnTemplate)

    ''' <summary>
    ''' The four lists below are parallel: the same index describes one group's name, column type,
    ''' IO type and card kind.
    ''' </summary>
    Protected m_listStrTableDevicesGroup As List(Of String)
    Protected m_listenumTableDevicesGroup As List(Of COLUMN_TYPE)
    Protected m_listenumTableGroupsTypeOfIO As List(Of TypeOfIO)
    Protected m_listenumTableGroupsCardsKind As List(Of CARD_KIND)

    ''' <summary>
    ''' Read/write cursor into conv_buf. Both receive and transmit start it at 1.
    ''' </summary>
    Protected m_intIndex As Short
    Protected m_listDevicesValues As Object

    ''' <summary>
    ''' Display format per column type. CreateColumnsTemplates looks up every group's type here, so
    ''' a type with no entry makes that lookup throw.
    ''' </summary>
    Private m_listStrColumnsForamt As Dictionary(Of COLUMN_TYPE, String)

    Protected m_structDeviceData As structDeviceData

    ''' <summary>
    ''' Number of device ID/value pairs in each record, used by both receive and transmit.
    ''' </summary>
    Protected m_intTotalConectedDevices As Int16
#End Region

    ''' <summary>
    ''' The base initialisation runs first because the branches below read m_enumPlatinumType and
    ''' m_objProgramSetup.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Add in order to handle situation of one format for rows of lights days. 
        Select Case m_enumPlatinumType
            ' The colons in these formats are literal, so the number is split into digit pairs.
            ' "{0:00:00}" turns 930 into "09:30", and "{0:00:00:00}" turns 93015 into "09:30:15".
            Case 1107, 1115, 1119
                If m_objProgramSetup.FeedByQuantity Then
                    m_listStrColumnsForamt.Add(COLUMN_TYPE.FROM_TIME, "{0:00:00}")
                    m_listStrColumnsForamt.Add(COLUMN_TYPE.TO_TIME, "{0:00:00}")
                Else
                    m_listStrColumnsForamt.Add(COLUMN_TYPE.FROM_TIME, "{0:00:00:00}")
                    m_listStrColumnsForamt.Add(COLUMN_TYPE.TO_TIME, "{0:00:00:00}")
                End If
            Case Else
                m_listStrColumnsForamt.Add(COLUMN_TYPE.FROM_TIME, "{0:00:00}")
                m_listStrColumnsForamt.Add(COLUMN_TYPE.TO_TIME, "{0:00:00}")
        End Select


        '' 3000 got a problem with setting this field via tablePrefix but it probably because not completed work with parsers..
        If m_enumPlatinumType = 1103 Then
            ' Only two headers here, so a TO_TIME group at index 2 would find no header and the
            ' lookup in CreateColumnsTemplates would throw.
            m_strDayTimeColumnsHeaders.AddRange(New String() {Language("PP_Day"), Language("PP_FromTime")})
        Else
            m_strDayTimeColumnsHeaders.AddRange(New String() {Language("PP_Day"), Language("PP_FromTime"), Language("PP_ToTime")})
        End If

    End Sub

    ''' <summary>
    ''' Builds one template per output column by walking the group lists in order. Day/time groups
    ''' give one column each, silo groups give one column only in feed-by-quantity mode, and device
    ''' groups give one column per connected device number. Column numbers restart at 0 but
    ''' m_listColumnTemplate is not cleared, so it must be empty on entry or Add throws on a
    ''' repeated key.
    ''' </summary>
    Protected Sub CreateColumnsTemplates()
        ' Counts silo columns across all silo groups. The first silo shown is numbered 1, the
        ' second 2, and so on.
        Dim iDeviceNumber As Byte = 1

        m_intTableTotalColumns = 0
        For intIndex As Integer = 0 To (m_listStrTableDevicesGroup.Count - 1)
            m_structColumnTemplate = New ColumnTemplate
            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(intIndex)
            m_structColumnTemplate.mColumnNumber = m_intTableTotalColumns
            m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(intIndex))
            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup(intIndex)
            ' -1 marks a column that is not tied to a device.
            m_structColumnTemplate.mDeviceNumber = -1
            Select Case m_listenumTableDevicesGroup(intIndex)
                Case COLUMN_TYPE.DAY, COLUMN_TYPE.FROM_TIME, COLUMN_TYPE.TO_TIME
                    ' Uses the group index as the header index, which is why the day/time groups
                    ' must sit at the head of the list.
                    m_structColumnTemplate.mDeviceDisplayName = m_strDayTimeColumnsHeaders(intIndex)
                    m_listColumnTemplate.Add(m_intTableTotalColumns, m_structColumnTemplate)
                    m_intTableTotalColumns += 1
                Case COLUMN_TYPE.SILO

                    ' Activate Silo only in feed by kilo mode. 
                    If m_objProgramSetup.FeedByQuantity Then

                        m_structColumnTemplate = New ColumnTemplate

                        m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(intIndex)
                        m_structColumnTemplate.mColumnNumber = m_intTableTotalColumns

                        m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(intIndex))

                        m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup(intIndex)
                        ' Silo IDs come from the group name plus this running counter, not from a
                        ' connected-device query.
                        m_structColumnTemplate.mDeviceID = m_objDevicesGroupsManager.ToDeviceID(m_structColumnTemplate.mDeviceName, iDeviceNumber, DeviceIOType.Output)
                        m_structColumnTemplate.mDeviceDisplayName = m_objDevicesGroupsManager.GroupNameForDisplay(m_structColumnTemplate.mDeviceID)
                        m_structColumnTemplate.mDeviceDisplayName &= " " + CStr(iDeviceNumber)
                        m_structColumnTemplate.mDeviceNumber = iDeviceNumber

                        m_listColumnTemplate.Add(m_intTableTotalColumns, m_structColumnTemplate)
                        m_intTableTotalColumns += 1

                        iDeviceNumber += 1
                    End If
                Case COLUMN_TYPE.LIGHT_DIMMER

                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(m_listStrTableDevicesGroup(intIndex), m_listenumTableGroupsTypeOfIO(intIndex)) Then

                        ' Device numbers from the group's own card kind and from dimmer cards are
                        ' merged and then sorted. For example, [4, 1] plus [2] gives columns for
                        ' 1, 2 and 4, in that order.
                        m_listGroupConnectedDevices = m_objDevicesGroupsManager.GroupDevicesNumbers(m_listStrTableDevicesGroup(intIndex), m_listenumTableGroupsCardsKind(intIndex), True)
                        m_listGroupConnectedDevices.AddRange(m_objDevicesGroupsManager.GroupDevicesNumbers(m_listStrTableDevicesGroup(intIndex), CARD_KIND.DIMER_CARD, True))
                        ' A device reported by both queries would appear twice and get two
                        ' columns.
                        m_listGroupConnectedDevices.Sort()

                        For Each iDevice In m_listGroupConnectedDevices

                            m_structColumnTemplate = New ColumnTemplate

                            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(intIndex)
                            m_structColumnTemplate.mColumnNumber = m_intTableTotalColumns

                            m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(intIndex))

                            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup(intIndex)
                            m_structColumnTemplate.mDeviceID = m_objDevicesGroupsManager.GroupDeviceIDByDeviceNumber(m_structColumnTemplate.mDeviceName, iDevice, m_listenumTableGroupsTypeOfIO(intIndex))
                            m_structColumnTemplate.mDeviceDisplayName = m_objDevicesGroupsManager.GroupNameForDisplay(m_structColumnTemplate.mDeviceID)
                            m_structColumnTemplate.mDeviceDisplayName &= " " + CStr(iDevice)
                            m_structColumnTemplate.mDeviceNumber = iDevice

                            m_listColumnTemplate.Add(m_intTableTotalColumns, m_structColumnTemplate)
                            m_intTableTotalColumns += 1


                        Next
                    End If
                Case Else
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(m_listStrTableDevicesGroup(intIndex), m_listenumTableGroupsTypeOfIO(intIndex)) Then

                        ' One column per connected device of this card kind, in the order the
                        ' manager returns them.
                        m_listGroupConnectedDevices = m_objDevicesGroupsManager.GroupDevicesNumbers(m_listStrTableDevicesGroup(intIndex), m_listenumTableGroupsCardsKind(intIndex), True)

                        For Each iDevice In m_listGroupConnectedDevices

                            m_structColumnTemplate = New ColumnTemplate

                            m_structColumnTemplate.mColumnType = m_listenumTableDevicesGroup(intIndex)
                            m_structColumnTemplate.mColumnNumber = m_intTableTotalColumns

                            m_structColumnTemplate.mFormat = m_listStrColumnsForamt(m_listenumTableDevicesGroup(intIndex))

                            m_structColumnTemplate.mDeviceName = m_listStrTableDevicesGroup(intIndex)
                            m_structColumnTemplate.mDeviceID = m_objDevicesGroupsManager.GroupDeviceIDByDeviceNumber(m_structColumnTemplate.mDeviceName, iDevice, m_listenumTableGroupsTypeOfIO(intIndex))
                            m_structColumnTemplate.mDeviceDisplayName = m_objDevicesGroupsManager.GroupNameForDisplay(m_structColumnTemplate.mDeviceID)
                            m_structColumnTemplate.mDeviceDisplayName &= " " + CStr(iDevice)
                            m_structColumnTemplate.mDeviceNumber = iDevice

                            m_listColumnTemplate.Add(m_intTableTotalColumns, m_structColumnTemplate)
                            m_intTableTotalColumns += 1
                        Next

                    End If
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Assumes the grid already has m_intTableTotalColumns columns. It always returns True.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        PrepareGridForDisplay = True

        For Column As Integer = 0 To (m_intTableTotalColumns - 1)
            dg_display.TheDataGrid.Columns(Column).HeaderText = m_listColumnTemplate(Column).mDeviceDisplayName
            dg_display.ColumnAlignment(Column) = DataGridViewContentAlignment.MiddleCenter
            ' "CheckBox" selects a check-box cell. Any other format string is applied as a numeric
            ' display format.
            If m_listColumnTemplate(Column).mFormat = "CheckBox" Then
                dg_display.ColumnPresentation(Column) = New DataGridViewCheckBoxCell
            Else
                dg_display.ColumnFormat(Column) = m_listColumnTemplate(Column).mFormat

            End If
        Next

    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = TABLE_TOTAL_ROWS
    End Sub

    ''' <summary>
    ''' Copies each parsed row into the grid table, cell by cell. A missing row, or a missing column
    ''' key within a row, throws inside the Try. That row, or the rest of it, is left empty and the
    ''' loop moves on.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        For i As Integer = 0 To (TABLE_TOTAL_ROWS - 1)
            Try
                m_structRowLayout = m_listRowsData(i)
                ' Cells are looked up by key 0 to Count - 1, which assumes a row's column numbers
                ' are contiguous from 0.
                For j As Integer = 0 To (m_structRowLayout.mRowColumnsData.Count() - 1)

                    m_structColumnTemplate = m_structRowLayout.mRowColumnsData(j)

                    If m_structColumnTemplate.mDeviceName.Contains("Silo") Then
                        ' ColumnTemplate is a class, so this rewrites the value stored in the row
                        ' itself. CopyDataForTransmit then converts it back with WeightToTransmit.
                        m_structColumnTemplate.mValue = WeightToViewNoFormat(m_structColumnTemplate.mValue)
                    End If

                    dg_table.AddData(m_structColumnTemplate.mValue, i, j)

                Next
            Catch ex As Exception
            End Try
        Next
        MyBase.UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Parses 50 records from conv_buf into m_listRowsData. The field order is fixed: day, start
    ''' time, end time, then m_intTotalConectedDevices pairs of device ID and value. Day/time fields
    ''' go to cells by their negative COLUMN_TYPE. Device pairs go to the template whose mDeviceID
    ''' matches; a pair with no matching template is dropped silently.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()

        m_intIndex = 1


        For iRowNum As Int16 = 0 To TABLE_TOTAL_ROWS - 1

            m_structRowLayout = New RowLayout(m_listColumnTemplate)
            m_listDevicesValues = New List(Of Single)
            ' Remembered so a failed row can skip to the next record boundary.
            Dim intRowStart As Integer = m_intIndex

            Try

                ElementConverterA(conv_buf, m_structDeviceData.Day, DataDirection.Conv2Num, m_intIndex)
                ElementConverterA(conv_buf, m_structDeviceData.StartTime, DataDirection.Conv2Num, m_intIndex)
                ElementConverterA(conv_buf, m_structDeviceData.EndTime, DataDirection.Conv2Num, m_intIndex)

                ' COLUMN_TYPE.DAY is -3, so AddColumn matches the template by column type rather
                ' than by device ID.
                m_structRowLayout.AddColumn(COLUMN_TYPE.DAY, m_structDeviceData.Day)

                Select Case m_enumPlatinumType  ' m_enumControllerFamily <-- Change to m_enumPlatinumType b/c problem with 60012CODE in 3000
                    Case 1107, 1115, 1119

                        If m_objProgramSetup.FeedByQuantity Then
                            ' Feed-by-quantity on these types keeps hours and minutes only.
                            ' Otherwise seconds are kept, matching the "00:00:00:00" format set in
                            ' InitializeTable.
                            m_structRowLayout.AddColumn(COLUMN_TYPE.FROM_TIME, FromNumToTime(m_structDeviceData.StartTime))
                        Else
                            m_structRowLayout.AddColumn(COLUMN_TYPE.FROM_TIME, FromNumToTime_sec(m_structDeviceData.StartTime))
                        End If
                    Case Else
                        m_structRowLayout.AddColumn(COLUMN_TYPE.FROM_TIME, FromNumToTime(m_structDeviceData.StartTime))
                End Select


                If m_objProgramSetup.FeedByQuantity Then

                    ' The end time is still consumed from the buffer, but these three subclasses
                    ' get no TO_TIME cell. This shifts where their device cells start.
                    If Me.GetType().Name <> "LightForFeedDaysVer24" And Me.GetType().Name <> "LightForNoFeedDaysVer24" And Me.GetType().Name <> "WaterAndFeedVer24" Then
                        m_structRowLayout.AddColumn(COLUMN_TYPE.TO_TIME, FromNumToTime(m_structDeviceData.EndTime))
                    End If
                End If

                For iDevice As Integer = 1 To m_intTotalConectedDevices
                    ElementConverterA(conv_buf, m_structDeviceData.DeviceInfo, DataDirection.Conv2Num, m_intIndex)
                    ElementConverterA(conv_buf, m_structDeviceData.Value, DataDirection.Conv2Num, m_intIndex)

                    ' Two pairs with the same device ID in one record map to the same column
                    ' number. Add then throws and the whole row is dropped.
                    m_structRowLayout.AddColumn(m_structDeviceData.DeviceInfo, m_structDeviceData.Value)

                Next
                ' A row whose conversion threw is never added, so m_listRowsData can hold fewer
                ' than TABLE_TOTAL_ROWS keys. The next row is read from the start of its own record.
                m_listRowsData.Add(iRowNum, m_structRowLayout)

            Catch ex As Exception
                ' Assumes every record is m_intRecordSize long. For example, a row starting at 1
                ' with a record size of 20 resumes the next row at 21.
                m_intIndex = intRowStart + m_intRecordSize
            End Try


        Next

    End Sub

    ''' <summary>
    ''' Writes all 50 rows back into conv_buf in the same order CopyDataForReceive reads them. There
    ''' is no Try here, so each row key 0 to 49 must exist in m_listRowsData.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()


        ' Offset before the first device cell. With day at 0 and start time at 1, device n sits at
        ' key 1 + n.
        Dim Ind As Short = 1
        m_intIndex = 1


        If m_objProgramSetup.FeedByQuantity AndAlso (Me.GetType().Name <> "LightForFeedDaysVer24" And Me.GetType().Name <> "LightForNoFeedDaysVer24" And Me.GetType().Name <> "WaterAndFeedVer24") Then
            Select Case m_enumPlatinumType  ' m_enumControllerFamily <-- Change to m_enumPlatinumType b/c problem with 60012CODE in 3000
                Case 1107, 1115, 1119

                    m_structDeviceData.EndTime = FromTimeHHMMSS_ToNum(m_structRowLayout.GetColumsData("TO_TIME", m_intEndTimeColumn))

                Case Else
                    m_structDeviceData.EndTime = FromTimeToNum(m_structRowLayout.GetColumsData("TO_TIME", m_intEndTimeColumn))

            End Select
            ' A TO_TIME cell takes key 2, so device n moves to key 2 + n. For example, the first
            ' device is read from key 3.
            Ind = Ind + 1
        End If

        For intRowIndex As Int16 = 0 To (TABLE_TOTAL_ROWS - 1)

            m_structRowLayout = m_listRowsData(intRowIndex)

            ' The literal names "DAY", "FROM_TIME" and "TO_TIME" must equal the group names these
            ' cells were built from, or GetColumsData finds no cell and throws.
            m_structDeviceData.Day = CType(m_structRowLayout.GetColumsData("DAY", DAY_COLUMN), Int16)
            Select Case m_enumPlatinumType  ' m_enumControllerFamily <-- Change to m_enumPlatinumType b/c problem with 60012CODE in 3000
                Case 1107, 1115, 1119

                    ' Mirrors the parse step: feed-by-quantity uses the hours-and-minutes
                    ' conversion, otherwise the hours-minutes-seconds one.
                    If m_objProgramSetup.FeedByQuantity Then
                        m_structDeviceData.StartTime = FromTimeToNum(m_structRowLayout.GetColumsData("FROM_TIME", FROM_TIME_COLUMN))
                    Else
                        m_structDeviceData.StartTime = FromTimeHHMMSS_ToNum(m_structRowLayout.GetColumsData("FROM_TIME", FROM_TIME_COLUMN))
                    End If

                Case Else
                    m_structDeviceData.StartTime = FromTimeToNum(m_structRowLayout.GetColumsData("FROM_TIME", FROM_TIME_COLUMN))
            End Select

            If m_objProgramSetup.FeedByQuantity Then
                ' Command IDs 206 and 207 always send an end time of 0, even in feed-by-quantity
                ' mode.
                If (Not (m_intTableCommandID = 206)) And (Not (CInt(m_intTableCommandID) = 207)) Then
                    m_structDeviceData.EndTime = FromTimeToNum(m_structRowLayout.GetColumsData("TO_TIME", m_intEndTimeColumn))
                Else
                    m_structDeviceData.EndTime = 0
                End If
            Else
                m_structDeviceData.EndTime = 0
            End If


            ' Written in the same order as it was read, so the receiver sees day, start time, end
            ' time, then the device pairs.
            ElementConverterA(conv_buf, m_structDeviceData.Day, DataDirection.Conv2Str, m_intIndex)
            ElementConverterA(conv_buf, m_structDeviceData.StartTime, DataDirection.Conv2Str, m_intIndex)
            ElementConverterA(conv_buf, m_structDeviceData.EndTime, DataDirection.Conv2Str, m_intIndex)

            For iDevice As Integer = 1 To m_intTotalConectedDevices

                ' Silo weights stored in view units are converted back to transmit units before
                ' they are packed.
                If m_structRowLayout.mRowColumnsData(Ind + iDevice).mDeviceName.Contains("Silo") Then
                    m_structDeviceData.Value = WeightToTransmit(m_structRowLayout.mRowColumnsData(Ind + iDevice).mValue)
                Else
                    m_structDeviceData.Value = m_structRowLayout.mRowColumnsData(Ind + iDevice).mValue
                End If
                ' The ID written is the one captured when the cell was parsed.
                m_structDeviceData.DeviceInfo = m_structRowLayout.mRowColumnsData(Ind + iDevice).mDeviceID

                ElementConverterA(conv_buf, m_structDeviceData.DeviceInfo, DataDirection.Conv2Str, m_intIndex)
                ElementConverterA(conv_buf, m_structDeviceData.Value, DataDirection.Conv2Str, m_intIndex)

            Next

        Next

    End Sub

    ''' <summary>
    ''' One column description, also used as a single row cell: the template fields describe the
    ''' column and mValue holds the cell's data.
    ''' </summary>
    Protected Class ColumnTemplate
        Public mDeviceName As String
        Public mDeviceID As Integer
        Public mDeviceDisplayName As String
        Public mDeviceNumber As Short
        Public mValue As Object
        Public mColumnType As COLUMN_TYPE
        Public mColumnNumber As Short
        Public mFormat As String

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Copies only when the source exists and has a device name. mDeviceID and mFormat are
        ''' never copied, so they keep their defaults of 0 and Nothing.
        ''' </summary>
        Public Sub New(ByVal existObj As ColumnTemplate)
            If existObj IsNot Nothing AndAlso Not existObj.mDeviceName = "" Then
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
    ''' One table row, with cells keyed by column number. The constructor stores the caller's
    ''' template dictionary itself, so every row shares one set of templates.
    ''' </summary>
    Protected Class RowLayout

        Public mRowColumnsData As Dictionary(Of Short, ColumnTemplate)
        Private mColumnData As ColumnTemplate
        Private mlistDevicesColumnsTemplate As Dictionary(Of Short, ColumnTemplate)
        ''' <summary>
        ''' Maps each column type to the device name of the first cell added with that type.
        ''' </summary>
        Private mColumnTypeGroupName As Dictionary(Of COLUMN_TYPE, String)
        Public mlistRawGroupsLayout As Dictionary(Of String, Short)
        Public mlistRawParsedGroupsLayout As Dictionary(Of String, Byte())
        Public mbyteGroupDevicesLayoutAndValue As Byte()

        Public Sub New(ByVal DevicesColumnsTemplate As Dictionary(Of Short, ColumnTemplate))
            mlistRawGroupsLayout = New Dictionary(Of String, Short)
            mlistRawParsedGroupsLayout = New Dictionary(Of String, Byte())
            mlistDevicesColumnsTemplate = DevicesColumnsTemplate
            mColumnTypeGroupName = New Dictionary(Of COLUMN_TYPE, String)
            mRowColumnsData = New Dictionary(Of Short, ColumnTemplate)

        End Sub

        ''' <summary>
        ''' A negative DeviceID is matched against the template's column type (-3 DAY, -2 FROM_TIME,
        ''' -1 TO_TIME). A value of 0 or more is matched against mDeviceID. If nothing matches, no
        ''' cell is added.
        ''' </summary>
        Public Sub AddColumn(ByVal DeviceID As Integer, ByVal RawData As Object)

            Dim iColumnType As COLUMN_TYPE
            Dim mColumnData As ColumnTemplate

            If DeviceID < 0 Then
                mColumnData = (From ColumnData In mlistDevicesColumnsTemplate.Values
                               Where ColumnData.mColumnType = DeviceID).FirstOrDefault
            Else
                mColumnData = (From ColumnData In mlistDevicesColumnsTemplate.Values
                               Where ColumnData.mDeviceID = DeviceID).FirstOrDefault
            End If

            If Not IsNothing(mColumnData) Then
                iColumnType = mColumnData.mColumnType
                If Not mColumnTypeGroupName.ContainsKey(iColumnType) Then
                    mColumnTypeGroupName.Add(iColumnType, mColumnData.mDeviceName)
                End If

                ' The new cell copies number, type, name and format from the template. Display
                ' name and device number are not copied, so mDeviceNumber stays 0.
                Me.mColumnData = New ColumnTemplate
                Me.mColumnData.mColumnNumber = mColumnData.mColumnNumber
                Me.mColumnData.mColumnType = iColumnType
                Me.mColumnData.mDeviceName = mColumnData.mDeviceName
                Me.mColumnData.mFormat = mColumnData.mFormat
                Me.mColumnData.mValue = RawData
                Me.mColumnData.mDeviceID = DeviceID
                ' Adding a second cell for the same column number throws.
                mRowColumnsData.Add(mColumnData.mColumnNumber, Me.mColumnData)
            End If

        End Sub

        ''' <summary>
        ''' Both the name and the column number must match. If no cell matches, FirstOrDefault
        ''' yields Nothing and reading mValue throws.
        ''' </summary>
        Public Function GetColumsData(ByVal DeviceName As String, ByVal ColumnNumber As Short) As Object

            mColumnData = (From ColumnData In mRowColumnsData.Values
                               Where ColumnData.mDeviceName = DeviceName And ColumnData.mColumnNumber = ColumnNumber).FirstOrDefault


            Return mColumnData.mValue

        End Function

        ''' <summary>
        ''' Returns per-type group data. For water, feed, auger and light it gives Byte 0 until a
        ''' cell of that type has been added, then the layout entry for that group's name. For silo
        ''' it gives a list of values. For dimmers it gives a dictionary keyed by device number,
        ''' with values converted to Byte. It returns Nothing otherwise.
        ''' </summary>
        Public Function GetDeviceGroupData(ByVal columnType As COLUMN_TYPE) As Object

            Dim reVal As Object = Nothing
            Dim listData As List(Of ColumnTemplate)
            Dim dicData As Dictionary(Of Short, Byte)

            Select Case columnType

                Case COLUMN_TYPE.WATER, COLUMN_TYPE.FEED, COLUMN_TYPE.AUGER, COLUMN_TYPE.LIGHT

                    reVal = CByte(0)
                    If mColumnTypeGroupName.ContainsKey(columnType) Then
                        ' Throws if mlistRawGroupsLayout has no entry under the group name
                        ' recorded for this type.
                        reVal = mlistRawGroupsLayout(mColumnTypeGroupName.Item(columnType))
                    Else
                    End If

                Case COLUMN_TYPE.SILO

                    listData = (From ColumnData In mRowColumnsData.Values
                            Where ColumnData.mColumnType = columnType).ToList

                    If listData.Count > 0 Then
                        reVal = New List(Of Object)
                        For iIndex As Integer = 0 To (listData.Count - 1)
                            ' reVal is typed Object, so this Add is late-bound; Option Strict Off
                            ' allows it.
                            reVal.Add(listData(iIndex).mValue)
                        Next
                    Else
                    End If

                Case COLUMN_TYPE.LIGHT_DIMMER

                    listData = (From ColumnData In mRowColumnsData.Values
                            Where ColumnData.mColumnType = columnType).ToList

                    If listData.Count > 0 Then
                        reVal = New Dictionary(Of Short, Byte)
                        For iIndex As Integer = 0 To (listData.Count - 1)
                            ' Each value is converted implicitly to Byte, so a value above 255
                            ' throws OverflowException.
                            reVal.Add(listData(iIndex).mDeviceNumber, listData(iIndex).mValue)
                        Next
                    End If
            End Select

            Return reVal
        End Function

        ''' <summary>
        ''' Sets a cell's value while keeping its key and its ColumnTemplate object. It throws if
        ''' the column number has no cell.
        ''' </summary>
        Public Sub UpdateColumnValue(ByVal ColumnNumber As Short, ByVal value As Object)
            mColumnData = mRowColumnsData.Item(ColumnNumber)
            mRowColumnsData.Remove(ColumnNumber)
            mColumnData.mValue = value
            mRowColumnsData.Add(ColumnNumber, mColumnData)
        End Sub
        ''' <summary>
        ''' Tests whichever cell mColumnData last referred to. Water (0), feed, auger and light
        ''' return True; silo, dimmer and the negative day/time types return False.
        ''' </summary>
        Private Function IsOutputDeviceColumn() As Boolean
            Return mColumnData.mColumnType = 0 OrElse _
                   mColumnData.mColumnType = COLUMN_TYPE.FEED OrElse _
                   mColumnData.mColumnType = COLUMN_TYPE.AUGER OrElse _
                   mColumnData.mColumnType = COLUMN_TYPE.LIGHT
        End Function
    End Class

    ''' <summary>
    ''' Negative values mark the day/time columns. AddColumn relies on DeviceID &lt; 0 to tell these
    ''' apart from real device IDs.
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
        START_TIME = FROM_TIME
        ''' <summary>
        ''' These aliases share their values with FROM_TIME and TO_TIME, so they compare equal to
        ''' them.
        ''' </summary>
        EMPTY_INTERVAL = TO_TIME
    End Enum

    ''' <summary>
    ''' Scratch record for one row's fields. Its field types are the numeric types handed to
    ''' ElementConverterA.
    ''' </summary>
    Public Structure structDeviceData

        Public Day As Int16
        Public StartTime As Int32
        Public EndTime As Int32
        Public DeviceInfo As Int32
        ''' <summary>
        ''' Int16, so a converted cell value outside -32768 to 32767 throws OverflowException when
        ''' assigned here.
        ''' </summary>
        Public Value As Int16

    End Structure


End Class
