' Specialises controller tables from the 4.03, 4.05 and Ralsator libraries for this controller.
' WaterAndFeed first builds one column per water, feed or auger relay found in the relay layout,
' then packs each grid row's checkboxes into per-row relay masks. VentAndCurtainLevels names grid
' columns from vent types. StirFanLevels limits which analog outputs count as variable-speed fans
' and fills per-device fan modes. EmergencySetting_PCI sets which cells are editable for each
' relay on the emergency card. Option Strict Off allows the late-bound members on Object values
' these classes use.
Option Strict Off

Imports System.Drawing
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex
Imports Ralsator
Imports Controller_403_Tables
Imports Controller_405_Tables


''' <summary>
''' Keeps all LightForFeedDays behaviour and changes only the command ID sent for the table.
''' </summary>
Public Class LightForNoFeedDays
    Inherits LightForFeedDays
    Public Sub New()
        MyBase.New()
        ' Assigned after MyBase.New so that 38 replaces whatever value the base constructor
        ' stored.
        Me.m_intTableCommandID = 38
    End Sub
End Class

Public Class WaterAndFeed
    Inherits Controller_405_Tables.WaterAndFeed

    ''' <summary>
    ''' Builds three lists that must stay index-aligned (header, mask, relay type), one entry per
    ''' relay column after the fixed day and time columns. For example, a layout holding WATER1,
    ''' WATER3 and FEED2 yields 5 columns, masks RELAYS_PRESENT_MASK(0), (2) and (1), and types
    ''' WATER, WATER, FEED. UpdateStruct walks these lists by position.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalRows = 50
        Me.m_intTableTotalColumns = 2
        Dim relayIter As Relays

        'This loop creates a list of relay type columns that are currently displayed in the table and should list the relay state.
        For relayIter = Relays.WATER1 To Relays.WATER4
            ' FindItemInArray compares against this shared value, so it has to be set before every
            ' Array.Exists call.
            Utilities.SearchedValue = relayIter
            Dim RelayExist As Boolean
            RelayExist = Array.Exists(Me._RelaysLayout, AddressOf Utilities.FindItemInArray)
            If RelayExist Then
                Me.m_intTableTotalColumns = Me.m_intTableTotalColumns + 1
                Me.m_strListRelaysColumnsHeaders.Add(Me.GetRelayLanguageString(relayIter))
                ' The mask index is the offset inside the group, so WATERn, FEEDn and AUGERn share
                ' mask entry n-1; the type list decides which field receives it.
                Me.m_intListRelayColumnsValuesMask.Add(RELAYS_PRESENT_MASK(relayIter - Relays.WATER1))
                Me.m_intListColumnRelayType.Add(COLUMN_RELAY_TYPE.WATER)
            End If
        Next relayIter

        'Adding the feed relays
        For relayIter = Relays.FEED1 To Relays.FEED4
            Utilities.SearchedValue = relayIter
            Dim RelayExist As Boolean
            RelayExist = Array.Exists(Me._RelaysLayout, AddressOf Utilities.FindItemInArray)
            If RelayExist Then
                Me.m_intTableTotalColumns = Me.m_intTableTotalColumns + 1
                Me.m_strListRelaysColumnsHeaders.Add(Me.GetRelayLanguageString(relayIter))
                Me.m_intListRelayColumnsValuesMask.Add(RELAYS_PRESENT_MASK(relayIter - Relays.FEED1))
                Me.m_intListColumnRelayType.Add(COLUMN_RELAY_TYPE.FEED)
            End If
        Next relayIter

        'Adding the auger relays
        For relayIter = Relays.AUGER1 To Relays.AUGER4
            Utilities.SearchedValue = relayIter
            Dim RelayExist As Boolean
            RelayExist = Array.Exists(Me._RelaysLayout, AddressOf Utilities.FindItemInArray)
            If RelayExist Then
                Me.m_intTableTotalColumns = Me.m_intTableTotalColumns + 1
                Me.m_strListRelaysColumnsHeaders.Add(Me.GetRelayLanguageString(relayIter))
                Me.m_intListRelayColumnsValuesMask.Add(RELAYS_PRESENT_MASK(relayIter - Relays.AUGER1))
                Me.m_intListColumnRelayType.Add(COLUMN_RELAY_TYPE.AUGER)
            End If
        Next relayIter
    End Sub

    ''' <summary>
    ''' Copies grid rows into m_structWaterFeed, which is filled from element 1 (grid row 0 goes to
    ''' element 1). Columns 0 and 1 hold the day and time. Columns 2 onward are matched to the relay
    ''' lists by RelayIndex, so SetRowsAndColsNum must already have run for the current layout.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            ' The last column index, used as the inclusive upper bound of the relay-column loop.
            Dim TotalDayColumns As Integer = Me.m_intTableTotalColumns - 1
            Dim Row As Integer
            Dim Col As Integer
            Dim RelayIndex As Integer
            Dim relayValue As Integer
            For Row = 0 To Me.m_intTableTotalRows - 1
                Me.m_structWaterFeed(Row + 1).Day = CShort(dg_table(Row, 0))
                Me.m_structWaterFeed(Row + 1).Time = Utilities.FromTimeToNum(dg_table(Row, 1))
                RelayIndex = 0
                ' The three fields are zeroed so each row's masks are rebuilt only from the
                ' current checkboxes.
                Me.m_structWaterFeed(Row + 1).Water = 0
                Me.m_structWaterFeed(Row + 1).Feed = 0
                Me.m_structWaterFeed(Row + 1).Auger = 0
                For Col = 2 To TotalDayColumns
                    relayValue = Me.m_intListRelayColumnsValuesMask(RelayIndex)
                    ' Only the exact text "False" clears the bit. Any other cell value, including
                    ' an empty one, keeps the column's mask.
                    If dg_table(Row, Col) = "False" Then relayValue = 0

                    Select Case Me.m_intListColumnRelayType(RelayIndex)
                        Case COLUMN_RELAY_TYPE.WATER
                            ' Masks of checked columns are summed per type. For example, with
                            ' WATER1 and WATER3 both checked, Water becomes mask(0) + mask(2).
                            Me.m_structWaterFeed(Row + 1).Water = Me.m_structWaterFeed(Row + 1).Water + relayValue
                        Case COLUMN_RELAY_TYPE.FEED
                            Me.m_structWaterFeed(Row + 1).Feed = Me.m_structWaterFeed(Row + 1).Feed + relayValue
                        Case COLUMN_RELAY_TYPE.AUGER
                            Me.m_structWaterFeed(Row + 1).Auger = Me.m_structWaterFeed(Row + 1).Auger + relayValue
                    End Select

                    RelayIndex = RelayIndex + 1
                Next Col
            Next Row
        Catch ex As Exception
            ' Rethrows the original exception with its stack trace unchanged.
            Throw
        End Try
    End Sub
End Class

Public Class VentAndCurtainLevels
    Inherits Controller_405_Tables.VentAndCurtainLevels
    ''' <summary>
    ''' Picks the header from the VentType of the struct at this index. Both variable-speed vent
    ''' types share one header, and any unmatched type gives an empty string.
    ''' </summary>
    Protected Overrides Function GetGridColumnHeaderString(ByVal index As Integer) As String
        Dim Header As String
        Static FirstVariableSpeedCurtain As Integer = 1
        Header = ""
        Dim s As VentAndCurtain = Me.m_structVentAndCurtain(index)
        Select Case s.VentType
            Case VENTMODES.CURTAIN1_USED
                Header = Language("PP_Curtain") & " 1 " & " (%)"
            Case VENTMODES.CURTAIN2_USED
                Header = Language("PP_Curtain") & " 2 " & " (%)"
            Case VENTMODES.CURTAIN3_USED
                Header = Language("PP_Curtain") & " 3 " & " (%)"
            Case VENTMODES.CURTAIN4_USED
                Header = Language("PP_Curtain") & " 4 " & " (%)"
            Case VENTMODES.TENNEL_USED
                Header = Language("RelayCode_TUNNEL") & " (%)"
            Case VENTMODES.ATTIC_USED
                Header = Language("Temp_Def_ATTIC") & " (%)"
            Case VENTMODES.VARIABLE_SPEED_VENT_USED, VENTMODES.VARIABLE_SPEED_VENT2_USED
                Header = Language("PP_Curtain_setup_S5") & " (%)"
        End Select

        Return Header
    End Function

    ''' <summary>
    ''' Maps a header back to a relay. Because CurtainIndex is Static and shared across calls, the
    ''' curtain case only matches the title numbered with the current index. That index is passed to
    ''' Utilities.increase and the result is cast to Relays. A title that matches no case reaches
    ''' End Function and returns the default Relays value.
    ''' </summary>
    Private Function GetDeviceFromString(ByVal DeviceTitle As String) As Relays
        Static CurtainIndex As Integer = 1
        Select Case CStr(DeviceTitle)
            Case Language("PP_Curtain") & " " & CurtainIndex.ToString & " (%)"
                Return CType(Utilities.increase(CurtainIndex), Relays)
            Case Language("RelayCode_TUNNEL") & " (%)"
                Return Relays.TUNNEL_OP
            Case Language("Temp_Def_ATTIC") & " (%)"
                Return Relays.ATTIC_OP
            Case Language("Vent") & " (%)"
                Return Relays.INLET_OP
        End Select
    End Function
End Class

Public Class StirFanLevels
    Inherits Ralsator.StirFanLevels
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Runs the base initialisation first, then rebuilds the variable-speed fan lists, so entries
    ''' found by the base call are discarded before the restricted search.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Me.m_ListboolExistVarSpeedFan.Clear()
        Me.m_listEnumVarSpeed.Clear()
        ' Only the analog outputs from VARIABLE_STIR_FAN_1 to VARIABLE_STIR_FAN_4 are searched for variable-speed fans.
        Me.GetExistVarSpeedFans(Ralsator.modConsts.Analog_Outputs.VARIABLE_STIR_FAN_1, Ralsator.modConsts.Analog_Outputs.VARIABLE_STIR_FAN_4)
        ' Images start after the variable-speed columns. For example, two variable-speed fans put
        ' the first image in column 3.
        Me.m_intImagesStartColumn = Me.m_listEnumVarSpeed.Count + 1
        Me.m_intCopyDataStartIndex = 9
    End Sub

    ''' <summary>
    ''' Appends each stir fan relay from STIRFAN1 to STIRFAN15 that exists on the controller, in
    ''' enum order.
    ''' </summary>
    Protected Overrides Sub GetActualDevices()
        Dim RelayIter As Relays
        For RelayIter = Relays.STIRFAN1 To Relays.STIRFAN15
            If (RelayExist(RelayIter)) Then Me.m_listEnumStirFans.Add(RelayIter)
        Next
    End Sub
    ''' <summary>
    ''' For each existing stir fan, takes its mode from the packed LevelStirFanTotalMode, using the
    ''' fan's offset from STIRFAN1. The mode and device ID are written at consecutive table slots.
    ''' For example, if STIRFAN2 and STIRFAN5 exist, offsets 1 and 4 fill slots 0 and 1. When
    ''' GetFanMode is False nothing is written.
    ''' </summary>
    Protected Overrides Sub SetLevelDevicesData(ByRef LevelCompleteInfo As Object, Optional ByVal GetFanMode As Boolean = True)
        Dim RelayDeviceIndex As Integer
        Dim TableDeviceIndex As Integer = 0

        For RelayDeviceIndex = 0 To Me.m_listEnumStirFans.Count - 1       'Runs here according to the number of existing stirfans devices on the controller
            If (GetFanMode) Then
                Dim fanmode As StirFanLevels.StirFanWorkingMode = Me.GetDeviceFanMode(LevelCompleteInfo.LevelStirFanTotalMode, Me.m_listEnumStirFans(RelayDeviceIndex) - Relays.STIRFAN1)
                LevelCompleteInfo.DeviceFanModes(TableDeviceIndex) = fanmode                'Extract device fan mode from the total mode param according to the device offset
                LevelCompleteInfo.DeviceID(TableDeviceIndex) = Me.m_listEnumStirFans(RelayDeviceIndex)
                TableDeviceIndex = TableDeviceIndex + 1
            End If
        Next
    End Sub
End Class

Public Class EmergencySetting_PCI
    Inherits Controller_403_Tables.EmergencySetting_PCI

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Sets headers, centring and a one-decimal format for column 2, locks columns 0 and 1, then
    ''' decides per row which of columns 2–4 can be edited based on that row's relay in the layout.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        'Note that the table is readonly as a whole. But the data grid is displayed as readonly only on demand,
        ' allowing the rather complex display and selection structure here.
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_R_Layout0")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_R_Layout1")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_P_Venets_Levels2")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("PP_Install_Setup_His_Res12")
        dg_display.TheDataGrid.Columns(4).HeaderText = Language("PP_Backup_Caption2")

        Dim ColumnIndex As Integer
        For ColumnIndex = 0 To Me.m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(ColumnIndex) = DataGridViewContentAlignment.MiddleCenter
        Next
        dg_display.ColumnFormat(2) = "{0:0.0}"
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True
        Dim RowIndex As Integer
        Dim StartIndex As Integer
        Dim EndIndex As Integer
        Dim RelayArrIndex As Integer
        Dim RelayType As Object

        RowIndex = 0
        ' Each card slot spans five layout positions. Slot 2, for example, gives StartIndex 6 and
        ' EndIndex 15, which covers ten rows.
        StartIndex = (Me.m_intArrayEmergencyCardSlotLocation(0) * 5) - 4
        EndIndex = StartIndex + 9
        SetIndexesForRelays(StartIndex, EndIndex)
        Try
            For RelayArrIndex = StartIndex To EndIndex
                RelayType = Me._RelaysLayout(RelayArrIndex)
                ' An empty layout position (0) locks and greys all three editable columns.
                If RelayType = 0 Then
                    dg_display.TheDataGrid.Rows(RowIndex).Cells(2).ReadOnly = True
                    dg_display.TheDataGrid.Rows(RowIndex).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(RowIndex).Cells(4).ReadOnly = True
                    dg_display.TheDataGrid.Rows(RowIndex).Cells(2).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(RowIndex).Cells(3).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(RowIndex).Cells(4).Style.BackColor = Color.LightGray

                ElseIf (RelayType >= Relays.HEAT1) AndAlso (RelayType <= Relays.RADIANT16IGNITION) Then
                    dg_display.TheDataGrid.Rows(RowIndex).Cells(4).ReadOnly = True
                    dg_display.TheDataGrid.Rows(RowIndex).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(RowIndex).Cells(3).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(RowIndex).Cells(4).Style.BackColor = Color.LightGray
                ElseIf (RelayType >= Relays.TUN_FAN1) AndAlso (RelayType <= Relays.STIRFAN15) Then
                    ' Fan relays keep all three columns editable, and column 4 becomes a combo box
                    ' whose list comes from PP_Backup3 and PP_Backup4.
                    dg_display.CellPresentation(RowIndex, 4) = New DataGridViewComboBoxCell
                    dg_display.ComboCellList(RowIndex, 4) = Language("PP_Backup3")
                    dg_display.ComboCellList(RowIndex, 4) = Language("PP_Backup4")

                ElseIf (RelayType >= Relays.COOL1) AndAlso (RelayType <= Relays.FOGGER4) Then
                    dg_display.TheDataGrid.Rows(RowIndex).Cells(4).ReadOnly = True
                    dg_display.TheDataGrid.Rows(RowIndex).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(RowIndex).Cells(3).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(RowIndex).Cells(4).Style.BackColor = Color.LightGray
                ElseIf (RelayType >= Relays.CURT1_Op) AndAlso (RelayType <= Relays.AS_RELAY_80) Then
                    ' Curtain and later relays get a combo box in column 4 listing PP_Backup1 and
                    ' PP_Backup2, with columns 2 and 3 locked, so only column 4 stays editable.
                    dg_display.CellPresentation(RowIndex, 4) = New DataGridViewComboBoxCell
                    dg_display.ComboCellList(RowIndex, 4) = Language("PP_Backup1")
                    dg_display.ComboCellList(RowIndex, 4) = Language("PP_Backup2")

                    dg_display.TheDataGrid.Rows(RowIndex).Cells(2).ReadOnly = True
                    dg_display.TheDataGrid.Rows(RowIndex).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(RowIndex).Cells(2).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(RowIndex).Cells(3).Style.BackColor = Color.LightGray
                End If
                ' Advances for every relay, whatever its type, so grid row i always shows layout
                ' position StartIndex + i.
                RowIndex = RowIndex + 1
            Next        'The loop is used just for display reasons, so it does not have to be canceled with exception
        Catch ex As Exception
            Throw
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Relies on enum order: any positive relay up to FOGGER4 counts as climate.
    ''' </summary>
    Private Function IsClimateRelay(ByVal relay As Relays) As Boolean
        If (relay > 0) And (relay <= Relays.FOGGER4) Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function IsHeateRelay(ByVal relay As Relays) As Boolean
        ' True for any positive relay up to RADIANT16IGNITION in enum order.
        If (relay > 0) And (relay <= Relays.RADIANT16IGNITION) Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function IsVentRelay(ByVal relay As Relays) As Boolean
        ' True only for relays strictly between RADIANT16IGNITION and COOL1 in enum order.
        If (relay > Relays.RADIANT16IGNITION) And (relay < Relays.COOL1) Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
