Imports DalnoMex
Imports SolnoLio
Imports Controller_406_Tables.modConsts


Partial Public Class HK_StirFan
    Inherits cPlatinumTable

    Private Enum StirFanWorkingMode
        None = 0
        Cycle = 1
        CycleOn = 2
        CycleOff = 3
    End Enum

    ''' <summary>
    ''' Icon order gives the image index. A fan mode byte picks its icon by that index, so modes
    ''' must be 0 to 3. A missing icon file makes construction fail.
    ''' </summary>
    Private FanModeIcons() As Icon = {New Icon(DalnoMex.modConsts.SkinFolder + "\CommonIcons\Vent1.ico"),
                                         New Icon(DalnoMex.modConsts.SkinFolder + "\CommonIcons\Vent2.ico"),
                                         New Icon(DalnoMex.modConsts.SkinFolder + "\CommonIcons\Vent3.ico"),
                                         New Icon(DalnoMex.modConsts.SkinFolder + "\CommonIcons\Vent4.ico")}
    Private FanModeImages As New ImageList
    'used to hold information while downloading the file from the card
    Private m_objListAllLevelsData As New List(Of RecordData_Struct)
    ''' <summary>
    ''' This holds a boxed RecordData_Struct. Its arrays are references, so element writes through
    ''' it reach the same arrays that get added to the list.
    ''' </summary>
    Private m_structLevelCompleteInfo As Object
    Private Structure RecordData_Struct
        ''' <summary>
        ''' This holds 15 mode bytes and 4 speed bytes per level, sized by TOTAL_STIR_FANS and
        ''' TOTAL_VAR_STIR.
        ''' </summary>
        Dim FanModes() As Byte             'off/on/cycle      14
        Dim VariableStirFan() As Byte      'values of variable fans            3
        Public Sub New(ByVal TotalFans As Integer, ByVal TotalVarSpeedFans As Integer)
            ReDim FanModes(TotalFans)
            ReDim VariableStirFan(TotalVarSpeedFans)
        End Sub
    End Structure
    Private Const TOTAL_VAR_STIR As Byte = 4 'VAR1 To VAR4
    Private Const TOTAL_STIR_FANS As Byte = 15

    Const TOTAL_ROWS As Integer = 6

    'actual fans that exist
    Protected m_listEnumStirFans As New List(Of Relays)
    'list of enum of var speed fans
    Protected m_listEnumVarSpeed As New List(Of Ralsator.modConsts.Analog_Outputs)  ' = new Analog_Outputs(9..12)
    'bool list if we actually have this var speed fan in this controler
    Protected m_ListboolExistVarSpeedFan As New List(Of Boolean)   ' set at true at indexes 9 to 12 for ex.
    'bool list if we actually have this fan in this controler
    Protected m_ListboolExistFans As New List(Of Boolean)   ' set at true at actual fan relays
    'where does the level data start for VarSpeed columns
    Protected m_intSpeedVarStartColumn As Integer

    ''' <summary>
    ''' The sample record exists only to measure the record size and is then released. CopyData
    ''' builds a fresh one for every level.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 162
        _ShowColumnsHeader = True
        For i As Int16 = 0 To 3
            FanModeImages.Images.Add(FanModeIcons(i))
        Next
        m_structLevelCompleteInfo = New RecordData_Struct(TOTAL_STIR_FANS - 1, TOTAL_VAR_STIR - 1)
        m_intRecordSize = Utilities.sizeof(m_structLevelCompleteInfo)
        m_structLevelCompleteInfo = Nothing
    End Sub
    ''' <summary>
    ''' The two device lists must be filled before the first PrepareGridForDisplay, because the
    ''' column count comes from them. GetActualDevices appends without clearing, so run this once
    ''' per instance.
    ''' </summary>
    Public Overloads Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


        GetExistVarSpeedFans()
        GetActualDevices()
    End Sub
    ''' <summary>
    ''' Six levels are read, each as 15 mode bytes then 4 speed bytes. The list is cleared first, so
    ''' a new read replaces every level.
    ''' </summary>
    Public Overloads Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim ind As Integer
        Dim length As Integer = 1

        Try

            m_objListAllLevelsData.Clear()
            ' The 6 here must equal m_intTableTotalRows, because the display reads one list entry
            ' per grid row.
            For RowNum As Integer = 0 To 5
                ' A new record is needed per level. Reusing one would make every list entry share
                ' the same arrays and show the last level.
                m_structLevelCompleteInfo = New RecordData_Struct(TOTAL_STIR_FANS - 1, TOTAL_VAR_STIR - 1)
                For ind = 0 To TOTAL_STIR_FANS - 1
                    Utilities.ElementConverterA(conv_buf, m_structLevelCompleteInfo.FanModes(ind), data_direction, length)
                Next
                For ind = 0 To TOTAL_VAR_STIR - 1
                    Utilities.ElementConverterA(conv_buf, m_structLevelCompleteInfo.VariableStirFan(ind), data_direction, length)
                Next

                m_objListAllLevelsData.Add(m_structLevelCompleteInfo)
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    'Ventilation workig mode (on/off/cycle) has turn to be image representation
    Public Overloads Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim sys_col_ind As Integer = 1
        Dim fan_ind As Integer
        Dim ind_level As Integer
        If m_boolRePaint Then
            'loop through cycles
            For ind_level = 0 To m_intTableTotalRows - 1

                fan_ind = 0
                sys_col_ind = 1
                m_structLevelCompleteInfo = m_objListAllLevelsData(ind_level)
                'this part is created in a different way as it is not similar, the fans displayed are only the installed
                'while the others are normal fan displays.
                'loop through ventilations, is installed
                For ind_index = 0 To m_ListboolExistFans.Count - 1
                    ' ind_index is the fan position 0-14 and selects its mode byte. fan_ind counts
                    ' only installed fans, matching m_listEnumStirFans, which holds installed fans
                    ' only.
                    If m_ListboolExistFans(ind_index) Then
                        'Device number
                        dg_display.TheDataGrid.Columns(sys_col_ind).HeaderText = GetDeviceNumber(GetRelayLanguageString(m_listEnumStirFans.Item(fan_ind)))
                        dg_display.ColumnAlignment(sys_col_ind) = DataGridViewContentAlignment.MiddleCenter
                        ' The whole cell is replaced by an image cell.
                        dg_display.TheDataGrid.Rows(ind_level).Cells(sys_col_ind) = PutImages(CType(m_structLevelCompleteInfo, RecordData_Struct).FanModes(ind_index))
                        fan_ind += 1
                        sys_col_ind += 1
                    End If

                Next

                'now I need to create all columns and enter data
                'start from index 0 as var speed start from there and not 1 like device numbers
                fan_ind = 0
                ' A failure here ends only this level's speed columns. Later levels are still
                ' drawn.
                Try

                    'loop through VarSpeed - only exists vars
                    For ind_index = 0 To m_ListboolExistVarSpeedFan.Count - 1
                        If m_ListboolExistVarSpeedFan(ind_index) Then
                            ' The header number is the output value minus 8. For example, 9 shows
                            ' "- 1" and 12 shows "- 4".
                            dg_display.TheDataGrid.Columns(sys_col_ind).HeaderText = Language("StirFanLevelSpeedFan") & " - " & (m_listEnumVarSpeed.Item(fan_ind) - 9 + 1)
                            dg_display.ColumnFormat(sys_col_ind) = "{0:0}"
                            dg_display.ColumnAlignment(sys_col_ind) = DataGridViewContentAlignment.MiddleCenter
                            dg_display.TheDataGrid.Rows(ind_level).Cells(sys_col_ind).Value = m_structLevelCompleteInfo.VariableStirFan(ind_index)

                            fan_ind += 1
                            sys_col_ind += 1
                        End If
                    Next
                Catch ex As Exception

                End Try
            Next

            dg_display.TheDataGrid.Refresh()

            Return True
        End If

        dg_display.TheDataGrid.ReadOnly = True

        dg_display.TheDataGrid.Visible = False

        ' The add loop is inclusive, so passing count minus one adds exactly one column per fan
        ' and speed output. For example, 3 fans and 2 outputs pass 4 and add 5 columns after
        ' column 0.
        AddImageAndCalculatedDataCellsToGrid(dg_display, m_listEnumStirFans.Count + m_listEnumVarSpeed.Count - 1)

        dg_display.TheDataGrid.Refresh()
        ' Freezing column 0 keeps the level names in view while scrolling across fan columns.
        dg_display.TheDataGrid.Columns(0).Frozen = True
        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter      'cycle

        'puts images

        'loop through cycles
        For ind_level = 0 To m_intTableTotalRows - 1

            fan_ind = 0
            sys_col_ind = 1
            m_structLevelCompleteInfo = m_objListAllLevelsData(ind_level)
            'this part is created in a different way as it is not similar, the fans displayed are only the installed
            'while the others are normal fan displays.
            'loop through ventilations, is installed
            For ind_index = 0 To m_ListboolExistFans.Count - 1
                If m_ListboolExistFans(ind_index) Then
                    'Device number
                    dg_display.TheDataGrid.Columns(sys_col_ind).HeaderText = GetDeviceNumber(GetRelayLanguageString(m_listEnumStirFans.Item(fan_ind)))
                    dg_display.ColumnAlignment(sys_col_ind) = DataGridViewContentAlignment.MiddleCenter
                    dg_display.TheDataGrid.Rows(ind_level).Cells(sys_col_ind) = PutImages(CType(m_structLevelCompleteInfo, RecordData_Struct).FanModes(ind_index))
                    fan_ind += 1
                    sys_col_ind += 1
                End If
            Next

            'now I need to create all columns and enter data
            'start from index 0 as var speed start from there and not 1 like device numbers
            fan_ind = 0
            Try

                'loop through VarSpeed - only exists vars
                For ind_index = 0 To m_ListboolExistVarSpeedFan.Count - 1
                    If m_ListboolExistVarSpeedFan(ind_index) Then
                        dg_display.TheDataGrid.Columns(sys_col_ind).HeaderText = Language("StirFanLevelSpeedFan") & " - " & (m_listEnumVarSpeed.Item(fan_ind) - 9 + 1)
                        dg_display.ColumnFormat(sys_col_ind) = "{0:0}"
                        dg_display.ColumnAlignment(sys_col_ind) = DataGridViewContentAlignment.MiddleCenter
                        dg_display.TheDataGrid.Rows(ind_level).Cells(sys_col_ind).Value = m_structLevelCompleteInfo.VariableStirFan(ind_index)

                        fan_ind += 1
                        sys_col_ind += 1
                    End If
                Next
            Catch ex As Exception

            End Try
        Next

        m_boolRePaint = True
        Return True
    End Function
    Public Overloads Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        ' There are six labels, one per level row. A seventh row would fail and be silently
        ' skipped.
        Dim sCyclaes As New List(Of String)(New String() {Language("PP_Level"), "-A-", "-B-", "-C-", "-D-", "-E-"})


        Try
            For ind = 0 To m_intTableTotalRows - 1
                dg_table.AddData(sCyclaes(ind), ind, 0)
            Next
        Catch ex As Exception

        End Try

    End Sub
    Public Overloads Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = TOTAL_ROWS
        ' The single column is for level names. AddImageAndCalculatedDataCellsToGrid raises the
        ' count by one per added column.
        m_intTableTotalColumns = 1

    End Sub

    'creates a list of real devices that exists
    Private Sub GetActualDevices()
        'loop through enum
        For ind_enum As Relays = Relays.STIRFAN1 To Relays.STIRFAN15
            'check if it exist
            If RelayExist(ind_enum) Then
                'if true I add the relay to the list
                m_listEnumStirFans.Add(ind_enum)
                m_ListboolExistFans.Add(True)
            Else
                m_ListboolExistFans.Add(False)
            End If
        Next

    End Sub
    'creates the list of the variable speed stir fans that exist
    Private Sub GetExistVarSpeedFans()
        For ind_enum As Ralsator.modConsts.Analog_Outputs = Ralsator.modConsts.Analog_Outputs.VARIABLE_STIR_FAN_1 To Ralsator.modConsts.Analog_Outputs.VARIABLE_STIR_FAN_4
            Utilities.SearchedValue = ind_enum
            Dim blnExist As Boolean = Array.Exists(m_arrayAnalogOutputs, AddressOf Utilities.FindItemInArray)
            If blnExist Then m_listEnumVarSpeed.Add(ind_enum)
            m_ListboolExistVarSpeedFan.Add(blnExist)
        Next
    End Sub
    Private Function RelayExist(ByVal relay As Relays) As Boolean
        ' The search predicate reads the shared SearchedValue, so setting it and searching must
        ' stay together.
        Utilities.SearchedValue = relay
        Return (Array.FindIndex(_RelaysLayout, AddressOf Utilities.FindItemInArray) >= 0)
    End Function

    ''' <summary>
    ''' Errors are shown, not thrown. Columns added before the error stay, and
    ''' m_intTableTotalColumns counts them.
    ''' </summary>
    Protected Sub AddImageAndCalculatedDataCellsToGrid(ByRef dg_display As datagridDisplay, ByVal NumberOfColumnToAdd As Integer)
        Dim col_ind As Integer
        With dg_display.TheDataGrid
            Try
                For col_ind = 0 To NumberOfColumnToAdd
                    .Columns.Add((col_ind + 4), col_ind)
                    m_intTableTotalColumns = m_intTableTotalColumns + 1
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message, "VentilationLevels::CreateNewGrid")
            End Try

        End With

    End Sub


    ''' <summary>
    ''' "Fan 12" gives "12", "FAN12" gives "12", and "FAN5" gives "5" after "N5" fails. Non-numeric
    ''' endings give "". Without a space, a one-character name makes Substring throw.
    ''' </summary>
    Protected Function GetDeviceNumber(ByVal DeviceName As String) As String
        Dim DeviceNumber As String

        Dim Seperator As Integer = DeviceName.LastIndexOf(" ")

        If Seperator > -1 Then
            DeviceNumber = DeviceName.Substring(Seperator + 1)
        Else
            DeviceNumber = DeviceName.Substring(DeviceName.Length - 2)

            If Not IsNumeric(DeviceNumber) Then
                DeviceNumber = DeviceName.Substring(DeviceName.Length - 1)
            End If
        End If

        If Not IsNumeric(DeviceNumber) Then DeviceNumber = ""
        Return DeviceNumber
    End Function

    Protected Function PutImages(ByVal FanMode As Byte) As DataGridViewImageCell
        Dim il As New ImageList
        Dim ivc As New DataGridViewImageCell

        'put images on the grid
        ivc.Value = FanModeImages.Images(FanMode)
        Return ivc

    End Function
End Class
