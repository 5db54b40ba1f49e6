''' <summary>
''' Keeps a table of temperature-sensor assignments exchanged with the controller, where each row
''' pairs a device or zone id with one flag byte per slot of the EIO Temperature group; the four
''' classes at the top add nothing to their bases. InitializeTable must run first, since it sets the
''' record size and row count that every later loop uses. CopyDataForReceive fills the shared row
''' list from conv_buf, and ConvertDataFromStructureToDataTable shows that list as a name column
''' plus checkbox columns. UpdateStruct copies the ticks back into the list, and CopyDataForTransmit
''' writes the list into conv_buf in the same layout.
''' </summary>
Public Class CurtainSetupBroiler
    Inherits CurtainSetup

End Class
Public Class CurtainSetupLayers
    Inherits CurtainSetup

End Class
Public Class TempDefinitionLayers
    Inherits TempDefinitionBase

End Class
Public Class TempDefinitionBroiler
    Inherits TempDefinitionBase

End Class

Public Class TempDefinitionBase
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Working record shared by the receive, display and update loops; each loop overwrites it
    ''' before use, so between calls it only holds the last row touched.
    ''' </summary>
    Protected m_structTempDefinition As structTempDefinition


    ''' <summary>
    ''' One entry per table row, in controller order; grid row index equals list index, which
    ''' UpdateStruct and CopyDataForTransmit rely on.
    ''' </summary>
    Dim m_listStructTempDefinition As New List(Of structTempDefinition)

    Public Structure structTempDefinition
        Dim DeviceId As UInt32
        ''' <summary>
        ''' One byte per sensor slot in slot order; the code stores 1 for a ticked sensor and 0
        ''' otherwise.
        ''' </summary>
        Dim TemperatureSensors As List(Of Byte)

    End Structure

    Public Sub New()
        m_intTableCommandID = 53
        _ShowColumnsHeader = True


        enable_send_to = True
        m_boolReadTableSizeFromController = True

    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Len of the UInt32 DeviceId is 4, plus one byte per sensor slot; with 8 slots a record is
        ' 12 bytes, so a 120-byte table gives 10 rows and a 125-byte table still gives 10.
        m_intRecordSize = Len(m_structTempDefinition.DeviceId) + m_objDevicesGroupsManager.MaxDevicesInGroup("Temperature", TypeOfIO.EIO)
        ' One row per record the controller's table size holds.
        m_intTableTotalRows = TableSize \ m_intRecordSize

    End Sub

    Protected Overrides Sub CopyDataForReceive()

        Dim item_index_s As Integer = 1
        Dim i As UInt32
      
        Dim index As Integer
        Dim Temp As Byte
        ' Clearing first leaves exactly m_intTableTotalRows entries after the loop, failed rows
        ' included.
        m_listStructTempDefinition.Clear()
        For i = 1 To m_intTableTotalRows

            ' Resetting drops the previous row's sensor list, so each row gets a new list instead
            ' of appending to one already stored.
            m_structTempDefinition = Nothing
            ' A row that fails to convert is kept with its missing sensor bytes set to 0, and reading
            ' continues at the start of the next record.
            Dim intRowStart As Integer = item_index_s
            Try

                ' The id is read before the sensor bytes, matching the order CopyDataForTransmit
                ' writes them; item_index_s is passed by reference and carries the read position
                ' from element to element.
                ElementConverterA(conv_buf, m_structTempDefinition.DeviceId, DataDirection.FromController, item_index_s)

                For index = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("Temperature", TypeOfIO.EIO) - 1
                    ElementConverterA(conv_buf, Temp, DataDirection.FromController, item_index_s)
                    If m_structTempDefinition.TemperatureSensors Is Nothing Then
                        m_structTempDefinition.TemperatureSensors = New List(Of Byte)
                    End If
                    m_structTempDefinition.TemperatureSensors.Add(Temp)
                Next



                m_listStructTempDefinition.Add(m_structTempDefinition)

            Catch ex As Exception
                ' Restarting from the row start plus the record size keeps the next row aligned
                ' even when the failure came mid-record.
                item_index_s = intRowStart + m_intRecordSize
                If m_structTempDefinition.TemperatureSensors Is Nothing Then
                    m_structTempDefinition.TemperatureSensors = New List(Of Byte)
                End If
                While m_structTempDefinition.TemperatureSensors.Count < m_objDevicesGroupsManager.MaxDevicesInGroup("Temperature", TypeOfIO.EIO)
                    m_structTempDefinition.TemperatureSensors.Add(0)
                End While
                m_listStructTempDefinition.Add(m_structTempDefinition)

            End Try

        Next
    End Sub

    Protected Overrides Sub CopyDataForTransmit()

        Dim item_index_s As Integer = 1


        Dim i As Integer
        Dim index As Integer
        Dim Temp As Byte
        ' Needs at least m_intTableTotalRows entries, each with a full sensor list;
        ' CopyDataForReceive provides this by padding failed rows.
        For i = 0 To m_intTableTotalRows - 1

            Dim CurrentItem As structTempDefinition = m_listStructTempDefinition(i)
            ElementConverterA(conv_buf, CurrentItem.DeviceId, DataDirection.ToController, item_index_s)

            For index = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("Temperature", TypeOfIO.EIO) - 1
                Temp = CurrentItem.TemperatureSensors.Item(index)
                ElementConverterA(conv_buf, Temp, DataDirection.ToController, item_index_s)
            Next


        Next
    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_R_Layout1")
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(0).Frozen = True

        Dim col As Short
        For col = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("Temperature", TypeOfIO.EIO)
            ' Both branches build the same checkbox column and header (column 3 gets the
            ' PP_Temp_Deff text plus " 3"); only a disconnected slot's column becomes read-only.
            If m_objDevicesGroupsManager.IsDeviceConnected("Temperature", col, TypeOfIO.EIO) Then
                dg_display.ColumnPresentation(col) = New DataGridViewCheckBoxCell
                dg_display.ColumnAlignment(col) = DataGridViewContentAlignment.MiddleCenter
                dg_display.TheDataGrid.Columns(col).HeaderText = Language.Item("PP_Temp_Deff") & " " & col

            Else
                dg_display.ColumnPresentation(col) = New DataGridViewCheckBoxCell
                dg_display.ColumnAlignment(col) = DataGridViewContentAlignment.MiddleCenter
                dg_display.TheDataGrid.Columns(col).HeaderText = Language.Item("PP_Temp_Deff") & " " & col
                dg_display.TheDataGrid.Columns(col).ReadOnly = True
            End If
        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Column 0 is the row name, so column col maps to sensor col - 1 in the conversion loops.
        m_intTableTotalColumns = 1 + m_objDevicesGroupsManager.MaxDevicesInGroup("Temperature", TypeOfIO.EIO)
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        Dim ZoneName As String = ""
        Dim col As Integer
        For row = 0 To m_intTableTotalRows - 1
            m_structTempDefinition = m_listStructTempDefinition(row)

            ' An id with no matching group counts as a zone and shows its zone name; otherwise the
            ' group name plus device number is shown.
            If IsZone(m_structTempDefinition.DeviceId) Then
                ZoneName = m_objDevicesGroupsManager.ZoneDisplayName(m_structTempDefinition.DeviceId)
            Else
                ZoneName = m_objDevicesGroupsManager.GroupNameForDisplay(m_structTempDefinition.DeviceId) & " " & m_objDevicesGroupsManager.DeviceNumber(m_structTempDefinition.DeviceId)
            End If
            ' A name containing Radiant, from either branch, is shortened to Radiant plus the
            ' device number.
            If ZoneName.Contains("Radiant") Then

                ZoneName = "Radiant " & m_objDevicesGroupsManager.DeviceNumber(m_structTempDefinition.DeviceId)

            End If


            dg_table.Cell(row, 0) = ZoneName

            For col = 1 To m_intTableTotalColumns - 1
                dg_table.AddData(m_structTempDefinition.TemperatureSensors(col - 1), row, col)
            Next

        Next
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim row As Integer
        Dim col As Integer
        For row = 0 To m_listStructTempDefinition.Count - 1

            m_structTempDefinition = m_listStructTempDefinition(row)
            ' Removing and reinserting at the same index replaces the stored copy with the edited
            ' structure, keeping row order and count.
            m_listStructTempDefinition.RemoveAt(row)

            For col = 1 To m_intTableTotalColumns - 1
                m_structTempDefinition.TemperatureSensors(col - 1) = 0
                ' A cell reading False or 0 gives 0; any other text, such as True or 1, gives 1.
                If dg_table.Cell(row, col) <> "False" And dg_table.Cell(row, col) <> "0" Then
                    m_structTempDefinition.TemperatureSensors(col - 1) = 1
                End If
            Next

            m_listStructTempDefinition.Insert(row, m_structTempDefinition)
        Next
    End Sub


    Private Function IsZone(ByVal DeviceID As Integer) As Boolean
        ' A zone here is any id for which no group exists.
        Return Not m_objDevicesGroupsManager.IsGroupExist(DeviceID)
    End Function

End Class
