Imports DalnoMex

''' <summary>
''' Reads an egg room status record and shows it as two grids. CopyData moves each field between
''' conv_buf and a private structure in a fixed order that must match the record layout. The main
''' grid is one row holding the current temperature and humidity. A read-only lower grid, rebuilt
''' from a DataTable on every conversion, lists five devices with their on and off thresholds and
''' their status. ConvertDataFromStructureToDataTable fills both grids, calling UpdateDownGrid,
''' which pushes the result through m_objUpdateLowerGridMethod.
''' </summary>
Public Class HK_EggRoom
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' Temperatures are stored in hundredths of a degree, as the /100 scaling in the display code
    ''' shows.
    ''' </summary>
    Private m_structHK As HK_EggRoomStruct
    Private m_objDownGridProperties As New DalnoMex.GridProperties
    Public Sub New()
        m_intTableCommandID = 168
        m_boolShowDownGrid = True
        m_objDtForDownGrid = New DataTable
        ' The argument is an upper bound, so ReDim gives five devices, indices 0 to 4, matching
        ' the five blocks in CopyData and the five device rows of the lower grid.
        m_structHK = New HK_EggRoomStruct(4)
        ' The size is taken only after the device array has been allocated by the structure's
        ' constructor.
        struct_size = Utilities.sizeof(m_structHK)
        m_intRecordSize = struct_size
    End Sub

    Public Overrides ReadOnly Property DownGridProperties As DalnoMex.GridProperties
        Get
            ' Counts are recomputed on every read, so the property always reflects the DataTable
            ' last built by UpdateDownGrid.
            m_objDownGridProperties.TotalColumns = m_objDtForDownGrid.Columns.Count
            m_objDownGridProperties.TotalRows = m_objDtForDownGrid.Rows.Count
            m_objDownGridProperties.Data = m_objDtForDownGrid
            m_objDownGridProperties.IsReadOnly = True
            m_objDownGridProperties.ShowColumnsHeaders = False
            m_objDownGridProperties.ShowCaption = False
            Return m_objDownGridProperties
        End Get
    End Property
    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' The running position in conv_buf is shared by every call below, so inserting or
        ' reordering a field shifts all the fields that follow it.
        Dim index As Integer = 1

        'Current Status
        Utilities.ElementConverterA(conv_buf, m_structHK.Temperature, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structHK.Humidity, data_direction, index)
        'EggRoom Devices

        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(0).OnTemperature, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(0).OffTemperature, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(0).Status, data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(1).OnTemperature, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(1).OffTemperature, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(1).Status, data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(2).OnTemperature, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(2).OffTemperature, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(2).Status, data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(3).OnTemperature, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(3).OffTemperature, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(3).Status, data_direction, index)

        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(4).OnTemperature, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(4).OffTemperature, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(4).Status, data_direction, index)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.ColumnHeadersHeight = 27
        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_Temperature")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PP_Humidity")
        Return True
    End Function

    ''' <summary>
    ''' One row with two columns, temperature then humidity.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        ' 10000 marks a missing temperature and is shown as dashes; otherwise hundredths are
        ' scaled, so 2350 becomes 23.5 before TempToView formats it.
        dg_table(0, 0) = IIf(m_structHK.Temperature = 10000, "- - -", TempToView(CSng(m_structHK.Temperature / 100)))
        ' -1 marks a missing humidity reading.
        dg_table(0, 1) = IIf(m_structHK.Humidity = -1, "- - -", m_structHK.Humidity)
        ' On the first call the DataTable is still empty, so the argument is False and the table
        ' is built without being pushed to the lower grid; later calls push it.
        UpdateDownGrid(m_objDtForDownGrid.Rows.Count > 0)
    End Sub
    Private Sub UpdateDownGrid(Optional UpdateGrid As Boolean = True)
        ' Reset drops all columns and rows, so the table is rebuilt from scratch on every call,
        ' and the cell definitions are replaced with an empty list.
        m_objDtForDownGrid.Reset()
        m_objDownGridProperties.GridCellsDefinition = New List(Of DalnoMex.GridCellDefinition)

        'Set the DT
        m_objDtForDownGrid.Columns.Add()
        m_objDtForDownGrid.Columns.Add()
        m_objDtForDownGrid.Columns.Add()
        m_objDtForDownGrid.Columns.Add()

        Dim newRow As DataRow
        ' Six rows: row 0 holds the captions, because column headers are hidden, and rows 1 to 5
        ' hold the five devices.
        For i As Int16 = 0 To 5
            newRow = m_objDtForDownGrid.NewRow()
            m_objDtForDownGrid.Rows.Add(newRow)
        Next

        m_objDtForDownGrid.Rows(0)(0) = ""
        m_objDtForDownGrid.Rows(0)(1) = Language("PP_ONN")
        m_objDtForDownGrid.Rows(0)(2) = Language("PP_OFF")
        m_objDtForDownGrid.Rows(0)(3) = Language("PP_Status")

        ' Updating all rows
        m_objDtForDownGrid.Rows(1)(0) = Language("PP_Heat")
        m_objDtForDownGrid.Rows(1)(1) = TempToView(m_structHK.EggRommDevices(0).OnTemperature / 100)
        m_objDtForDownGrid.Rows(1)(2) = TempToView(m_structHK.EggRommDevices(0).OffTemperature / 100)
        ' The status number is appended to the key, so a status of 1 looks up "PP_ON_OFF1".
        m_objDtForDownGrid.Rows(1)(3) = Language("PP_ON_OFF" & m_structHK.EggRommDevices(0).Status.ToString)

        m_objDtForDownGrid.Rows(2)(0) = Language("PP_Fan") & " 1"
        m_objDtForDownGrid.Rows(2)(1) = TempToView(m_structHK.EggRommDevices(1).OnTemperature / 100)
        m_objDtForDownGrid.Rows(2)(2) = TempToView(m_structHK.EggRommDevices(1).OffTemperature / 100)
        m_objDtForDownGrid.Rows(2)(3) = Language("PP_ON_OFF" & m_structHK.EggRommDevices(1).Status.ToString)

        m_objDtForDownGrid.Rows(3)(0) = Language("PP_Fan") & " 2"
        m_objDtForDownGrid.Rows(3)(1) = TempToView(m_structHK.EggRommDevices(2).OnTemperature / 100)
        m_objDtForDownGrid.Rows(3)(2) = TempToView(m_structHK.EggRommDevices(2).OffTemperature / 100)
        m_objDtForDownGrid.Rows(3)(3) = Language("PP_ON_OFF" & m_structHK.EggRommDevices(2).Status.ToString)

        m_objDtForDownGrid.Rows(4)(0) = Language("PP_Cooling")
        m_objDtForDownGrid.Rows(4)(1) = TempToView(m_structHK.EggRommDevices(3).OnTemperature / 100)
        m_objDtForDownGrid.Rows(4)(2) = TempToView(m_structHK.EggRommDevices(3).OffTemperature / 100)
        m_objDtForDownGrid.Rows(4)(3) = Language("PP_ON_OFF" & m_structHK.EggRommDevices(3).Status.ToString)

        m_objDtForDownGrid.Rows(5)(0) = Language("RelayCode_HUMIDIFIER")
        ' The humidifier's thresholds are shown as stored, without the /100 scaling or TempToView
        ' applied to the other devices.
        m_objDtForDownGrid.Rows(5)(1) = m_structHK.EggRommDevices(4).OnTemperature
        m_objDtForDownGrid.Rows(5)(2) = m_structHK.EggRommDevices(4).OffTemperature
        m_objDtForDownGrid.Rows(5)(3) = Language("PP_ON_OFF" & m_structHK.EggRommDevices(4).Status.ToString)

        ' A failure while pushing the grid is logged with the controller ID and swallowed, so the
        ' conversion still completes.
        Try
            m_objDownGridProperties.ShowColumnsHeaders = False
            m_objDownGridProperties.Data = m_objDtForDownGrid

            If UpdateGrid Then
                m_objUpdateLowerGridMethod(m_objDownGridProperties)
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("Egg Room HK", "UpdateDownGrid", m_intControllerID, 0, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The device array is allocated only by the constructor that takes TotalDevices; a structure
    ''' created without it has no array.
    ''' </summary>
    Private Structure HK_EggRoomStruct
        Dim Temperature As Int16
        Dim Humidity As Int16
        Dim EggRommDevices() As EggRommDevice
        Sub New(TotalDevices As Byte)
            ReDim EggRommDevices(TotalDevices)
        End Sub

    End Structure
    ''' <summary>
    ''' One device record: on value, off value and status, each 16-bit, in the order CopyData reads
    ''' them.
    ''' </summary>
    Private Structure EggRommDevice
        Dim OnTemperature As Int16
        Dim OffTemperature As Int16
        Dim Status As Int16
    End Structure

End Class
