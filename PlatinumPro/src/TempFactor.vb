' Shows each installed temperature sensor with its reading and factor as a read-only grid, scaling
' the raw integers before display. InitializeTable counts the sensors in the Temperature group and
' sets the expected data size from that count and the record size fixed in the constructor.
' CopyData then fills a list with one record per sensor, SetRowsAndColsNum makes one row per
' sensor, and the grid methods read the list by row index. InitializeTable and CopyData must
' therefore run before the grid is built. The default property returns a raw reading by device ID.
Imports SolnoLio
Imports DalnoMex
Public Class TempFactor
    Inherits cPlatinumProTable
    Private m_structTempRead As structTempRead
    Private m_listObjTempRead As New List(Of structTempRead)
    Private m_intNOFInstalledTempSensor As Short
    Const CHANNELS_PER_CARD As Integer = 9


    ''' <summary>
    ''' With no matching DeviceID, FirstOrDefault gives a zeroed structure, so the result is 0. The
    ''' value is the raw reading, not yet divided by 100.
    ''' </summary>
    Default Public ReadOnly Property TempRead(SensorID As Integer) As Single
        Get
            Return (From x As structTempRead In
                       m_listObjTempRead
                    Where x.DeviceID = SensorID
                    Select x).FirstOrDefault.Read
        End Get
    End Property
    '-----------------------------------------------------------------------
    Public Sub New()
        m_intTableCommandID = 19
        _ShowColumnsHeader = True
        ' The record size comes from the structure itself, so changing structTempRead also changes
        ' the data size that InitializeTable computes.
        m_intRecordSize = Utilities.SizeOf(m_structTempRead)

    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_intNOFInstalledTempSensor = (m_objDevicesGroupsManager.MaxDevicesInGroup("Temperature"))

        ' Expected data size is the sensor count times the record size; zero sensors give zero
        ' bytes.
        m_intTotalTableDataSize = m_intNOFInstalledTempSensor * m_intRecordSize
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim first As Integer = 1
        Dim ss As Short
        Dim count As Integer

        ' Rebuilt on each call in buffer order, one record per sensor: DeviceID, Read, then a
        ' Short factor that passes through ss.
        m_listObjTempRead.Clear()

        For count = 0 To (m_intNOFInstalledTempSensor - 1)
            m_structTempRead = New structTempRead

            Utilities.ElementConverterA(conv_buf, m_structTempRead.DeviceID, data_direction, first)
            Utilities.ElementConverterA(conv_buf, m_structTempRead.Read, data_direction, first)
            Utilities.ElementConverterA(conv_buf, ss, data_direction, first)
            m_structTempRead.Factor = ss
            m_listObjTempRead.Add(m_structTempRead)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim align_column As Short
        Dim column_index As Integer

        dg_display.TheDataGrid.ReadOnly = True

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        For align_column = 1 To (m_intTableTotalColumns - 1)
            dg_display.ColumnAlignment(align_column) = DataGridViewContentAlignment.MiddleCenter
        Next
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Sensor")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Temperature")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_Factor")
        dg_display.ColumnFormat(1) = "{0:0.0}"
        dg_display.ColumnFormat(2) = "{0:0.0}"
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True
        dg_display.TheDataGrid.Columns(2).ReadOnly = True
        ' Shades the factor cell of connected sensors light gray. The list must hold at least as
        ' many records as the sensor count.
        For column_index = 0 To (m_intNOFInstalledTempSensor - 1)

            m_structTempRead = m_listObjTempRead(column_index)

            If (m_objDevicesGroupsManager.IsDeviceConnected(CUInt(m_structTempRead.DeviceID))) Then
                dg_display.TheDataGrid.Rows(column_index).Cells(2).Style.BackColor = Color.LightGray
            End If
        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = m_intNOFInstalledTempSensor
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim row As Integer
        Dim deviceNumberSTring As String
        For row = 0 To (m_intNOFInstalledTempSensor - 1)

            m_structTempRead = m_listObjTempRead.Item(row)
            deviceNumberSTring = CStr(m_objDevicesGroupsManager.DeviceNumber(m_structTempRead.DeviceID))
            dg_table.AddData((m_objDevicesGroupsManager.GroupNameForDisplay(m_structTempRead.DeviceID) &
                    deviceNumberSTring), row, 0)

            If m_objDevicesGroupsManager.IsDeviceConnected(CUInt(m_structTempRead.DeviceID)) Then

                ' A raw reading of exactly 10000 marks a connected sensor with no valid value, and
                ' its row is shown the same way as a disconnected one.
                If m_structTempRead.Read = 10000.0F Then
                    dg_table(row, 1) = Language("PP_na")
                    dg_table(row, 2) = "- - -"
                Else
                    ' The reading is in hundredths and the factor in thousandths. A raw reading of
                    ' 2350 becomes 23.5 and a factor of 250 becomes 0.25 before the view
                    ' conversions are applied.
                    dg_table.AddData(TempToView(m_structTempRead.Read / 100.0F), row, 1)
                    dg_table.AddData(DiffToView(CSng(m_structTempRead.Factor / 1000.0)), row, 2)
                End If
            Else
                dg_table(row, 1) = Language("PP_na")
                dg_table(row, 2) = "- - -"
            End If

        Next
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Holds an Integer device ID, a Single reading and a Short factor; its size sets
    ''' m_intRecordSize.
    ''' </summary>
    Private Structure structTempRead
        Dim DeviceID As Integer
        Dim Read As Single
        Dim Factor As Short


    End Structure

End Class
