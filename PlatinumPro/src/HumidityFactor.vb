' Shows each installed humidity sensor with its reading and factor as a read-only grid.
' InitializeTable counts the sensors from the device groups, and that count drives every later
' step. CopyData reads that many records from conv_buf into a fresh list, SetRowsAndColsNum makes
' one row per sensor, and the grid methods index the list by row, so the list must be filled
' before the grid is built. The default property looks up a reading by device ID.
' HumidityFactorNew uses the same layout under another command ID.
Imports DalnoMex
Imports System.Windows.Forms

Public Class HumidityFactor
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Scratch record reused by CopyData and by both grid methods; it holds only the last record
    ''' touched.
    ''' </summary>
    Private m_structHumidityRead As structHumidityRead
    Private m_listObjHumidityRead As New List(Of structHumidityRead)
    Private m_intNOFInstalledHumiditySensor As Short

    Public Sub New()
        _ShowColumnsHeader = True
        m_intTableCommandID = 16
        m_boolReadTableSizeFromController = True
    End Sub

    ''' <summary>
    ''' Returns the reading of the first record whose DeviceID matches. With no match,
    ''' FirstOrDefault yields a zeroed structure, so the result is 0.
    ''' </summary>
    Default Public ReadOnly Property HumidityRead(SensorID As Integer) As Single
        Get
            Return (From x As structHumidityRead In
                       m_listObjHumidityRead
                    Where x.DeviceID = SensorID
                    Select x).FirstOrDefault.Read
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' From memory version 17 the count also includes the EggRoomHum group. Earlier versions
        ' count only HumidityIn and HumidityOut.
        If (MemoryVersion >= 17) Then

            m_intNOFInstalledHumiditySensor = ((m_objDevicesGroupsManager.MaxDevicesInGroup("HumidityIn", TypeOfIO.Input) +
                                                m_objDevicesGroupsManager.MaxDevicesInGroup("HumidityOut", TypeOfIO.Input)) +
                                                m_objDevicesGroupsManager.MaxDevicesInGroup("EggRoomHum", TypeOfIO.Input))

        Else

            m_intNOFInstalledHumiditySensor = (m_objDevicesGroupsManager.MaxDevicesInGroup("HumidityIn", TypeOfIO.Input) +
                                                m_objDevicesGroupsManager.MaxDevicesInGroup("HumidityOut", TypeOfIO.Input))
        End If
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim first As Integer = 1
        Dim ss As Short
        Dim count As Integer

        ' The list is cleared and rebuilt on every call, one record per counted sensor, so its
        ' order follows the buffer. With a count of 0 it stays empty.
        m_listObjHumidityRead.Clear()

        For count = 1 To m_intNOFInstalledHumiditySensor
            m_structHumidityRead = New structHumidityRead

            ' Each record is read as DeviceID, Read and a Short factor, in that order. The factor
            ' passes through the local ss before it is stored.
            Utilities.ElementConverterA(conv_buf, m_structHumidityRead.DeviceID, data_direction, first)
            Utilities.ElementConverterA(conv_buf, m_structHumidityRead.Read, data_direction, first)
            Utilities.ElementConverterA(conv_buf, ss, data_direction, first)
            m_structHumidityRead.Factor = ss
            m_listObjHumidityRead.Add(m_structHumidityRead)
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
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Humidity")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_Factor")
        dg_display.ColumnFormat(1) = "{0:0}"
        dg_display.ColumnFormat(2) = "{0:0}"
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True
        dg_display.TheDataGrid.Columns(2).ReadOnly = True
        ' Shades the factor cell light gray for connected sensors only. Indexing by row assumes
        ' the list has at least as many records as the sensor count.
        For column_index = 0 To (m_intNOFInstalledHumiditySensor - 1)

            m_structHumidityRead = m_listObjHumidityRead(column_index)
            If (m_objDevicesGroupsManager.IsDeviceConnected(CUInt(m_structHumidityRead.DeviceID))) Then
                dg_display.TheDataGrid.Rows(column_index).Cells(2).Style.BackColor = Color.LightGray
            End If
        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = m_intNOFInstalledHumiditySensor
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim row As Integer
        Dim deviceNumberSTring As String
        For row = 0 To (m_intNOFInstalledHumiditySensor - 1)

            m_structHumidityRead = m_listObjHumidityRead.Item(row)
            deviceNumberSTring = CStr(m_objDevicesGroupsManager.DeviceNumber(m_structHumidityRead.DeviceID))

            ' HumidityOut rows show the group name without a device number.
            If m_objDevicesGroupsManager.GroupKeyName(m_structHumidityRead.DeviceID) = "HumidityOut" Then
                deviceNumberSTring = ""
            End If
            dg_table.AddData((m_objDevicesGroupsManager.GroupNameForDisplay(m_structHumidityRead.DeviceID) &
                    deviceNumberSTring), row, 0)

            ' Disconnected sensors show the not-available text and a dash placeholder instead of
            ' their values.
            If m_objDevicesGroupsManager.IsDeviceConnected(CUInt(m_structHumidityRead.DeviceID)) Then
                dg_table.AddData(m_structHumidityRead.Read, row, 1)
                dg_table.AddData(m_structHumidityRead.Factor, row, 2)
            Else
                dg_table(row, 1) = Language("PP_na")
                dg_table(row, 2) = "- - -"
            End If

        Next
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Layout of one buffer record: an Integer device ID, a Single reading and a Short factor.
    ''' </summary>
    Private Structure structHumidityRead
        Dim DeviceID As Integer
        Dim Read As Single
        Dim Factor As Short

    End Structure

End Class

''' <summary>
''' Uses the same sensor count, record layout and grid as HumidityFactor, but is requested with
''' command 273 instead of 16.
''' </summary>
Public Class HumidityFactorNew
    Inherits HumidityFactor

    Public Sub New()
        MyBase.New
        m_intTableCommandID = 273
    End Sub

End Class
