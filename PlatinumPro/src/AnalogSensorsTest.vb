' Shows the controller's analog input readings as a read-only table, in one of two layouts chosen
' by Table_Version. CopyData decodes conv_buf into either a list of raw Short values (version 1)
' or a dictionary of per-channel records keyed by 1-based channel (version 2).
' ConvertDataFromStructureToDataTable then writes that data into the grid row by row. In version 2
' each channel is linked to its device group, and the group key name decides how the value is
' formatted. Grid clicks and cell changes run UpdateRelayStatus, which writes the selected
' channel's card and channel into a one-cell lower grid, while LoadChart and RefreshChart turn the
' grid's first two columns into a single-row table for a real-time chart.
Imports System.Windows.Forms
Imports DalnoMex
Imports DalnoMex.Utilities
Imports ZalviNo
Public Class AnalogSensorsTest
    Inherits cPlatinumProTable
#Region "Attributes"
    Private AnalogSensors As AnalogSensorsStruct
    ''' <summary>
    ''' Version 1 readings: one raw Short per analog input, in buffer order, so list index i is
    ''' shown as input i + 1.
    ''' </summary>
    Protected m_listStructanalog As New List(Of Short)
    ''' <summary>
    ''' Version 2 records keyed by 1-based channel number; when a channel repeats, the first record
    ''' read is kept.
    ''' </summary>
    Private m_listStructanalogVer2 As New Dictionary(Of Short, AnalogSensorsStruct)
    ''' <summary>
    ''' Copy of the first version 2 read, filled only while it is Nothing, so later reads do not
    ''' change it; UpdateRelayStatus looks selected rows up here.
    ''' </summary>
    Dim m_listForGrid2 As Dictionary(Of Short, AnalogSensorsStruct)
    ''' <summary>
    ''' Declared without a type; CopyDataVer2 assigns it a fresh AnalogSensorsStruct for each
    ''' channel as the record being filled.
    ''' </summary>
    Protected m_StructAnalogVer2
    Structure AnalogSensorsStruct
        ''' <summary>
        ''' Read from the buffer and then incremented by one so it matches the dictionary key and
        ''' the row numbering.
        ''' </summary>
        Dim Absolute_Channel As Integer
        Dim AD As Short
        Dim Value As Single
        Dim CalibFactor As Single
        ''' <summary>
        ''' Display name of the linked device, or the PP_NONE text when the channel has no group.
        ''' </summary>
        Dim DeviceName As String
        ''' <summary>
        ''' Group key name; stays Nothing for channels with no group, and decides value formatting
        ''' in UpdateDataGridVer2.
        ''' </summary>
        Dim GroupName As String
    End Structure
    Protected m_intChannelNumber As Short
    Protected m_intCardNumber As Short
    Protected m_intSlotNumber As Short
    ''' <summary>
    ''' Channel last written to the lower grid; UpdateRelayStatus rebuilds the text only when the
    ''' selection maps to a different channel.
    ''' </summary>
    Protected m_intCardChannelNumber As Integer
    Private m_intDownGridWidth As Short
    Private m_strDownGridString As String
    Protected m_objGetStringLengthInPixelFunc As Func(Of String, Short)
    Protected m_objActualGridWidthFunc As Func(Of Short)

#End Region
#Region "Override Methods"

    ''' <summary>
    ''' Creates a one-column, one-row table so cell (0, 0) exists before UpdateRelayStatus writes
    ''' into it; DownGridProperties hands out this same table.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 122
        
        _ShowColumnsHeader = True
        m_boolRefreshTable = True
        m_boolReadTableSizeFromController = True
        m_boolShowDownGrid = True
        m_objDtForDownGrid = New DataTable
        m_objDtForDownGrid.Columns.Add()
        m_objDtForDownGrid.Rows.Add()

    End Sub
    ''' <summary>
    ''' A single centered cell bound to the shared m_objDtForDownGrid, so text that
    ''' UpdateRelayStatus writes into that table is what the lower grid shows.
    ''' </summary>
    Public Overrides ReadOnly Property DownGridProperties As GridProperties
        Get
            Dim l_objGridProp As New GridProperties
            l_objGridProp.TotalColumns = 1
            l_objGridProp.TotalRows = 1
            Dim l_columnAlignment As New List(Of DataGridViewContentAlignment)
            l_columnAlignment.Add(DataGridViewContentAlignment.MiddleCenter)
            l_objGridProp.ColumnsAlignment = l_columnAlignment
            l_objGridProp.Data = m_objDtForDownGrid

            Return l_objGridProp
        End Get
    End Property

    ''' <summary>
    ''' Both stores are emptied on each initialization. Memory versions 0 through 7 hide the lower
    ''' grid; any other value, such as 8, shows it.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_listStructanalog.Clear()
        m_listStructanalogVer2.Clear()
        If m_intMemoryVersion = 0 Or m_intMemoryVersion = 1 Or m_intMemoryVersion = 2 Or _
        m_intMemoryVersion = 3 Or m_intMemoryVersion = 4 Or m_intMemoryVersion = 5 Or m_intMemoryVersion = 6 Or m_intMemoryVersion = 7 Then
            m_boolShowDownGrid = False
        Else
            m_boolShowDownGrid = True
        End If
    End Sub
    ''' <summary>
    ''' For any Table_Version other than 1 or 2 nothing is read and the stored data stays as it was.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case 2
                CopyDataVer2(data_direction)
        End Select
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim l_objStruct As Short
        ' Buffer reads start at index 1; l_intindex is passed to every conversion and nothing else
        ' in the loop changes it.
        Dim l_intindex As Integer = 1
        m_listStructanalog.Clear()
        Try
            ' One value per analog input reported by the configurator; with zero inputs the list
            ' stays empty. An exception ends the loop and is logged, keeping the values read so
            ' far.
            For i As Integer = 0 To m_objConfigurator.TotalAnalogInChannels - 1
                Utilities.ElementConverterA(conv_buf, l_objStruct, DalnoMex.DataDirection.FromBuffer, l_intindex)
                m_listStructanalog.Add(l_objStruct)
            Next
        Catch ex As Exception
            WriteErrorToFile("Pro-Test-AnalogSensorsTest", "CopyDataVer1", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
        End Try
    End Sub
    Private Sub CopyDataVer2(ByVal data_direction As DalnoMex.DataDirection)
        Dim l_objDeviceID As DeviceID
        Dim l_intindex As Integer = 1
        m_listStructanalogVer2.Clear()
        ' An exception anywhere ends the loop and is logged, so the dictionary may hold only the
        ' channels read before it.
        Try
            For i As Integer = 0 To m_objConfigurator.TotalAnalogInChannels - 1
                m_StructAnalogVer2 = New AnalogSensorsStruct
                ' Each channel is read as four consecutive fields in the order Absolute_Channel,
                ' AD, Value, CalibFactor, all sharing the running index.
                Utilities.ElementConverterA(conv_buf, m_StructAnalogVer2.Absolute_Channel, DalnoMex.DataDirection.FromBuffer, l_intindex)
                Utilities.ElementConverterA(conv_buf, m_StructAnalogVer2.AD, DalnoMex.DataDirection.FromBuffer, l_intindex)
                Utilities.ElementConverterA(conv_buf, m_StructAnalogVer2.Value, DalnoMex.DataDirection.FromBuffer, l_intindex)
                Utilities.ElementConverterA(conv_buf, m_StructAnalogVer2.CalibFactor, DalnoMex.DataDirection.FromBuffer, l_intindex)
                ' Example: a buffer channel of 0 becomes 1, which is the key that grid row 0 looks
                ' up.
                m_StructAnalogVer2.Absolute_Channel += 1
                ' A non-empty group name means the channel is assigned to a device; otherwise it
                ' is shown as PP_NONE and gets no group.
                If m_objDevicesGroupsManager.GetGroupsNamesByChannelNumber(TypeOfIO.Inputs, Lang.heb, CARD_KIND.AnalogCard, _
                                                                           CShort(m_StructAnalogVer2.Absolute_Channel)) <> "" Then
                    ' If GetDeviceIDByChannel throws, the new DeviceID keeps its default values
                    ' and is still used to build the name.
                    l_objDeviceID = New DeviceID
                    Try
                        l_objDeviceID.DeviceID = m_objDevicesGroupsManager.GetDeviceIDByChannel(TypeOfIO.Inputs, CARD_KIND.AnalogCard, _
                                                                                         CShort(m_StructAnalogVer2.Absolute_Channel))
                    Catch ex As Exception
                        'No relevant condition - DeviceNumber default is 0
                    End Try
                    Try
                        ' Group display name plus the device number made 1-based, so device number
                        ' 0 gives the suffix 1. If this throws, DeviceName is left unset.
                        m_StructAnalogVer2.DeviceName = m_objDevicesGroupsManager.GroupNameForDisplay(CUInt(l_objDeviceID.DeviceID)) & " " & _
               CStr(l_objDeviceID.DeviceNumber + 1)
                    Catch ex As Exception

                    End Try
                    Try
                        m_StructAnalogVer2.GroupName = m_objDevicesGroupsManager.GroupKeyName(CUInt(l_objDeviceID.DeviceID))
                    Catch ex As Exception

                    End Try
                Else
                    m_StructAnalogVer2.DeviceName = Language("PP_NONE")
                End If

                ' Duplicate channel numbers are skipped, so the first record for a channel wins.
                If m_listStructanalogVer2.ContainsKey(m_StructAnalogVer2.Absolute_Channel) = False Then
                    m_listStructanalogVer2.Add(m_StructAnalogVer2.Absolute_Channel, m_StructAnalogVer2)
                End If
            Next
            ' The snapshot is taken only on the first version 2 read that gets this far.
            If m_listForGrid2 Is Nothing Then
                m_listForGrid2 = New Dictionary(Of Short, AnalogSensorsStruct)
                For Each item In m_listStructanalogVer2
                    m_listForGrid2.Add(item.Key, item.Value)
                Next

            End If
        Catch ex As Exception
            WriteErrorToFile("Pro-Test-AnalogSensorsTest", "CopyDataVer2", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Versions other than 1 or 2 get no header setup and still report success.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim l_boolResult As Boolean
        Select Case Table_Version
            Case 1
                l_boolResult = DisplayDataGridVer1(dg_display)
            Case 2
                l_boolResult = DisplayDataGridVer2(dg_display)
            Case Else
                l_boolResult = True
        End Select
        Return l_boolResult
    End Function
    ''' <summary>
    ''' Two centered columns, the input number and its raw value, in a read-only grid.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Analog_Input")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Anlog_Value")

        dg_display.TheDataGrid.ReadOnly = True



        Return True
    End Function
    ''' <summary>
    ''' All columns are centered except the sensor name, which is left aligned because it holds
    ''' text.
    ''' </summary>
    Private Function DisplayDataGridVer2(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Analog_Test.In")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Analog_Test.Sensor")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_Analog_Test.AD")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("PP_Analog_Test.Value")

        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function
    ''' <summary>
    ''' One row per analog input; the column count follows the table version (2 or 4), and any other
    ''' version leaves it unchanged.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = m_objConfigurator.TotalAnalogInChannels
        Select Case Table_Version
            Case 1
                m_intTableTotalColumns = 2
            Case 2
                m_intTableTotalColumns = 4
        End Select

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
            Case 2
                UpdateDataGridVer2(dg_table)
        End Select
    End Sub
    ''' <summary>
    ''' Column 0 is the 1-based input number computed from the row, column 1 the raw value; the list
    ''' must hold at least m_intTableTotalRows entries.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table.AddData(i + 1, i, 0)
            dg_table.AddData(m_listStructanalog(i), i, 1)
        Next
    End Sub
    ''' <summary>
    ''' Row i reads key i + 1, so keys 1 through the row count must all be present, since a missing
    ''' Dictionary key throws KeyNotFoundException.
    ''' </summary>
    Private Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table.AddData(m_listStructanalogVer2(CShort(i + 1)).Absolute_Channel, i, 0)
            dg_table.AddData(m_listStructanalogVer2(CShort(i + 1)).DeviceName, i, 1)
            dg_table.AddData(m_listStructanalogVer2(CShort(i + 1)).AD, i, 2)

            ' The formatting depends on the group key name. Temperature goes through
            ' TempToView. Pressure is shown with one decimal, for example 2.46 as "2.5".
            ' Anything else is rounded to a whole number, for example 23.6 as "24".
            If m_listStructanalogVer2(CShort(i + 1)).GroupName = "Temperature" Then
                dg_table.AddData(TempToView(m_listStructanalogVer2(CShort(i + 1)).Value), i, 3)
            ElseIf m_listStructanalogVer2(CShort(i + 1)).GroupName = "WaterOnDemandPressure" Then
                dg_table.AddData(String.Format("{0:0.0}", PressureToViewWithoutNone(m_listStructanalogVer2(CShort(i + 1)).Value)), i, 3)
            Else
                dg_table.AddData(String.Format("{0:0}", m_listStructanalogVer2(CShort(i + 1)).Value), i, 3)
            End If

        Next
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        'No Implementation
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub

    ''' <summary>
    ''' Turns the grid into a one-row table in which each grid row j becomes a column named from
    ''' cell (j, 0) holding cell (j, 1). For example, three grid rows give three columns and one
    ''' data row. The names must differ, because a DataTable rejects duplicate column names.
    ''' </summary>
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim l_objDataTable As New DataTable
        For j As Integer = 0 To dg_table.GetDataTable.Rows.Count - 1
            l_objDataTable.Columns.Add(dg_table(j, 0).ToString)
        Next
        Dim l_NewRow As DataRow = l_objDataTable.NewRow
        l_objDataTable.Rows.Add(l_NewRow)
        For j As Integer = 0 To dg_table.GetDataTable.Rows.Count - 1
            l_objDataTable.Rows(0).Item(j) = dg_table(j, 1)
        Next

        'call the constructor for the chart
        m_objChart = New Chart(form_title, file_path, TableCaption, table_index.table_input_chart, 0)
        m_objChart.Language = LangCollection
        m_objChart.RealTimeData = True
        m_objChart.DataTable = l_objDataTable

        m_objChart.AxisYInterval = 100

        'call ShowChart to start showing the chart
        m_objChart.ShowChart()
        ' The real-time thread is given the number of plotted columns, which is one per grid row.
        m_objChart.StartRealTimeThread(l_objDataTable.Columns.Count)
        Return True

    End Function
    ''' <summary>
    ''' Builds the same one-row shape as LoadChart and swaps it into the chart; m_objChart is only
    ''' created by LoadChart, so LoadChart must run first.
    ''' </summary>
    Protected Overrides Sub RefreshChart(ByVal dg_table As datagridTable)

        Dim l_objDataTable As New DataTable

        For j As Integer = 0 To dg_table.GetDataTable.Rows.Count - 1
            l_objDataTable.Columns.Add(dg_table(j, 0).ToString)
        Next

        Dim l_NewRow As DataRow = l_objDataTable.NewRow
        l_objDataTable.Rows.Add(l_NewRow)
        For j As Integer = 0 To dg_table.GetDataTable.Rows.Count - 1
            l_objDataTable.Rows(0).Item(j) = dg_table(j, 1)
        Next

        m_objChart.DataTable = l_objDataTable

    End Sub
    ''' <summary>
    ''' Registers the same handler for mouse clicks and for current-cell changes, so moving between
    ''' cells with the keyboard also updates the lower grid.
    ''' </summary>
    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of TableGridEventsHandlerDefinition))
        Dim ObjTableGridEventsHandlerDefinition As TableGridEventsHandlerDefinition
        '-------1------'
        With ObjTableGridEventsHandlerDefinition
            .GridEvent = DataGridViewEvents.CellMouseClick
            .EventHandler = AddressOf UpdateRelayStatus
            .PerformActionInUpperLevel = False
            .ActionToPerform = ActionToPerformInUpperLevel.UpdateLowerGrid
            .ActionColumns = New List(Of Integer)({0})
            .ActionRows = New List(Of Integer)({0})
            .ActionData = New List(Of Object)({0})


        End With
        TableGridEventListObject.Add(ObjTableGridEventsHandlerDefinition)

        '-------2------'
        ObjTableGridEventsHandlerDefinition = New TableGridEventsHandlerDefinition
        With ObjTableGridEventsHandlerDefinition
            .GridEvent = DataGridViewEvents.CurrentCellChanged
            .EventHandler = AddressOf UpdateRelayStatus
            .PerformActionInUpperLevel = False
            .ActionToPerform = ActionToPerformInUpperLevel.UpdateLowerGrid
            .ActionColumns = New List(Of Integer)({0})
            .ActionRows = New List(Of Integer)({0})
            .ActionData = New List(Of Object)({0})

        End With
        TableGridEventListObject.Add(ObjTableGridEventsHandlerDefinition)

    End Sub
    ''' <summary>
    ''' Grid rows are 0-based and keys 1-based, so EditedCellRow 0 maps to key 1. Returns at once
    ''' until a version 2 read has filled m_listForGrid2.
    ''' </summary>
    Protected Overridable Sub UpdateRelayStatus(ByVal GridData As GridProperties)
        If m_listForGrid2 Is Nothing Then Exit Sub
        If m_intCardChannelNumber <> m_listForGrid2(GridData.EditedCellRow + 1).Absolute_Channel Then
            m_intCardChannelNumber = m_listForGrid2(GridData.EditedCellRow + 1).Absolute_Channel
            ' The card number from the configurator is shown plus one, while the channel is shown
            ' as Absolute_Channel as stored; for example, channel 1 on card 0 gives "Card: 1
            ' Channel: 1".
            m_intCardNumber = m_objConfigurator.CardEnumNumberByChannel(CARD_KIND.AnalogCard, m_listForGrid2(GridData.EditedCellRow + 1).Absolute_Channel)
            Dim l_objGridProp As New GridProperties
            m_strDownGridString = "Card: " & CStr(m_intCardNumber + 1) & "  Channel: " & CStr(m_intCardChannelNumber)
            m_objDtForDownGrid.Rows(0)(0) = m_strDownGridString
            l_objGridProp.Data = m_objDtForDownGrid
            m_objDtForDownGrid.Rows(0)(0) = m_strDownGridString
            ' The shared table goes to the lower-grid update callback, which redraws the single
            ' cell.
            m_objUpdateLowerGridMethod.Invoke(l_objGridProp)

        End If
    End Sub

#End Region
End Class
