' Defines two controller-data grid tables. The stir-fan table reads six level records, each
' holding 15 fan-mode bytes and 4 variable-speed bytes. It finds which stir fans and
' variable-speed fans are installed, maps each to a grid column and a slot in the record, and
' paints mode icons and speed values into those columns. InitializeTable must run before display
' so the column and slot lists exist, and CopyData fills the level list that PrepareGridForDisplay
' reads row by row. The zone-inlet table reads one position, target and steps record per inlet and
' shows it read-only. Two empty subclasses reuse the stir-fan table unchanged.
Option Explicit On
Imports Ralsator.modConsts
Imports DalnoMex.cLanguageResourceChanging
Imports DalnoMex
Imports SolnoLio
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Enum

Public Class HK_StirFanBase
    Inherits cPlatinumProTable

    ''' <summary>
    ''' One icon per fan mode, loaded from the skin folder when the table is created. The
    ''' constructor copies them into FanModeImages in this order, so mode values 0 to 3 select Vent1
    ''' to Vent4.
    ''' </summary>
    Private FanModeIcons() As System.Drawing.Icon = New System.Drawing.Icon() { _
        New System.Drawing.Icon(DalnoMex.modConsts.SkinFolder & "\CommonIcons\Vent1.ico"), _
        New System.Drawing.Icon(DalnoMex.modConsts.SkinFolder & "\CommonIcons\Vent2.ico"), _
        New System.Drawing.Icon(DalnoMex.modConsts.SkinFolder & "\CommonIcons\Vent3.ico"), _
        New System.Drawing.Icon(DalnoMex.modConsts.SkinFolder & "\CommonIcons\Vent4.ico")}

    Private FanModeImages As New Windows.Forms.ImageList
    ''' <summary>
    ''' One record per level, filled in order by CopyData; PrepareGridForDisplay reads entry RowIdx
    ''' for grid row RowIdx.
    ''' </summary>
    Private m_objListAllLevelsData As New List(Of RecordData_Struct)
    ''' <summary>
    ''' Holds the record being read or painted. It is typed as Object, so its array members are
    ''' reached late-bound.
    ''' </summary>
    Private m_structLevelCompleteInfo As Object

    ''' <summary>
    ''' ReDim takes an upper bound, so New(14, 3) gives 15 fan-mode bytes and 4 variable-speed
    ''' bytes, 19 bytes per level.
    ''' </summary>
    Private Structure RecordData_Struct
        Dim FanModes() As Byte
        Dim VariableStirFan() As Byte

        Sub New(TotalFans As Integer, TotalVarSpeedFans As Integer)
            ReDim FanModes(TotalFans)
            ReDim VariableStirFan(TotalVarSpeedFans)
        End Sub
    End Structure

    Private Enum StirFanWorkingMode
        None
        Cycle
        CycleOn
        CycleOff
    End Enum


    ''' <summary>
    ''' Used only as an offset for the names of the columns added in
    ''' AddImageAndCalculatedDataCellsToGrid.
    ''' </summary>
    Const TOTAL_VAR_STIR As Byte = 4
    Const TOTAL_STIR_FANS As Byte = 15
    Const TOTAL_ROWS As Integer = 6
    ''' <summary>
    ''' Cleared at the end of the first PrepareGridForDisplay, so grid columns are added and headers
    ''' set only once.
    ''' </summary>
    Private m_boolFirstLoad As Boolean = True

    ''' <summary>
    ''' These lists run in parallel, with one entry per installed fan in relay order: the device
    ''' index, the grid column, and the slot in the level record's array.
    ''' </summary>
    Protected m_listEnumExistStirFans As New List(Of Object)
    Protected m_listEnumExistVarSpeed As New List(Of Analog_Outputs)
    Protected m_ListIntExistVarSpeedFanColumnsIdx As New List(Of Byte) ' We need the index of the relevant column according to fan number. column index is calculated according to NofStirFan
    Protected m_ListIntExistFanColumnsIdx As New List(Of Byte)
    Protected m_intSpeedVarStartColumn As Integer ' Where in the grid does the speed variety fan data starts? 
    Protected m_listIntExistStirFanIndexInLevelArray As New List(Of Byte)
    Protected m_listIntExistVarFanIndexInLevelArray As New List(Of Byte)
    Protected m_intStirFanList As New List(Of Object)
    Protected m_intVarFanList As New List(Of Object)

    Protected m_intNofInstalledStirFan As Integer
    Protected m_intNofInstalledVarFan As Integer

    Public Sub New()
        m_intTableCommandID = &HA2S

        ' We don't need the columns header; Instead, we'll use the first row as header.
        _ShowColumnsHeader = True

        ' Fills the image list from the four icons; PutImages indexes it by fan mode.
        For FanModeIndex As Int16 = 0 To 3
            FanModeImages.Images.Add(FanModeIcons(FanModeIndex))
        Next

        m_structLevelCompleteInfo = New RecordData_Struct(14, 3)
        ' The size is measured on a fully dimensioned record so it covers both arrays.
        m_intRecordSize = DalnoMex.Utilities.sizeof(m_structLevelCompleteInfo)
        m_structLevelCompleteInfo = Nothing ' != "Nothing". "Nothing" releases the memory and it also frees the variable. we only release the memory.

        m_boolRefreshTable = True
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The devices groups manager comes with the preferences.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' ::HARD CODED:: Assuming all Stir fans are adjascent
        For i As Byte = 0 To m_objDevicesGroupsManager.GroupDevicesIDs("VarStirFan", TypeOfIO.OUTPUT, True).Count - 1
            m_intVarFanList.Add(m_objDevicesGroupsManager.GroupDevicesIDs("VarStirFan", TypeOfIO.OUTPUT, True).Item(i))
        Next
        ' Order matters: GetExistVarSpeedFans places its columns right after the last stir-fan
        ' column found here.
        GetActualDevices()
        GetExistVarSpeedFans()
    End Sub
    Protected Overridable Sub GetActualDevices()
        Dim Index As Int32, ExistIdx As Int32
        Dim ExistFanColIndex As Byte = 1 ' This index is actually the column we need to fill on the grid

        'Set FanList() to the correct "StirringFan" device IDs on the system
        For Item As Int16 = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("StirFan", TypeOfIO.OUTPUT)
            ' Builds the ordered list of stir-fan device numbers. RelayIndex below finds each
            ' installed fan's position in it, and that position is the fan's slot in FanModes.
            m_intStirFanList.Add(m_objDevicesGroupsManager.DeviceNumber(Item))
        Next

        For Index = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("StirFan", TypeOfIO.OUTPUT)
            ' Only fans present in the relay layout get a column. For example, if fans 1, 3 and 4
            ' exist, they take grid columns 1, 2 and 3, and column 0 stays free for the level
            ' labels.
            If Utilities.RelayExist(_RelaysLayout, Index) Then
                ' 1) Create a new array of existing stirFan devices
                ' This list stores the index of existing StirFan on list FanList.
                ExistIdx = Utilities.RelayIndex(m_intStirFanList.ToArray, Index)
                m_listIntExistStirFanIndexInLevelArray.Add(ExistIdx)
                m_listEnumExistStirFans.Add(Index)
                m_ListIntExistFanColumnsIdx.Add(ExistFanColIndex)
                ExistFanColIndex += 1 ' Addressing the next column..
            End If
        Next

        m_intNofInstalledStirFan = m_listIntExistStirFanIndexInLevelArray.Count
    End Sub

    Private Sub GetExistVarSpeedFans()
        Dim Index As Int16, ExistIdx As Int16
        ' Starts one column past the last stir-fan column, so with stir columns 1 to 3, two
        ' variable-speed fans take columns 4 and 5. At least one installed stir fan is needed to
        ' read that last column.
        Dim ExistColIndx As Byte = m_ListIntExistFanColumnsIdx(m_ListIntExistFanColumnsIdx.Count - 1) + 1

        For i As Byte = 0 To m_objDevicesGroupsManager.GroupDevicesIDs("VarStirFan", TypeOfIO.OUTPUT, True).Count - 1
            If m_objDevicesGroupsManager.GroupDevicesIDs("VarStirFan", TypeOfIO.OUTPUT, True).Contains(m_objDevicesGroupsManager.GroupDevicesIDs("VarStirFan", TypeOfIO.OUTPUT, True).Item(i)) Then
                Dim intVarFanID As Integer = m_objDevicesGroupsManager.GroupDevicesIDs("VarStirFan", TypeOfIO.OUTPUT, True).Item(i)
                ' The slot is the fan's position in m_intVarFanList, which indexes
                ' VariableStirFan.
                ExistIdx = Utilities.RelayIndex(m_intVarFanList.ToArray, intVarFanID)
                m_listIntExistVarFanIndexInLevelArray.Add(ExistIdx)
                m_listEnumExistVarSpeed.Add(intVarFanID)
                m_ListIntExistVarSpeedFanColumnsIdx.Add(ExistColIndx)
                ExistColIndx += 1 ' Addressing the next column..
            End If
        Next
        m_intNofInstalledVarFan = m_listIntExistVarFanIndexInLevelArray.Count
    End Sub
    ''' <summary>
    ''' Reads or writes the six level records through conv_buf one byte at a time: 15 fan-mode bytes
    ''' and then 4 variable-speed bytes per level, level after level. Any failure is logged with the
    ''' controller and table IDs and rethrown.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim Index As Int32, ConvSize As Int32 = 1

        Try
            m_objListAllLevelsData.Clear()
            For Index = 0 To 5
                ' A fresh record per level, so each list entry holds its own arrays.
                m_structLevelCompleteInfo = New RecordData_Struct(14, 3) ' Clearing the structure

                For i = 0 To 14
                    Utilities.ElementConverterA(conv_buf, m_structLevelCompleteInfo.FanModes(i), data_direction, ConvSize)
                Next

                ' 2) Populate variable speed stir fan structure.
                For i = 0 To 3
                    Utilities.ElementConverterA(conv_buf, m_structLevelCompleteInfo.VariableStirFan(i), data_direction, ConvSize)
                Next

                m_objListAllLevelsData.Add(m_structLevelCompleteInfo)
            Next
        Catch ex As Exception
            Utilities.WriteErrorToFile("HK_StirFan", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString, 0)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' On the first call, creates one column per installed fan and sets the headers. On every call,
    ''' it repaints all rows from the level list.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim FanColumnsIdx As Integer = 1
        'Set Grid columns headers
        If m_boolFirstLoad Then
            ' The column helper adds NumberOfColumnToAdd plus one columns, so the minus one yields
            ' exactly one column per installed fan. For example, 3 stir fans and 2 variable-speed
            ' fans give 4, which adds 5 columns.
            Dim ColumnsCount As Integer = m_intNofInstalledStirFan + m_intNofInstalledVarFan - 1
            AddImageAndCalculatedDataCellsToGrid(dg_display, ColumnsCount)
            dg_display.TheDataGrid.Columns(0).Frozen = True
            dg_display.TheDataGrid.Columns(0).HeaderText = ""
            dg_display.ColumnAlignment(0) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        End If

        ' Adding all stirFan modes and applying mask. The masking and sorting are visual and does not affect the row index which is needed for finding information
        ' We add traffic light for valid stir fan only, according to masks
        For RowIdx = 0 To m_intTableTotalRows - 1
            ' Row RowIdx shows level record RowIdx, as filled by CopyData.
            m_structLevelCompleteInfo = m_objListAllLevelsData(RowIdx)

            For StirIdx = 0 To m_intNofInstalledStirFan - 1
                FanColumnsIdx = m_ListIntExistFanColumnsIdx(StirIdx)
                ' Chaging the Grid header (The first time its called)
                If RowIdx = 0 And m_boolFirstLoad Then
                    ' The header is the trailing number of the relay's language string, extracted
                    ' by GetDeviceNumber.
                    dg_display.TheDataGrid.Columns(FanColumnsIdx).HeaderText = GetDeviceNumber(GetRelayLanguageString(m_listEnumExistStirFans(StirIdx)))
                    dg_display.ColumnAlignment(FanColumnsIdx) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
                End If
                ' Painting the data on the Grid.
                dg_display.TheDataGrid.Rows(RowIdx).Cells(FanColumnsIdx) = PutImages(CType(m_structLevelCompleteInfo, RecordData_Struct).FanModes(m_listIntExistStirFanIndexInLevelArray.Item(StirIdx)))
            Next

            'Stir fan Variable speed preparation
            For VarStirIdx = 0 To m_intNofInstalledVarFan - 1
                FanColumnsIdx = m_ListIntExistVarSpeedFanColumnsIdx(VarStirIdx)
                If RowIdx = 0 And m_boolFirstLoad Then
                    ' The entry is the fan's device ID; DeviceNumber is one-based, so the group's
                    ' first fan shows as "V1".
                    dg_display.TheDataGrid.Columns(FanColumnsIdx).HeaderText = "V" & m_objDevicesGroupsManager.DeviceNumber(m_listEnumExistVarSpeed(VarStirIdx))
                    ' Speed bytes are displayed as whole numbers.
                    dg_display.ColumnFormat(FanColumnsIdx) = "{0:0}"
                    dg_display.ColumnAlignment(FanColumnsIdx) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
                End If
                ' Painting the data on the Grid.
                dg_display.TheDataGrid.Rows(RowIdx).Cells(FanColumnsIdx).Value = m_structLevelCompleteInfo.VariableStirFan(m_listIntExistVarFanIndexInLevelArray(VarStirIdx))
            Next 'stirFanIdx
        Next 'rowIdx

        m_boolRePaint = True
        ' After this, later calls skip column creation and only refresh cell contents.
        m_boolFirstLoad = False
        Return True
    End Function

    ''' <summary>
    ''' Fills only column 0 with row labels: the translated level word on the first row and A to E
    ''' on the rest. Fan cells are painted by PrepareGridForDisplay, and any exception here is
    ''' caught and dropped.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        ' Six labels, one for each of the TOTAL_ROWS rows.
        Dim RowsHeader As New List(Of String)(New String(5) {CStr(Language("PP_Level")),
                                     "-A-", "-B-", "-C-", "-D-", "-E-"
                                    })

        Try
            With dg_table
                For rowIndex As Int32 = 0 To m_intTableTotalRows - 1
                    .AddData(RowsHeader(rowIndex), rowIndex, 0)
                Next
            End With
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Starts with one column for the row labels; AddImageAndCalculatedDataCellsToGrid raises the
    ''' count as fan columns are added.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = TOTAL_ROWS
        m_intTableTotalColumns = 1
    End Sub
    ''' <summary>
    ''' The searched value is placed in the shared Utilities.SearchedValue just before
    ''' FindItemInArray runs over _RelaysLayout. The result is True when any element matches.
    ''' </summary>
    Protected Function RelayExist(ByVal relay As UInt32) As Boolean
        Utilities.SearchedValue = relay

        If Array.FindIndex(Of Object)(_RelaysLayout, AddressOf Utilities.FindItemInArray) >= 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Protected Sub AddImageAndCalculatedDataCellsToGrid(ByRef dg_display As datagridDisplay, ByVal NumberOfColumnToAdd As Integer)

        Try
            ' The loop bounds are inclusive, so NumberOfColumnToAdd + 1 columns are added. Each
            ' column is named with its index plus TOTAL_VAR_STIR and titled with its index until
            ' PrepareGridForDisplay sets the real header. Errors show a message box instead of
            ' propagating.
            For ColumnIndex = 0 To NumberOfColumnToAdd
                dg_display.TheDataGrid.Columns.Add(ColumnIndex + TOTAL_VAR_STIR, ColumnIndex)
                m_intTableTotalColumns = m_intTableTotalColumns + 1
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "VentilationLevels::CreateNewGrid")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the numeric tail of a device name: the text after the last space, otherwise the last
    ''' two characters, otherwise the last one, or an empty string if none is numeric. For example,
    ''' "Stir Fan 12" and "Fan12" both give "12", and "FanA3" gives "3".
    ''' </summary>
    Protected Function GetDeviceNumber(DeviceName As String) As String
        Dim Index As Int32 = DeviceName.LastIndexOf(" ")

        If Index > -1 Then
            GetDeviceNumber = DeviceName.Substring(Index + 1)
        Else
            GetDeviceNumber = DeviceName.Substring(DeviceName.Length - 2)
            If Not IsNumeric(GetDeviceNumber) Then
                GetDeviceNumber = DeviceName.Substring(DeviceName.Length - 1)
            End If
        End If

        If Not IsNumeric(GetDeviceNumber) Then GetDeviceNumber = ""
    End Function

    ''' <summary>
    ''' Builds a new image cell holding the icon for the mode; the mode indexes the four images, so
    ''' only values 0 to 3 have an icon.
    ''' </summary>
    Protected Function PutImages(ByVal FanMode As Byte) As Windows.Forms.DataGridViewImageCell
        Dim Images As Windows.Forms.ImageList = New Windows.Forms.ImageList()
        Dim x As Windows.Forms.DataGridViewImageCell = New Windows.Forms.DataGridViewImageCell()

        x.Value = FanModeImages.Images(FanMode)

        Return x
    End Function
End Class

''' <summary>
''' Uses the base stir-fan table as it is.
''' </summary>
Public Class StirFanBroiler
    Inherits HK_StirFanBase

    Public Sub New()
    End Sub
End Class


''' <summary>
''' Uses the base stir-fan table as it is.
''' </summary>
Public Class StirFanLayers
    Inherits HK_StirFanBase

    Public Sub New()
    End Sub
End Class

''' <summary>
''' Read-only table with one row per device in the ZoneInletOpen group, showing target, position and
''' steps.
''' </summary>
Public Class HK_ZoneInletPosition
    Inherits cPlatinumProTable

    Private m_listStructHKZone As List(Of structZoneDef)
    Private m_structZoneDef As structZoneDef

    Private Structure structZoneDef
        Dim Position As Single
        Dim Target As Byte
        Dim Steps As Byte
    End Structure

    Public Sub New(ByVal MemoryVersion As Memory_Version)
        ' Controllers from Memory_Version.v6_50 onward use a different table command ID.
        If MemoryVersion >= Memory_Version.v6_50 Then
            m_intTableCommandID = &H12FS
        Else
            m_intTableCommandID = &HBCS
        End If

        m_listStructHKZone = New List(Of structZoneDef)
        m_structZoneDef = New structZoneDef
        ' The record size comes from one Single and two Bytes.
        m_intRecordSize = Utilities.sizeof(m_structZoneDef)

    End Sub

    ''' <summary>
    ''' For each inlet, reads or writes Position, Target and Steps through conv_buf in that order.
    ''' The inlet count is the ZoneInletOpen group size, the same count SetRowsAndColsNum uses for
    ''' rows.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim ConvSize As Int32 = 1
        m_listStructHKZone.Clear()

        For Index As Int32 = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("ZoneInletOpen", TypeOfIO.OUTPUT) - 1
            m_structZoneDef = New structZoneDef

            Utilities.ElementConverterA(conv_buf, m_structZoneDef.Position, data_direction, ConvSize)
            Utilities.ElementConverterA(conv_buf, m_structZoneDef.Target, data_direction, ConvSize)
            Utilities.ElementConverterA(conv_buf, m_structZoneDef.Steps, data_direction, ConvSize)
            m_listStructHKZone.Add(m_structZoneDef)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4

        ' The row count matches the number of records CopyData reads, so
        ' ConvertDataFromStructureToDataTable can index m_listStructHKZone by row.
        m_intTableTotalRows = m_objDevicesGroupsManager.MaxDevicesInGroup("ZoneInletOpen", TypeOfIO.OUTPUT)
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' Column 0 holds the row labels, and columns 1 to 3 hold target, position and steps.
        dg_display.ColumnAlignment(1) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter

        ' It is read only
        dg_display.TheDataGrid.ReadOnly = True

        ' We don't want to have a title on the row headers
        dg_display.TheDataGrid.Columns(0).HeaderText = ""

        dg_display.TheDataGrid.Columns(1).HeaderText = Language("Target") & " %"
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("Position") & " %"
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("Steps")

        Return True
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' A one-based inlet number that stays equal to ItemIdx + 1 for the connection check.
        Dim ExistIdx As Int16 = 1

        For ItemIdx = 0 To m_intTableTotalRows - 1
            m_structZoneDef = m_listStructHKZone(ItemIdx)

            ' The row label is the translated inlet word plus a one-based number, so row 0 shows
            ' inlet 1.
            dg_table(ItemIdx, 0) = Language("Temp_Def_Inlet") & " " & (ItemIdx + 1).ToString
            dg_table(ItemIdx, 1) = m_structZoneDef.Target
            If m_objDevicesGroupsManager.IsDeviceConnected("ZoneInletOpen", ExistIdx, TypeOfIO.OUTPUT) Then
                ' The position is rounded to a whole number, so 37.6 shows as 38. Unconnected
                ' inlets show dashes instead.
                dg_table(ItemIdx, 2) = String.Format("{0:0}", m_structZoneDef.Position)
            Else
                dg_table(ItemIdx, 2) = "---"
            End If
            dg_table(ItemIdx, 3) = m_structZoneDef.Steps
            ExistIdx = ExistIdx + 1
        Next
    End Sub
End Class
