' Edits a table of 30 ventilation levels that holds a speed value for each variable-speed fan.
' From table version 2 it also holds a per-level cycle state, where 0 means disabled, and from
' version 3 a pressure choice per level when a virtual card exists. InitializeTable fixes the fan
' count and record size from the version. CopyDataForReceive parses the controller buffer into
' FanData objects, fan codes and column headers; ConvertDataFromStructureToDataTable and
' PrepareGridForDisplay then show them, and ValueValidation and UpdateStruct take edits back.
' CopyDataForTransmit writes the buffer in the same order it was read, walking fans by position
' from 1 to m_intTotalSpeedFan.
Imports DalnoMex
Public Class SpeedFanLevels
    Inherits cPlatinumProTable
    ''' <summary>
    ''' One header per fan with a nonzero code, in record order; its count is also subtracted from
    ''' the column total on each receive so that headers are not counted twice.
    ''' </summary>
    Private m_listStrColumnsHeaders As New List(Of String)
    ''' <summary>
    ''' Number of fan records in the buffer; CByte throws OverflowException if the device counts add
    ''' up to more than 255.
    ''' </summary>
    Private m_intTotalSpeedFan As Byte
    Private m_intTotalSpeedFanAnalogOut As Integer
    Private m_intTotalSpeedFanVirtualCard As Integer
    ''' <summary>
    ''' Keyed by fan position starting at 1, not by fan code; the other methods read entries back by
    ''' enumeration position, so they rely on the dictionary yielding entries in insertion order.
    ''' </summary>
    Private m_listObjFansData As New Dictionary(Of Integer, FanData)
    Private m_listPressureList As New List(Of String)
    ''' <summary>
    ''' The controller sends a pressure as an index into this array, for example byte 2 becomes
    ''' "0.15"; the list above holds the strings, not the indexes.
    ''' </summary>
    Private m_strFanPressEnum() As String = {"0.05", "0.10", "0.15"}
    Private Const FAN_OFF As Byte = 0
    ''' <summary>
    ''' Fan codes in record order, parallel to m_listObjFansData and sent back unchanged on
    ''' transmit.
    ''' </summary>
    Private m_listObjFansCode As New List(Of UInteger)

    Public ReadOnly Property PressureList As List(Of String)
        Get
            Return m_listPressureList
        End Get
    End Property

    Public ReadOnly Property FansCodeList As List(Of UInt32)
        Get
            Return m_listObjFansCode
        End Get
    End Property

    ''' <summary>
    ''' Per-fan values for levels 1 to 30; lookups on a level never added throw
    ''' KeyNotFoundException, and AddSpeedValue throws on a duplicate level.
    ''' </summary>
    Private Class FanData
        Private FanSpeedValues As Dictionary(Of Byte, Byte)
        Private FanCycleStates As Dictionary(Of Byte, Byte)
        Public Sub New()
            FanSpeedValues = New Dictionary(Of Byte, Byte)
            FanCycleStates = New Dictionary(Of Byte, Byte)
            ' Every level starts as state 1, so version 1 tables, which carry no cycle bytes,
            ' treat all levels as not disabled.
            For levelNumber As Byte = 1 To 30
                FanCycleStates.Add(levelNumber, 1)
            Next
        End Sub
        Public Sub AddSpeedValue(ByVal LevelNumber As Byte, ByVal SpeedValue As Byte)
            FanSpeedValues.Add(LevelNumber, SpeedValue)
        End Sub
        ''' <summary>
        ''' Remove then Add replaces the value and also works when the level was never present.
        ''' </summary>
        Public Sub UpateSpeedValue(ByVal LevelNumber As Byte, ByVal SpeedValue As Byte)
            FanSpeedValues.Remove(LevelNumber)
            FanSpeedValues.Add(LevelNumber, SpeedValue)
        End Sub
        Public Sub UpdateCycleState(ByVal LevelNumber As Byte, ByVal CycleState As Byte)
            FanCycleStates.Remove(LevelNumber)
            FanCycleStates.Add(LevelNumber, CycleState)
        End Sub
        Public Function GetSpeedValue(ByVal LevelNumber As Byte) As Byte
            Return FanSpeedValues.Item(LevelNumber)
        End Function

        Public Function GetCycleState(ByVal LevelNumber As Byte) As Byte
            Return FanCycleStates.Item(LevelNumber)
        End Function
    End Class
    Public Sub New()
        MyBase.New()
        ' Along with the flags below, sets the starting column count to 1, which is the
        ' level-number column; fan and pressure columns are added later.
        m_intTableCommandID = 68
        _ShowColumnsHeader = True
        enable_send_to = True
        m_boolShowVentPanel = False
        m_boolReadTableSizeFromController = True
        m_intTableTotalColumns = 1
    End Sub

    Public Overloads Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Record sizes follow the layout parsed in CopyDataForReceive: 34 = 4-byte UInt32 code +
        ' 30 speed bytes; 64 adds 30 cycle-state bytes; 94 adds another 30, matching the 30
        ' pressure bytes.
        Select Case table_version
            Case 1
                m_intRecordSize = 34
                m_intTotalSpeedFan = CByte(m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("VariableSpeedFan", TypeOfIO.Output))
            Case 2
                m_intRecordSize = 64
                m_intTotalSpeedFanAnalogOut = m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.ANALOG_OUT_CARD) + m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", CARD_KIND.ANALOG_OUT_CARD)
                m_intTotalSpeedFan = CByte(m_intTotalSpeedFanAnalogOut)
            Case 3
                m_intRecordSize = 94
                m_intTotalSpeedFanAnalogOut = m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.ANALOG_OUT_CARD) + m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", CARD_KIND.ANALOG_OUT_CARD)
                m_intTotalSpeedFanVirtualCard = m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.VirtualCard) + m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", CARD_KIND.VirtualCard)
                If m_objConfigurator.CardExist(CARD_KIND.VirtualCard) Then
                    ' Reserves the pressure column; CopyDataForReceive then adds one column per
                    ' nonzero fan code.
                    m_intTableTotalColumns += 1
                End If
                m_intTotalSpeedFan = CByte(m_intTotalSpeedFanAnalogOut + m_intTotalSpeedFanVirtualCard)
        End Select
    End Sub

    Protected Overrides Sub CopyDataForReceive()
        Dim RecordPointer As Integer = 1
        Dim RecordFanCode As UInt32
        Dim SingleFansLevelData As FanData
        Dim SpeedPropertyValue As Byte
        Dim pressValue As Byte
        Try
            m_listObjFansData.Clear()
            m_listPressureList.Clear()
            m_listObjFansCode.Clear()
            ' Undoes the header columns counted by the previous receive, so repeated receives keep
            ' the total stable; for example 1 level + 1 pressure + 2 named fans = 4 each time.
            m_intTableTotalColumns -= m_listStrColumnsHeaders.Count
            m_listStrColumnsHeaders.Clear()
            ' The pressure block comes before all fan records and is present only from version 3
            ' with a virtual card. A byte above 2 throws IndexOutOfRangeException on the array
            ' lookup.
            If m_enumTableVersion >= 3 AndAlso m_objConfigurator.CardExist(CARD_KIND.VirtualCard) Then
                For j = 1 To 30
                    ElementConverterA(conv_buf, pressValue, DataDirection.FromConvBuf, RecordPointer)
                    m_listPressureList.Add(m_strFanPressEnum(pressValue))
                Next
            End If
            For FanIndex = 1 To m_intTotalSpeedFan
                ElementConverterA(conv_buf, RecordFanCode, DataDirection.FromConvBuf, RecordPointer)
                m_listObjFansCode.Add(RecordFanCode)
                SingleFansLevelData = New FanData
                ' Each fan record is its code, then 30 speeds, then, from version 2, 30 cycle
                ' states, read with one running RecordPointer.
                For j = 1 To 30
                    ElementConverterA(conv_buf, SpeedPropertyValue, DataDirection.FromConvBuf, RecordPointer)
                    SingleFansLevelData.AddSpeedValue(CByte(j), SpeedPropertyValue)
                Next
                If m_enumTableVersion >= 2 Then
                    For j = 1 To 30
                        ElementConverterA(conv_buf, SpeedPropertyValue, DataDirection.FromConvBuf, RecordPointer)
                        SingleFansLevelData.UpdateCycleState(CByte(j), SpeedPropertyValue)
                    Next
                End If
                ' A fan with code 0 gets no header or column but still keeps its data slot.
                If RecordFanCode > 0 Then
                    m_listStrColumnsHeaders.Add(m_objDevicesGroupsManager.GroupNameForDisplay(RecordFanCode) & " - " & m_objDevicesGroupsManager.DeviceNumber(CInt(RecordFanCode)).ToString)
                    m_intTableTotalColumns += 1
                End If
                ' Keyed by the fan's place in the record, so slots of the same code (such as
                ' several with code 0) each keep their data; fans with code 0 are still stored
                ' and sent back.
                m_listObjFansData.Add(FanIndex, SingleFansLevelData)
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Protected Overrides Sub CopyDataForTransmit()
        Dim RecordPointer As Integer = 1
        Dim SingleFansLevelData As New FanData
        Dim pressValue As Byte
        Dim recodFanCode As Object
        Try
            If m_enumTableVersion >= 3 AndAlso m_objConfigurator.CardExist(CARD_KIND.VirtualCard) Then
                For i = 0 To 29
                    ' Maps the stored string back to its index, so "0.10" is written as 1. A
                    ' string not in the array gives -1, and CByte(-1) throws OverflowException.
                    pressValue = CByte(Array.IndexOf(m_strFanPressEnum, m_listPressureList.Item(i)))
                    ElementConverterA(conv_buf, pressValue, DataDirection.ToConvBuf, RecordPointer)
                Next
            End If
            For FanIndex = 1 To m_intTotalSpeedFan
                ' Takes the fan at enumeration position FanIndex - 1 and pairs it with the code at
                ' the same position in m_listObjFansCode.
                SingleFansLevelData = m_listObjFansData.Values(FanIndex - 1)
                recodFanCode = m_listObjFansCode(FanIndex - 1)
                ' Writes fields in the same order CopyDataForReceive reads them, so the buffer
                ' keeps its layout.
                ElementConverterA(conv_buf, recodFanCode, DataDirection.ToConvBuf, RecordPointer)
                For j = 1 To 30
                    ElementConverterA(conv_buf, SingleFansLevelData.GetSpeedValue(CByte(j)), DataDirection.ToConvBuf, RecordPointer)
                Next
                If m_enumTableVersion >= 2 Then
                    For j = 1 To 30
                        ElementConverterA(conv_buf, SingleFansLevelData.GetCycleState(CByte(j)), DataDirection.ToConvBuf, RecordPointer)
                    Next
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim ColNum As Integer
        Dim RowNum As Integer
        Dim columnIndex As Integer
        Dim objFanData As New FanData
        Try

            ' comboBox for the virtual card
            columnIndex = 0
            dg_display.TheDataGrid.Visible = False
            dg_display.TheDataGrid.Columns.Item(columnIndex).HeaderText = CStr(language.Item("PP_Level"))
            ' The pressure column is always grid column 1; each row gets a combo cell offering the
            ' pressure strings.
            If m_objConfigurator.CardExist(CARD_KIND.VirtualCard) Then
                columnIndex += 1
                dg_display.TheDataGrid.Columns.Item(columnIndex).HeaderText = CStr(language.Item("PP_MD_SpeedFanLevels"))
                For ln As Integer = 0 To m_intTableTotalRows - 1
                    dg_display.CellPresentation(ln, columnIndex) = New DataGridViewComboBoxCell
                Next
                For ln As Integer = 0 To m_intTableTotalRows - 1
                    For j As Integer = 0 To m_strFanPressEnum.Count - 1
                        dg_display.ComboCellList(ln, 1) = m_strFanPressEnum(j)
                    Next
                Next
            End If
            columnIndex += 1
            For ColNum = 0 To m_listStrColumnsHeaders.Count - 1
                dg_display.TheDataGrid.Columns.Item(columnIndex).HeaderText = m_listStrColumnsHeaders(ColNum)
                columnIndex += 1
            Next
            For ColNum = 0 To m_intTableTotalColumns - 1
                ' Column 1 (pressure) gets a two-decimal format, and ColNum is then advanced so
                ' that the integer format and centring in this pass go to column 2.
                If m_objConfigurator.CardExist(CARD_KIND.VirtualCard) AndAlso ColNum = 1 Then
                    dg_display.ColumnFormat(ColNum) = "{0:0.00}"
                    ColNum += 1
                End If
                dg_display.ColumnAlignment(ColNum) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
                dg_display.ColumnFormat(ColNum) = "{0:0}"
            Next
            If m_enumTableVersion >= 2 Then
                For FanIndex As Integer = 1 To m_intTotalSpeedFan
                    ' Fan columns start at 1, or at 2 when the pressure column exists; fan N is
                    ' therefore at column N or N + 1.
                    If m_objConfigurator.CardExist(CARD_KIND.VirtualCard) Then
                        columnIndex = FanIndex + 1
                    Else
                        columnIndex = FanIndex
                    End If
                    objFanData = m_listObjFansData.Values(FanIndex - 1)
                    For j = 1 To m_intTableTotalRows
                        ' Levels whose cycle state is 0 are made read-only, matching the "---"
                        ' written by ConvertDataFromStructureToDataTable.
                        If objFanData.GetCycleState(CByte(j)) = 0 Then   ' = disable
                            dg_display.TheDataGrid.Rows(j - 1).Cells.Item(columnIndex).ReadOnly = True
                        End If
                    Next
                Next
            End If

            ' Rows from FirstTunnelLevel onward are shaded; for example FirstTunnelLevel 20
            ' colours row indexes 19 to 29, which are levels 20 to 30.
            If m_objProgramSetup.FirstTunnelLevel > 0 Then
                ' Vent panel properties are built only the first time; later calls only switch the
                ' tunnel helper on.
                If m_structVentPanelProperties.CycleHelperStrings Is Nothing Then
                    m_structVentPanelProperties = New VentPanelProperties(0)
                    m_structVentPanelProperties.ShowCapacityHelper = False
                    m_structVentPanelProperties.TunnelHelperString = CStr(language.Item("PP_TunnelLevel"))
                End If
                m_structVentPanelProperties.ShowTunnelHelper = True
                m_boolShowVentPanel = True
                For RowNum = 0 To m_intTableTotalRows - 1
                    If RowNum >= m_objProgramSetup.FirstTunnelLevel - 1 Then
                        dg_display.TheDataGrid.Rows(RowNum).HeaderCell.Style.BackColor = System.Drawing.Color.LightSalmon
                    End If
                Next
            End If
            ' The level-number column is never editable.
            dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
            dg_display.TheDataGrid.Visible = True
            Return True
        Catch ex As Exception
            ' Any exception during setup is reported only as False, so the grid may stay hidden.
            Return False
        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Always 30 rows, one per level; the column count is built in InitializeTable and
        ' CopyDataForReceive.
        m_intTableTotalRows = 30
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim LevelIndex As Integer
        Dim ColumnIndex As Integer
        Dim NextLevel As Integer
        Dim SingleFansLevelData As New FanData
        Try
            For LevelIndex = 0 To 29
                dg_table(LevelIndex, 0, -1) = LevelIndex + 1
            Next
            For FanIndex = 1 To m_intTotalSpeedFan
                If m_objConfigurator.CardExist(CARD_KIND.VirtualCard) Then
                    ColumnIndex = FanIndex + 1
                Else
                    ColumnIndex = FanIndex
                End If
                SingleFansLevelData = m_listObjFansData.Values(FanIndex - 1)
                For LevelIndex = 0 To 29
                    NextLevel = LevelIndex + 1
                    ' With And, both sides are evaluated, which is safe because every level has a
                    ' default cycle state.
                    If m_enumTableVersion >= 2 And SingleFansLevelData.GetCycleState(CByte(NextLevel)) = 0 Then
                        dg_table(LevelIndex, ColumnIndex, -1) = "---"
                    Else
                        dg_table(LevelIndex, ColumnIndex, -1) = SingleFansLevelData.GetSpeedValue(CByte(NextLevel))
                    End If

                Next
            Next
            If m_objConfigurator.CardExist(CARD_KIND.VirtualCard) Then
                For LevelIndex = 0 To m_listPressureList.Count - 1
                    dg_table(LevelIndex, 1, -1) = m_listPressureList.Item(LevelIndex)
                Next
            End If
            ' Runs after the table is filled, since ValueValidation restores rejected edits from
            ' help_array.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim SingleFansLevelData As FanData
        Dim RecordFanCode As Integer
        Dim LevelNumber As Byte
        Dim startColumnIndex As Integer
        ' 1 shifts fan columns right past the pressure column; 0 when there is no virtual card.
        startColumnIndex = CInt(IIf(m_objConfigurator.CardExist(CARD_KIND.VirtualCard), 1, 0))
        Try
            For FanIndex = 1 To m_intTotalSpeedFan
                ' The key is the fan position; removing and re-adding it under the same key leaves
                ' each fan at its position.
                RecordFanCode = m_listObjFansData.Keys(FanIndex - 1)
                SingleFansLevelData = m_listObjFansData.Item(RecordFanCode)
                m_listObjFansData.Remove(RecordFanCode)
                For LevelIndex As Byte = 0 To 29
                    LevelNumber = CByte(LevelIndex + 1)
                    ' Non-numeric cells, such as "---" on disabled levels, are skipped, so those
                    ' levels keep their previous speed.
                    If IsNumeric(dg_table(LevelIndex, FanIndex + startColumnIndex, -1)) Then
                        SingleFansLevelData.UpateSpeedValue(LevelNumber, CByte(dg_table(LevelIndex, FanIndex + startColumnIndex, -1)))
                    End If
                Next
                m_listObjFansData.Add(RecordFanCode, SingleFansLevelData)
            Next
            If m_objConfigurator.CardExist(CARD_KIND.VirtualCard) = True Then
                m_listPressureList.Clear()
                For LevelIndex As Integer = 0 To 29
                    ' Pressure cells are stored as strings and must match an entry of
                    ' m_strFanPressEnum for CopyDataForTransmit to encode them.
                    m_listPressureList.Add(CStr(dg_table(LevelIndex, 1, -1)))
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim CellValue As Object
        CellValue = dg_table(row_num, col_num, -1)
        ' Pressure cells are accepted without a range check; the combo limits their choices.
        If m_objConfigurator.CardExist(CARD_KIND.VirtualCard) = True AndAlso col_num = 1 Then
            help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
        Else
            ' Other cells must pass the percentage check, which the message reports as 0 to 100. A
            ' rejected value is replaced with the last accepted value kept in help_array.
            If CheckPercentageValue(CellValue) = True Then
                help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
            Else
                ShowMinMaxMsg(CStr(language("PB_Message5")), 0, 100)
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            End If
        End If
    End Sub

End Class
