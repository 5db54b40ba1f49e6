' Reads per-day scale history from a controller, decodes it into records for each scale device,
' shows it in a grid and chart, and saves it to and reloads it from a collection database.
' ReadData first settles the scale mode (sexed or mixed, asking the controller's general settings
' when the mode is BYCONTROLLER). It then reads one 800-byte block per device at _Offset into
' conv_buf and hands each block to that mode's history store. CopyData decodes the stored blocks
' into records, and SetRowsAndColsNum, ConvertDataFromStructureToDataTable and
' PrepareGridForDisplay lay them out. The Collect members compute the read position, write rows to
' tbl_SCALE and rebuild a grid from it. _Offset and _BytesToRead, set by
' Efficiency_CalculateOffsetAndByteToRead, are shared by all of these steps; the read loops
' compute them themselves only when _BytesToRead is still 0.
Imports System.Windows.Forms
Imports ZalviNo
Imports DalnoMex

Public Class ScaleHistory
    Inherits cHisTable
    ''' <summary>
    ''' Distance in bytes between consecutive device blocks in the controller table. Both read loops
    ''' advance _Offset by this much per device, and it is passed as the device size whenever the
    ''' offset and byte count are worked out.
    ''' </summary>
    Private Const DEVICE_SIZE_IN_BUFFER As Integer = 800
    ''' <summary>
    ''' Taken from the related objects by InitializeTable; SetScaleMode reads it only while the mode
    ''' is BYCONTROLLER.
    ''' </summary>
    Private _GlobalSetting As ScaleGeneralSetting
    ''' <summary>
    ''' Value in the fourth column (item 3) of the first tbl_Details row, loaded by ReadFromDB.
    ''' Collect_UpdateGrid treats 0 as the 16-column sexed layout and any other value as the
    ''' 26-column mixed layout.
    ''' </summary>
    Private collect_scale_type As Byte
    ''' <summary>
    ''' Store used in SEXED mode: holds each device's raw buffer after a read and the decoded
    ''' records after CopyData.
    ''' </summary>
    Private _scaleSexedHistoryData As ScaleSexed_History
    ''' <summary>
    ''' Same role as the sexed store, for the MIXED devices.
    ''' </summary>
    Private _scaleMixedHistoryData As ScaleMixed_History

    ''' <summary>
    ''' First day number written to tbl_SCALE, derived from collect_last_index in UpdateDB.
    ''' </summary>
    Private _firstDayToDisplay As Integer

    Public Sub New()
        ' Command 97 is sent with every controller read made by this class.
        m_intTableCommandID = 97
        _ShowColumnsHeader = True
        m_strTableName = "Menu_4_9P"
        select_last_row = True
        Dim h_his As ScaleHistory_Struct
        ' Record size is Len of ScaleHistory_Struct, so every step through the raw buffers and
        ' every byte count here is counted in whole records of this size.
        struct_size = Len(h_his)
        m_intRecordSize = struct_size
    End Sub

#Region "Efficiency Parameters"
    ''' <summary>
    ''' Works out where in the controller table to start and how many bytes to read, from the
    ''' current controller position, the number of records already held and the device block size
    ''' (default _DeviceDBSize). _Offset becomes the records held minus one minus the inter-device
    ''' offset (no minus one for fixed tables). If that is negative, or more records are held than
    ''' the position, reading restarts at 0. Returns the inter-device offset and leaves _Offset and
    ''' _BytesToRead in the fields.
    ''' </summary>
    Protected Overrides Function Efficiency_CalculateOffsetAndByteToRead(ByVal CurrentControllerRecordsIndex As Integer, ByVal NumberOfRecordsInDB As Integer, Optional ByVal DeviceDBSize As Integer = 0, Optional ByVal FixedDataTable As Boolean = False) As Integer
        Dim startIndexOnFirstDevice As Integer
        If DeviceDBSize = 0 Then
            DeviceDBSize = _DeviceDBSize
        End If

        ' Fix truncates toward zero: with a block size of 800, position 900 gives block 1 and
        ' position 500 gives block 0.
        startIndexOnFirstDevice = Fix(CurrentControllerRecordsIndex / DeviceDBSize)
        Dim inter_device_offset As Integer = 0

        If startIndexOnFirstDevice <> 0 Then
            ' Example: position 900, block size 800, block 1 gives (900 mod 800 + 800*0) /
            ' struct_size, i.e. 100 / struct_size records. CInt rounds the quotient to a whole
            ' record. Inside block 0 there is no inter-device offset.
            inter_device_offset = CInt((CurrentControllerRecordsIndex Mod DeviceDBSize + DeviceDBSize * (startIndexOnFirstDevice - 1)) / struct_size)
        Else
            inter_device_offset = 0
        End If

        If FixedDataTable Then
            _Offset = NumberOfRecordsInDB - inter_device_offset
        Else
            _Offset = NumberOfRecordsInDB - 1 - inter_device_offset
        End If

        ' Fallback start at 0. Inside block 0 the byte count is the position itself. For example,
        ' ReadData_SEXED passes 30 growth days times struct_size with 0 records held; _Offset is
        ' first -1, then 0, and 30*struct_size bytes are read when that is below 800.
        If _Offset < 0 Or NumberOfRecordsInDB > CurrentControllerRecordsIndex Then
            _Offset = 0
            _BytesToRead = CUShort(DeviceDBSize)
            If startIndexOnFirstDevice = 0 Then
                _BytesToRead = CUShort(CurrentControllerRecordsIndex)
            End If
        Else
            ' Otherwise read from _Offset up to the position. Past block 0, only the records not
            ' yet held are read, and never less than one record. CUShort throws an
            ' OverflowException for a count outside 0 to 65535.
            _BytesToRead = CUShort((CurrentControllerRecordsIndex - _Offset) * struct_size)
            If startIndexOnFirstDevice <> 0 Then
                _BytesToRead = CUShort((CurrentControllerRecordsIndex - NumberOfRecordsInDB) * struct_size)
                If _BytesToRead = 0 Then
                    _BytesToRead = CUShort(struct_size)
                End If
            End If
        End If

        WriteLoggerFile("CommNsense - History", "Efficiency_CalculateOffset", CByte(m_intControllerID), m_intTableCommandID, vbTab & "CurrentControllerRecordsIndex = " & CurrentControllerRecordsIndex & vbNewLine & vbTab & "Me.NumberOfRecordsInDB = " & NumberOfRecordsInDB & vbNewLine & vbTab & "offset = " & _Offset & vbNewLine & vbTab & "Me._bytesToRead = " & CStr(_BytesToRead), 0, True, True, "", False, False)

        Return inter_device_offset
    End Function

#End Region
#Region "Initiallization"
    ''' <summary>
    ''' _RelatedObjects is scanned after the base call and the ScaleGeneralSetting is picked out by
    ''' its runtime type name. If several are present the last one wins; if none is, _GlobalSetting
    ''' stays Nothing.
    ''' </summary>
    Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        Dim objType As String
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For index As Integer = 0 To _RelatedObjects.Count - 1
            objType = _RelatedObjects(index).GetType.Name
            Select Case objType
                Case "ScaleGeneralSetting"
                    _GlobalSetting = CType(_RelatedObjects(index), ScaleGeneralSetting)
            End Select

        Next

    End Sub

#End Region
#Region "Copy Table Data"


    ''' <summary>
    ''' Records the controller addresses, settles the scale mode, then reads every device block for
    ''' that mode. If the mode is still BYCONTROLLER after SetScaleMode because the settings read
    ''' failed, no Case matches and the function returns False.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        m_intControllerID = Primery
        curr_secondery = Secondery
        Debug.WriteLine("Start Read At: " & curr_time_mili_resolution())
        SetScaleMode()
        ' ReDim takes an upper bound, so the buffer has _BytesToRead + 1 elements; both read loops
        ' size it again for each device.
        ReDim conv_buf(_BytesToRead)


        Select Case m_enumScaleMode
            Case ScaleMode.SEXED
                Return ReadData_SEXED()
            Case ScaleMode.MIXED
                Return ReadData_MIXED()
        End Select
    End Function
#Region "Set ScaleMode"

    ''' <summary>
    ''' Replaces BYCONTROLLER with the mode held in the controller's general settings, read over the
    ''' same controller addresses, and calls init on the store for that mode before the read loops
    ''' hand it buffers. If the settings read fails, the mode stays BYCONTROLLER and no store is
    ''' initialised. Because m_enumScaleMode is overwritten, later calls skip the settings read.
    ''' </summary>
    Private Sub SetScaleMode()
        If m_enumScaleMode = ScaleMode.BYCONTROLLER Then
            If _GlobalSetting.ReadData(CByte(m_intControllerID), curr_secondery, 0) Then
                ' The settings buffer must be decoded into its structure before its ScaleMode is
                ' read.
                _GlobalSetting.CopyData(DataDirection.BufferToStruct)
                m_enumScaleMode = _GlobalSetting.ScaleMode
                Select Case m_enumScaleMode
                    Case ScaleMode.MIXED
                        _scaleMixedHistoryData.init()
                    Case ScaleMode.SEXED
                        _scaleSexedHistoryData.init()
                End Select
            End If
        Else
            Select Case m_enumScaleMode
                Case ScaleMode.MIXED
                    _scaleMixedHistoryData.init()
                Case ScaleMode.SEXED
                    _scaleSexedHistoryData.init()
            End Select
        End If
    End Sub

#End Region
    ''' <summary>
    ''' Nothing is decoded while the mode is unresolved, and only table version 1 has a layout; any
    ''' other version leaves the stores untouched.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If m_enumScaleMode = ScaleMode.BYCONTROLLER Then Exit Sub
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If

    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Debug.WriteLine("Start CopyData At: " & curr_time_mili_resolution())
        Select Case m_enumScaleMode
            Case ScaleMode.SEXED
                CopyData_Ver1_SEXED(data_direction)
            Case ScaleMode.MIXED
                CopyData_Ver1_MIXED(data_direction)
        End Select
        Debug.WriteLine("Finished CopyData At: " & curr_time_mili_resolution())
    End Sub
#End Region
#Region "Prepare DataGrid For Display"
    ''' <summary>
    ''' Returns False while the mode is unresolved or the version has no layout, and True once the
    ''' headers and formats are set.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If m_enumScaleMode = ScaleMode.BYCONTROLLER Then Return False
        If Table_Version = 1 Then
            Return DisplayDataGridVer3(dg_display)
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Any mode other than SEXED gets the mixed layout; BYCONTROLLER has already been turned away
    ''' by the caller.
    ''' </summary>
    Private Function DisplayDataGridVer3(ByRef dg_display As datagridDisplay) As Boolean
        If m_enumScaleMode = ScaleMode.SEXED Then
            DisplayDataGridVer1_SEXED(dg_display)
        Else
            DisplayDataGridVer1_MIXED(dg_display)
        End If
        Return True
    End Function


#End Region
#Region "Set Row And Column Num"
    ''' <summary>
    ''' Columns are the day, five values per device and a daily gain: 1 + 3*5 + 1 = 17 for sexed
    ''' (average and two scales) and 1 + 5*5 + 1 = 27 for mixed. Rows cover at most the last 80
    ''' days, so growth day 95 gives 80 rows and growth day 30 gives 30.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        If m_enumScaleMode = ScaleMode.BYCONTROLLER Then Exit Sub
        If Table_Version = 1 Then
            If m_enumScaleMode = ScaleMode.SEXED Then
                m_intTableTotalColumns = 17
            Else
                m_intTableTotalColumns = 27
            End If
            If m_intGrowthDay > 80 Then
                m_intTableTotalRows = 80
            Else
                m_intTableTotalRows = m_intGrowthDay
            End If
        End If


    End Sub
#End Region
    ''' <summary>
    ''' Fills the grid table from the decoded records; does nothing until the mode is resolved.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If m_enumScaleMode = ScaleMode.BYCONTROLLER Then Exit Sub
        If Table_Version = 1 Then
            If m_enumScaleMode = ScaleMode.SEXED Then
                UpdateDataGridVer1_SEXED(dg_table)
            Else
                UpdateDataGridVer1_MIXED(dg_table)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both overrides are empty, so grid edits never reach the stores and no cell is checked;
    ''' DisplayDataGridVer1_* sets the grid ReadOnly.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
    End Sub
    ''' <summary>
    ''' Charts a copy of the grid's DataTable, so later changes to the grid's table do not alter the
    ''' chart's data. After ShowChart, the indices 1, 3, 6, 8, 11, 13 (and 16, 18, 21, 23 for mixed)
    ''' are set to the secondary Y axis. These are the same numbers as the weight and S_D columns
    ''' filled by UpdateDataGridVer1_*.
    ''' </summary>
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim charttable As New DataTable

        charttable = dg_table.GetDataTable.Copy

        m_objChart = New Chart(charttable, form_title, file_path, TableCaption, table_index.ScaleHistory, 0)

        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = False

        m_objChart.AxisYInterval = 0
        m_objChart.InitializeChart()
        m_objChart.ShowChart()

        If m_enumScaleMode = ScaleMode.SEXED Then
            m_objChart.SetYAxisType(Dundas.Charting.WinControl.AxisType.Secondary, New Integer() {1, 3, 6, 8, 11, 13})

        Else
            m_objChart.SetYAxisType(Dundas.Charting.WinControl.AxisType.Secondary, New Integer() {1, 3, 6, 8, 11, 13, 16, 18, 21, 23})

        End If

        Return True
    End Function

#Region "ScaleIndex Get"

    Private Sub MoveToRequestedDeviceBlockInBuffer(ByRef index As Integer, ByRef counter As Integer, ByRef scale_device As Sexed_Devices, ByVal number_of_block_to_move As Integer)
        If m_enumScaleMode = ScaleMode.SEXED Then
            If scale_device = Sexed_Devices.Scale_2 Then
                If index + DEVICE_SIZE_IN_BUFFER * number_of_block_to_move < m_intTotalTableDataSize Then
                    index += DEVICE_SIZE_IN_BUFFER * number_of_block_to_move
                    counter += DEVICE_SIZE_IN_BUFFER * number_of_block_to_move
                End If
            End If
        End If

        If index > 1 Then
            scale_device += 1
        End If

    End Sub
    ''' <summary>
    ''' Default indexer: Me(index, device) returns the record that GetItem writes into h_his for
    ''' that day index and sexed device.
    ''' </summary>
    Friend Default ReadOnly Property GetSexedData(ByVal index As Integer, ByVal scale_device As Sexed_Devices) As ScaleHistory_Struct
        Get
            Dim h_his As ScaleHistory_Struct
            _scaleSexedHistoryData.GetItem(index, h_his, scale_device)
            Return h_his
        End Get

    End Property
    ''' <summary>
    ''' Mixed counterpart of the indexer above; it is not the default property, so it must be called
    ''' by name.
    ''' </summary>
    Friend ReadOnly Property GetMixedData(ByVal index As Integer, ByVal scale_device As Mixed_Devices) As ScaleHistory_Struct
        Get
            Dim h_his As ScaleHistory_Struct
            _scaleMixedHistoryData.GetItem(index, h_his, scale_device)
            Return h_his
        End Get

    End Property

#End Region

#Region "READ SEXED"
    ''' <summary>
    ''' _Offset arrives as a record count and is turned into bytes once, before the loop. Each
    ''' device from Scale_1 to Scale_2 has its buffer sized, registered with InitItemBuffer, filled
    ''' by the base ReadData at _Offset and stored with SetItemBuffer. A failed read returns False
    ''' at once, leaving the buffers of earlier devices stored. _BytesToRead is recomputed only
    ''' while it is 0, for m_intGrowthDay records with none held.
    ''' </summary>
    Private Function ReadData_SEXED() As Boolean
        Dim result As Boolean = False
        Dim scale_device As Sexed_Devices = Sexed_Devices.Scale_1
        _Offset = _Offset * struct_size
        For scale_device = Sexed_Devices.Scale_1 To Sexed_Devices.Scale_2
            If _BytesToRead = 0 Then
                Efficiency_CalculateOffsetAndByteToRead(m_intGrowthDay * struct_size, 0, DEVICE_SIZE_IN_BUFFER)
            End If
            ReDim conv_buf(_BytesToRead)

            _scaleSexedHistoryData.InitItemBuffer(scale_device, _BytesToRead)

            result = ReadData(conv_buf, CByte(m_intControllerID), m_intTableCommandID, _BytesToRead, CUShort(_Offset), Table_Version)

            If result Then
                _scaleSexedHistoryData.SetItemBuffer(scale_device, conv_buf)
                If SaveControllerBuffer() Then
                    ' Only when SaveControllerBuffer allows it, the raw bytes are also saved under
                    ' a per-device name ending in the device's numeric value.
                    SaveBufferToXml(conv_buf, m_intTableCommandID, m_intTotalTableDataSize, DataDirection.BufferToStruct.ToString(), "HistoryScale_SEXED_" & CStr(scale_device))
                    Debug.WriteLine("Finish write data At: " & curr_time_mili_resolution() & vbTab & "total byte read: " & CStr(conv_buf.Length))
                End If
            Else
                Return False
            End If
            ' The next device block starts 800 bytes further on. After Scale_2 the field is left a
            ' further 1600 bytes ahead.
            _Offset += DEVICE_SIZE_IN_BUFFER
            If scale_device = Sexed_Devices.Scale_2 Then
                _Offset += 1600

            End If

        Next

        Return result
    End Function
    ''' <summary>
    ''' Only the buffer-to-struct direction exists for sexed data; any other direction is ignored.
    ''' </summary>
    Private Sub CopyData_Ver1_SEXED(ByVal data_direction As DataDirection)

        If data_direction = DataDirection.BufferToStruct Then
            CopyData_FromBufferToStruct_SEXED()

        End If
    End Sub

#Region "Copy Data From Buffer To Struct"
    ''' <summary>
    ''' ptr is 1-based and restarts at 1 for each device. It is not advanced here, so
    ''' ElementConverterA is relied on to move it past each field, read in the order C_V, Unif,
    ''' Count, S_D, Weight. The inner loop runs once per struct_size step of _BytesToRead:
    ''' 3*struct_size gives i = 1, 1+s, 1+2s and so three records, while 0 gives none.
    ''' </summary>
    Private Sub CopyData_FromBufferToStruct_SEXED()
        Dim h_his As ScaleHistory_Struct
        Dim scale_device As Sexed_Devices = Sexed_Devices.Scale_1
        Dim ptr As Integer = 1
        For scale_device = Sexed_Devices.Scale_1 To Sexed_Devices.Scale_2
            conv_buf = _scaleSexedHistoryData.GetItemBuffer(scale_device)
            ptr = 1
            For i As Integer = 1 To _BytesToRead Step Len(h_his)
                ElementConverterA(conv_buf, h_his.C_V, DataDirection.BufferToStruct, ptr)
                ElementConverterA(conv_buf, h_his.Unif, DataDirection.BufferToStruct, ptr)
                ElementConverterA(conv_buf, h_his.Count, DataDirection.BufferToStruct, ptr)
                ElementConverterA(conv_buf, h_his.S_D, DataDirection.BufferToStruct, ptr)
                ElementConverterA(conv_buf, h_his.Weight, DataDirection.BufferToStruct, ptr)

                _scaleSexedHistoryData.AddItem(h_his, scale_device)
            Next
        Next
    End Sub
#End Region
#Region "Update DataGrid Ver1"
    ''' <summary>
    ''' Fills one row per shown day with the average, Scale_1 and Scale_2 in that order. Each device
    ''' gets five columns: converted weight, count, S_D divided by 1000 and then converted,
    ''' uniformity and C_V. With col_index starting at 1, the 15 values fill columns 1 to 15 and the
    ''' daily gain goes to column 16.
    ''' </summary>
    Private Sub UpdateDataGridVer1_SEXED(ByRef dg_table As datagridTable)
        Dim row_index As Integer
        Dim col_index As Integer
        Dim device_index As Integer
        Dim h_his As ScaleHistory_Struct
        Dim scale_device As Sexed_Devices = Sexed_Devices.Avarage
        ' first_day shifts the day labels so the newest 80 days are shown: growth day 95 gives
        ' first_day 15 and labels 16 to 95.
        first_day = 0
        If m_intGrowthDay > 80 Then
            first_day = CShort(m_intGrowthDay - 80)
        End If
        For row_index = 0 To m_intTableTotalRows - 1
            dg_table(row_index, 0) = first_day + row_index + 1
            col_index = 1
            scale_device = Sexed_Devices.Avarage
            ' Three passes: the average first, then Scale_1, then Scale_2, since every pass after
            ' the first moves on to Scale_2.
            For device_index = 0 To 2
                _scaleSexedHistoryData.GetItem(row_index, h_his, scale_device)
                dg_table(row_index, increase(col_index)) = WeightToViewNoFormat(h_his.Weight)
                dg_table(row_index, increase(col_index)) = h_his.Count
                dg_table(row_index, increase(col_index)) = WeightToViewNoFormat(CSng(h_his.S_D / 1000.0))
                dg_table(row_index, increase(col_index)) = h_his.Unif
                dg_table(row_index, increase(col_index)) = h_his.C_V
                If scale_device = Sexed_Devices.Avarage Then
                    scale_device = Sexed_Devices.Scale_1
                Else
                    scale_device = Sexed_Devices.Scale_2
                End If
            Next
            ' Daily gain is this row's average weight (column 1) minus the previous row's, for
            ' example 1.250 - 1.180 = 0.070. The first row has no previous day and gets 0.000.
            If row_index = 0 Or m_intGrowthDay < row_index Then
                dg_table(row_index, col_index) = "0.000"
            Else
                dg_table(row_index, 16) = dg_table(row_index, 1) - dg_table(row_index - 1, 1)
            End If
        Next
    End Sub
#End Region
#Region "Display DataGrid Ver 1"
    ''' <summary>
    ''' The parameter is typed Object, so these member calls are bound at run time. Headers come
    ''' from the language keys PPE_His_Scales0 to PPE_His_Scales16, and the weight, S_D and gain
    ''' columns get three decimals.
    ''' </summary>
    Private Sub DisplayDataGridVer1_SEXED(ByVal dg_display As Object)
        Dim col_index As Integer
        For col_index = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(col_index).HeaderText = Language("PPE_His_Scales" & col_index.ToString)
            dg_display.ColumnAlignment(col_index) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.Columns(0).Frozen = True


        dg_display.ColumnFormat(1) = "{0:0.000}"
        dg_display.ColumnFormat(3) = "{0:0.000}"
        dg_display.ColumnFormat(6) = "{0:0.000}"
        dg_display.ColumnFormat(8) = "{0:0.000}"
        dg_display.ColumnFormat(11) = "{0:0.000}"
        dg_display.ColumnFormat(13) = "{0:0.000}"
        dg_display.ColumnFormat(16) = "{0:0.000}"

        dg_display.TheDataGrid.Columns(0).DividerWidth = 3
    End Sub

#End Region
    ''' <summary>
    ''' growth_day is 1-based, so day 1 reads item 0. A day past the number of records stored for
    ''' that device returns 0 instead of reading beyond the list.
    ''' </summary>
    Public Function GetWeight_SEXED(ByVal growth_day As Integer, ByVal scale_device As Sexed_Devices) As Single

        Dim value_struct As ScaleHistory_Struct
        If growth_day > _scaleSexedHistoryData.GetNumberOfItemsInList(scale_device) Then
            Return 0.0
        End If

        _scaleSexedHistoryData.GetItem(growth_day - 1, value_struct, scale_device)
        Return WeightToViewNoFormat(value_struct.Weight)
    End Function
#End Region
#Region "READ MIXED"
    ''' <summary>
    ''' Same steps as ReadData_SEXED for the mixed devices, with one 800-byte step per device and no
    ''' extra step after the last one.
    ''' </summary>
    Private Function ReadData_MIXED() As Boolean
        Dim result As Boolean = False
        Dim all_read As Boolean = True
        Dim scale_device As Sexed_Devices = Sexed_Devices.Scale_1
        _Offset = _Offset * struct_size
        For scale_device = Sexed_Devices.Scale_1 To Mixed_Devices.Male_2
            If _BytesToRead = 0 Then
                Efficiency_CalculateOffsetAndByteToRead(m_intGrowthDay * struct_size, 0, DEVICE_SIZE_IN_BUFFER)
            End If
            ReDim conv_buf(_BytesToRead)

            _scaleMixedHistoryData.InitItemBuffer(scale_device, _BytesToRead)

            result = ReadData(conv_buf, CByte(m_intControllerID), m_intTableCommandID, _BytesToRead, CUShort(_Offset), Table_Version)

            If result Then
                _scaleMixedHistoryData.SetItemBuffer(scale_device, conv_buf)
                If SaveControllerBuffer() Then
                    SaveBufferToXml(conv_buf, m_intTableCommandID, m_intTotalTableDataSize, DataDirection.BufferToStruct.ToString(), "HistoryScale_MIXED_" & CStr(scale_device))
                End If
            Else
                all_read = False
            End If
            ' Unlike the sexed read, a failed device does not stop the loop. The function returns
            ' True only if every device was read.
            _Offset += DEVICE_SIZE_IN_BUFFER

        Next

        Return all_read
    End Function

    ''' <summary>
    ''' Unlike the sexed path, any direction other than BufferToStruct encodes the records back into
    ''' conv_buf.
    ''' </summary>
    Private Sub CopyData_Ver1_MIXED(ByVal data_direction As DataDirection)
        If data_direction = DataDirection.BufferToStruct Then
            CopyData_FromBufferToStruct_MIXED()
        Else
            CopyData_FromStructToBuffer_MIXED()

        End If
    End Sub
    ''' <summary>
    ''' Same decoding as the sexed path for the devices Female_1 to Male_2, each device's records
    ''' handed to AddItem in buffer order.
    ''' </summary>
    Private Sub CopyData_FromBufferToStruct_MIXED()
        Dim h_his As ScaleHistory_Struct
        Dim scale_device As Mixed_Devices = Mixed_Devices.Female_1
        Dim ptr As Integer = 1

        For scale_device = Mixed_Devices.Female_1 To Mixed_Devices.Male_2
            conv_buf = _scaleMixedHistoryData.GetItemBuffer(scale_device)
            ptr = 1
            For i As Integer = 1 To _BytesToRead Step Len(h_his)
                ElementConverterA(conv_buf, h_his.C_V, DataDirection.BufferToStruct, ptr)
                ElementConverterA(conv_buf, h_his.Unif, DataDirection.BufferToStruct, ptr)
                ElementConverterA(conv_buf, h_his.Count, DataDirection.BufferToStruct, ptr)
                ElementConverterA(conv_buf, h_his.S_D, DataDirection.BufferToStruct, ptr)
                ElementConverterA(conv_buf, h_his.Weight, DataDirection.BufferToStruct, ptr)

                _scaleMixedHistoryData.AddItem(h_his, scale_device)
            Next

        Next

    End Sub
    ''' <summary>
    ''' Encodes the records of each device from Female_1 to Male_2, one device after another, into a
    ''' single new conv_buf starting at position 1. It uses the field order the decoder reads. ReDim
    ''' makes the new array's upper bound equal to the old length, so it is one element longer than
    ''' before.
    ''' </summary>
    Private Sub CopyData_FromStructToBuffer_MIXED()
        Dim h_his As ScaleHistory_Struct
        Dim ptr As Integer
        Dim scale_device As Mixed_Devices = Mixed_Devices.Female_1
        Dim ln As Integer = conv_buf.Length
        ptr = 1
        ReDim conv_buf(ln)

        For scale_device = Mixed_Devices.Female_1 To Mixed_Devices.Male_2
            For i As Integer = 0 To _scaleMixedHistoryData.GetNumberOfItemsInList(scale_device) - 1
                _scaleMixedHistoryData.GetItem(i, h_his, scale_device)
                ElementConverterA(conv_buf, h_his.C_V, DataDirection.StructToBuffer, ptr)
                ElementConverterA(conv_buf, h_his.Unif, DataDirection.StructToBuffer, ptr)
                ElementConverterA(conv_buf, h_his.Count, DataDirection.StructToBuffer, ptr)
                ElementConverterA(conv_buf, h_his.S_D, DataDirection.StructToBuffer, ptr)
                ElementConverterA(conv_buf, h_his.Weight, DataDirection.StructToBuffer, ptr)

            Next

        Next

    End Sub

#Region "Update DataGrid Ver1"
    ''' <summary>
    ''' Same row layout as the sexed grid, with five devices: the average, then Female_1 and the
    ''' three device values after it. The 25 values fill columns 1 to 25 and the gain lands in
    ''' column 26. h_First_Day is an Object, so the day-label sum is bound at run time. Any
    ''' exception is logged and the rows filled so far stay in the table.
    ''' </summary>
    Private Sub UpdateDataGridVer1_MIXED(ByRef dg_table As datagridTable)
        Dim row_index As Integer = 0
        Dim col_index As Integer
        Dim device_index As Integer
        Dim h_his As ScaleHistory_Struct
        Dim scale_device As Mixed_Devices = Mixed_Devices.Avarage
        Dim h_First_Day As Object = 0
        h_First_Day = 0
        If m_intGrowthDay > 80 Then
            h_First_Day = CShort(m_intGrowthDay - 80)
        End If
        Try


            For row_index = 0 To m_intTableTotalRows - 1
                dg_table(row_index, 0) = h_First_Day + row_index + 1
                col_index = 1
                scale_device = Mixed_Devices.Avarage
                For device_index = 0 To 4
                    _scaleMixedHistoryData.GetItem(row_index, h_his, scale_device)
                    dg_table(row_index, increase(col_index)) = WeightToViewNoFormat(h_his.Weight)
                    dg_table(row_index, increase(col_index)) = h_his.Count
                    dg_table(row_index, increase(col_index)) = WeightToViewNoFormat(CSng(h_his.S_D / 1000.0))

                    dg_table(row_index, increase(col_index)) = h_his.Unif
                    dg_table(row_index, increase(col_index)) = h_his.C_V
                    If scale_device = Mixed_Devices.Avarage Then
                        scale_device = Mixed_Devices.Female_1
                    Else
                        ' Relies on the three device values after Female_1 being consecutive
                        ' numbers in Mixed_Devices.
                        scale_device = scale_device + 1
                    End If
                Next
                If row_index = 0 Or m_intGrowthDay < row_index Then
                    dg_table(row_index, col_index) = "0.000"
                Else
                    dg_table(row_index, col_index) = dg_table(row_index, 1) - dg_table(row_index - 1, 1)
                End If
            Next
        Catch ex As Exception
            WriteErrorToFile("Scale - Scale History", "UpdateDataGridVer3_MIXED", CByte(m_intControllerID), m_intTableCommandID, ex.ToString, 0, False, "")
        End Try

    End Sub
#End Region

#Region "Display DataGrid Ver 1"
    ''' <summary>
    ''' Mixed headers use the keys PPE_His_Scales_MF0 to PPE_His_Scales_MF26. Three decimals go on
    ''' each device's weight and S_D columns and on the gain column 26.
    ''' </summary>
    Private Sub DisplayDataGridVer1_MIXED(ByVal dg_display As Object)
        Dim col_index As Integer
        For col_index = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(col_index).HeaderText = Language("PPE_His_Scales_MF" & col_index.ToString)
            dg_display.ColumnAlignment(col_index) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.Columns(0).Frozen = True


        dg_display.ColumnFormat(1) = "{0:0.000}"
        dg_display.ColumnFormat(3) = "{0:0.000}"
        dg_display.ColumnFormat(6) = "{0:0.000}"
        dg_display.ColumnFormat(8) = "{0:0.000}"
        dg_display.ColumnFormat(11) = "{0:0.000}"
        dg_display.ColumnFormat(13) = "{0:0.000}"
        dg_display.ColumnFormat(16) = "{0:0.000}"
        dg_display.ColumnFormat(18) = "{0:0.000}"
        dg_display.ColumnFormat(21) = "{0:0.000}"
        dg_display.ColumnFormat(23) = "{0:0.000}"
        dg_display.ColumnFormat(26) = "{0:0.000}"

        dg_display.TheDataGrid.Columns(0).DividerWidth = 3
    End Sub
#End Region
    ''' <summary>
    ''' Returns 0 for a growth_day beyond the number of records stored for that device; otherwise
    ''' the Weight of the record at index growth_day.
    ''' </summary>
    Public Function GetWeight_MIXED(ByVal growth_day As Integer, ByVal scale_device As Mixed_Devices) As Single
        Dim value_struct As ScaleHistory_Struct
        If growth_day > _scaleMixedHistoryData.GetNumberOfItemsInList(scale_device) Then
            Return 0.0
        End If

        _scaleMixedHistoryData.GetItem(growth_day, value_struct, scale_device)
        Return value_struct.Weight
    End Function
#End Region
#Region "Collect Table Data"


    ''' <summary>
    ''' Records the last day already saved and flags the last row for deletion when m_intGrowthDay -
    ''' last_index + 1 does not exceed that day. Growth day 10 with last day 6 gives 5 &lt;= 6, so
    ''' _deleteLastRow becomes True; growth day 20 gives 15 and leaves the flag as it was. The
    ''' offset and byte count are then computed with the growth day as position and last_index as
    ''' records held, and 1 is returned.
    ''' </summary>
    Public Overrides Function Collect_CalculateOffset(ByVal last_index As Integer) As Integer
        _lastDaySavedInDataBase = last_index
        If m_intGrowthDay - last_index + 1 <= _lastDaySavedInDataBase Then
            _deleteLastRow = True
        End If
        Try
            Efficiency_CalculateOffsetAndByteToRead(m_intGrowthDay, _lastDaySavedInDataBase, DEVICE_SIZE_IN_BUFFER)

            Return 1
        Catch ex As Exception
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Always 1; the byte count actually read is the _BytesToRead set by Collect_CalculateOffset.
    ''' </summary>
    Public Overrides Function Collect_BytesToRead(ByVal offset As Integer) As Integer
        Return 1
    End Function
    ''' <summary>
    ''' Both arguments for byte count and offset are dropped, and the three-argument ReadData is
    ''' called with secondary address 0. The read therefore uses the _Offset and _BytesToRead
    ''' already in the fields.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal bytes_to_read As UInt16, ByVal offset As UInt16) As Boolean
        Return ReadData(Primery, 0, 0)
    End Function

    'Database 
    Public Overrides Sub CreateTableInDB()
        ' tbl_SCALE gets 26 columns: the day, then five values each for F1, M1, F2, M2 and the
        ' average, in the order the UpdateDB_* inserts use. Any exception from CreateTable is
        ' swallowed, so UpdateDB goes on to its inserts either way.
        MyBase.CreateTableInDB()

        Try

            m_objCollectDatabase.CreateTable("tbl_SCALE", New String() {"_DAY", "_F1", "_F1_NO", "_F1_SD", "_F1_UNIF", "_F1_CV", "_M1", "_M1_NO", "_M1_SD", "_M1_UNIF", "_M1_CV", _
                                                                        "_F2", "_F2_NO", "_F2_SD", "_F2_UNIF", "_F2_CV", "_M2", "_M2_NO", "_M2_SD", "_M2_UNIF", "_M2_CV", _
                                                                         "_Avg", "_NO", "_SD", "_Unif", "_CV"
                                                                        })

        Catch ex As Exception

        End Try


    End Sub


    ''' <summary>
    ''' Ignores both arguments and always decodes the stored buffers into records.
    ''' </summary>
    Public Overrides Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DataDirection)
        CopyData(DataDirection.BufferToStruct)
    End Sub

    ''' <summary>
    ''' Stores the scale mode in tbl_Details, makes sure tbl_SCALE exists, deletes the row of the
    ''' last saved day and then inserts the current records. The connection opened here is closed at
    ''' the end of UpdateDB_SEXED or UpdateDB_MIXED.
    ''' </summary>
    Public Overrides Sub UpdateDB()



        m_objCollectDatabase.OpenConnection("")
        ' CStr of an enum gives its numeric value, so the column receives a number.
        m_objCollectDatabase.UpdateDB("UPDATE tbl_Details Set [m_enumScaleMode]=" & CStr(m_enumScaleMode))

        CreateTableInDB()
        ' Worked values: collect_last_index 0 gives 1 and stays 1; 5 gives 4; 1 drops to 0 and is
        ' raised back to 1. Inserted rows then carry the days _firstDayToDisplay, +1, +2 and so
        ' on.
        _firstDayToDisplay = CInt(collect_last_index)

        'Delete Last Row
        If _firstDayToDisplay = 0 Then
            _firstDayToDisplay = 1
        End If
        DeleteRowByDay("tbl_SCALE", collect_last_index)
        If collect_last_index > 0 Then
            _firstDayToDisplay -= 1
        End If

        If _firstDayToDisplay = 0 Then
            _firstDayToDisplay = 1
        End If
        If m_enumScaleMode = ScaleMode.SEXED Then
            UpdateDB_SEXED()
        ElseIf m_enumScaleMode = ScaleMode.MIXED Then
            UpdateDB_MIXED()
        End If

    End Sub

    ''' <summary>
    ''' One row per Scale_1 record, with Scale_2 and the average read at the same index. Scale_1
    ''' fills the F1 columns and Scale_2 the M1 columns. The F2 and M2 columns get zeros so each row
    ''' still has the 26 values of tbl_SCALE.
    ''' </summary>
    Private Sub UpdateDB_SEXED()
        Dim scale_device As Sexed_Devices = Sexed_Devices.Scale_1
        Dim history_struct1 As ScaleHistory_Struct
        Dim history_struct2 As ScaleHistory_Struct
        Dim history_struct0 As ScaleHistory_Struct
        For i As Integer = 0 To _scaleSexedHistoryData.GetNumberOfItemsInList(Sexed_Devices.Scale_1) - 1

            _scaleSexedHistoryData.GetItem(i, history_struct1, Sexed_Devices.Scale_1)
            _scaleSexedHistoryData.GetItem(i, history_struct2, Sexed_Devices.Scale_2)
            _scaleSexedHistoryData.GetItem(i, history_struct0, Sexed_Devices.Avarage)

            m_objCollectDatabase.InsertIntoDB("tbl_SCALE", New Object() {_firstDayToDisplay + CInt(i), _
               String.Format("{0:0.000}", WeightToView(history_struct1.Weight, False)), history_struct1.Count, String.Format("{0:0.000}", history_struct1.S_D / 1000.0), (history_struct1.Unif), (history_struct1.C_V), _
               String.Format("{0:0.000}", WeightToView(history_struct2.Weight, False)), history_struct2.Count, String.Format("{0:0.000}", history_struct2.S_D / 1000.0), (history_struct2.Unif), (history_struct2.C_V), _
               String.Format("{0:0.000}", 0), 0, String.Format("{0:0.000}", 0), 0, 0, _
               String.Format("{0:0.000}", 0), 0, String.Format("{0:0.000}", 0), 0, 0, _
               String.Format("{0:0.000}", WeightToView(history_struct0.Weight, False)), history_struct0.Count, String.Format("{0:0.000}", history_struct0.S_D / 1000.0), (history_struct0.Unif), (history_struct0.C_V)})

        Next

        m_objCollectDatabase.CloseConnection()

    End Sub
    ''' <summary>
    ''' One row per Female_1 record, with Female_1, Male_1, Female_2, Male_2 and the average at the
    ''' same index, in the column order of tbl_SCALE.
    ''' </summary>
    Private Sub UpdateDB_MIXED()
        Dim history_struct0 As ScaleHistory_Struct
        Dim history_struct1 As ScaleHistory_Struct
        Dim history_struct2 As ScaleHistory_Struct
        Dim history_struct3 As ScaleHistory_Struct
        Dim history_structA As ScaleHistory_Struct
        For i As Integer = 0 To _scaleMixedHistoryData.GetNumberOfItemsInList(Mixed_Devices.Female_1) - 1

            _scaleMixedHistoryData.GetItem(i, history_struct0, Mixed_Devices.Female_1)
            _scaleMixedHistoryData.GetItem(i, history_struct1, Mixed_Devices.Male_1)
            _scaleMixedHistoryData.GetItem(i, history_struct2, Mixed_Devices.Female_2)
            _scaleMixedHistoryData.GetItem(i, history_struct3, Mixed_Devices.Male_2)
            _scaleMixedHistoryData.GetItem(i, history_structA, Mixed_Devices.Avarage)
            m_objCollectDatabase.InsertIntoDB("tbl_SCALE", New Object() {_firstDayToDisplay + CInt(i), _
               String.Format("{0:0.000}", WeightToView(history_struct0.Weight, False)), history_struct0.Count, String.Format("{0:0.000}", history_struct0.S_D / 1000.0), (history_struct0.Unif), (history_struct0.C_V), _
               String.Format("{0:0.000}", WeightToView(history_struct1.Weight, False)), history_struct1.Count, String.Format("{0:0.000}", history_struct1.S_D / 1000.0), (history_struct1.Unif), (history_struct1.C_V), _
               String.Format("{0:0.000}", WeightToView(history_struct2.Weight, False)), history_struct2.Count, String.Format("{0:0.000}", history_struct2.S_D / 1000.0), (history_struct2.Unif), (history_struct2.C_V), _
               String.Format("{0:0.000}", WeightToView(history_struct3.Weight, False)), history_struct3.Count, String.Format("{0:0.000}", history_struct3.S_D / 1000.0), (history_struct3.Unif), (history_struct3.C_V), _
               String.Format("{0:0.000}", WeightToView(history_structA.Weight, False)), history_structA.Count, String.Format("{0:0.000}", history_structA.S_D / 1000.0), (history_structA.Unif), (history_structA.C_V)})
        Next

        m_objCollectDatabase.CloseConnection()
    End Sub

    ''' <summary>
    ''' Loads collect_scale_type from tbl_Details, then reads tbl_SCALE. Collect_UpdateGrid takes
    ''' its rows from m_objCollectDatabase.DataTable, so the tbl_SCALE read must be the last read
    ''' before it. On error the connection is closed and the exception is passed on.
    ''' </summary>
    Public Overrides Sub ReadFromDB()

        Try

            m_objCollectDatabase.OpenConnection("")

            m_objCollectDatabase.Read("SELECT * FROM tbl_Details")


            collect_scale_type = CByte(m_objCollectDatabase.DataTable.Rows(0).Item(3))
            m_objCollectDatabase.CloseConnection()

            m_objCollectDatabase.OpenConnection("")
            m_objCollectDatabase.Read("SELECT * FROM tbl_SCALE")

            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the tbl_SCALE rows. Weights and S_D get three decimals in LB and two
    ''' otherwise. The average comes first (database items 21 to 25), then F1 (1 to 5) and M1 (6 to
    ''' 10), and for mixed data F2 (11 to 15) and M2 (16 to 20). There is no gain column here, so
    ''' sexed data uses 16 columns and mixed data 26.
    ''' </summary>
    Public Overrides Sub Collect_UpdateGrid(ByRef grid As DataGridView)
        Dim num_of_cols As Integer
        Dim i As Integer
        Dim fromat_str As String = "{0:0.000}"
        Dim first_cnt As Integer

        Try

            If weight_unit = WeightUnits.LB Then
                fromat_str = "{0:0.000}"
            Else
                fromat_str = "{0:0.00}"

            End If
            If collect_scale_type = 0 Then
                num_of_cols = 16
            Else
                num_of_cols = 26
            End If


            grid.Rows.Clear()
            grid.Columns.Clear()

            For first_cnt = 0 To num_of_cols - 1
                grid.Columns.Add(CStr(first_cnt), CStr(first_cnt))
            Next

            ' All rows are added before any cell is set, because grid.Item can only address rows
            ' that exist.
            For i = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1

                grid.Rows.Add()

            Next

            For i = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1
                grid.Item(0, i).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(0)))

                ' Numeric cells are parsed to Single and formatted again so the decimals follow
                ' the weight unit; a value that is not numeric makes CSng throw, and the exception
                ' is passed on.
                grid.Item(1, i).Value = String.Format(fromat_str, CSng(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(21).ToString).Trim))

                grid.Item(2, i).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(22)))
                grid.Item(3, i).Value = String.Format(fromat_str, CSng(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(23).ToString).Trim))
                grid.Item(4, i).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(24)))


                grid.Item(5, i).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(25)))

                grid.Item(6, i).Value = String.Format(fromat_str, CSng(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(1).ToString).Trim))

                grid.Item(7, i).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(2)))
                grid.Item(8, i).Value = String.Format(fromat_str, CSng(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(3).ToString).Trim))
                grid.Item(9, i).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(4)))

                grid.Item(10, i).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(5)))

                grid.Item(11, i).Value = String.Format(fromat_str, CSng(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(6).ToString).Trim))

                grid.Item(12, i).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(7)))
                grid.Item(13, i).Value = String.Format(fromat_str, CSng(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(8).ToString).Trim))
                grid.Item(14, i).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(9)))

                grid.Item(15, i).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(10)))

                If collect_scale_type = 1 Then
                    grid.Item(16, i).Value = String.Format(fromat_str, CSng(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(11).ToString).Trim))

                    grid.Item(17, i).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(12)))
                    grid.Item(18, i).Value = String.Format(fromat_str, CSng(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(13).ToString).Trim))
                    grid.Item(19, i).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(14)))
                    grid.Item(20, i).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(15)))


                    grid.Item(21, i).Value = String.Format(fromat_str, CSng(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(16).ToString).Trim))

                    grid.Item(22, i).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(17)))
                    grid.Item(23, i).Value = String.Format(fromat_str, CSng(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(18).ToString).Trim))
                    grid.Item(24, i).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(19)))
                    grid.Item(25, i).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows(i).Item(20)))
                End If

            Next

            If collect_scale_type = 0 Then

                For i = 0 To num_of_cols - 1
                    grid.Columns(i).HeaderText = CStr(Language("PP_His_Scales_Sexed" & Trim(Str(i))))
                    grid.Columns(i).Width = 80
                Next
            Else

                For i = 0 To num_of_cols - 1
                    grid.Columns(i).HeaderText = CStr(Language("PP_His_Scales_Mixed" & Trim(Str(i))))
                    grid.Columns(i).Width = 80
                Next
            End If



            ' Day values are turned into integers before sorting; as strings, day 10 would sort
            ' before day 2.
            For i = 0 To grid.Rows.Count - 1
                grid.Item(0, i).Value = Convert.ToInt32(grid.Item(0, i).Value)
            Next
            grid.Sort(grid.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
            grid.ReadOnly = True
            grid.Columns(0).Width = 40

            grid.Columns(0).Frozen = True
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Appends every column of from_grid except its day column 0 after the columns to_grid already
    ''' has. The first appended header is prefixed with the PP_Menu_4_6 text. Values are then copied
    ''' row by row: with 5 existing columns, from_grid column 1 goes to column 5, column 2 to column
    ''' 6 and so on. Only columns are added, so to_grid must already have at least as many rows as
    ''' from_grid.
    ''' </summary>
    Public Overrides Sub Collect_CopyGridToFullGrid(ByRef from_grid As DataGridView, ByRef to_grid As DataGridView)
        MyBase.Collect_CopyGridToFullGrid(from_grid, to_grid)

        Dim number_of_Cols As Integer
        Dim i As Integer
        Dim j As Integer

        Dim temp_grid As New DataGridView
        Dim header_text As String
        header_text = CStr(Language("PP_Menu_4_6") + " ")

        Try
            number_of_Cols = to_grid.Columns.Count
            For i = 1 To from_grid.Columns.Count - 1
                If i = 1 Then
                    to_grid.Columns.Add(CStr(1), header_text + from_grid.Columns(i).HeaderText)
                Else
                    to_grid.Columns.Add(CStr(1), from_grid.Columns(i).HeaderText)

                End If

            Next


            For i = 0 To from_grid.Rows.Count - 1
                For j = 0 To from_grid.Columns.Count - 2
                    to_grid.Item(number_of_Cols + j, i).Value = from_grid.Item(j + 1, i).Value

                Next
            Next


        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

End Class
