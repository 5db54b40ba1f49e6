' Edits a 15-row temperature curve table whose rows carry a Day value, a target, heating, tunnel,
' alarm and optional floor-heat temperatures. It moves that table between a byte buffer, typed
' record lists, a display grid and a chart. Received data goes through CopyData into one of two
' record lists chosen by Table_Version, and ConvertDataFromStructureToDataTable fills the grid
' from it. ValueValidation then checks each edited cell against help_array, and UpdateStruct
' rebuilds the list from the grid before CopyData writes it out again. Index 0 of each list is
' never shown, because grid row i maps to list index i + 1. The column set depends on
' Table_Version, VentMode, the platinum type and the connected FloorHeat output count, which the
' sizing, header, fill and rebuild methods each recompute, so they must keep agreeing.
Imports DalnoMex

Public Class TemperatureCurve
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Temperature limits in stored units; ValueValidation passes each through TempToView before
    ''' comparing, so the limits follow the display unit. MIN_TEMP_NEW (-20) is the floor for the
    ''' target and lower-side columns in the version 1–2 old-vent rules, and in later versions
    ''' wherever MemoryVersion is 17 or more; otherwise MIN_TEMP (0.5) applies. Floor-heat columns
    ''' always use MIN_TEMP.
    ''' </summary>
    Private Const MIN_TEMP As Single = 0.5
    Private Const MAX_TEMP As Single = 50
    Private Const MIN_TEMP_NEW As Single = -20

    ''' <summary>
    ''' Grid column positions, whose content shifts with VentMode. In new-vent mode only DAY_COL and
    ''' TARGET_COL keep their named content, while HEAT_COL, TUNNEL_COL and LOW_ALARM_COL hold
    ''' Lo_Alarm, Hi_Alarm and Tun_Hi_Alarm. Floor-heat columns have no constant: they sit at
    ''' HI_ALARM_COL + 1 and + 2 for versions 1–2 and at TUN_HI_COL + 1 and + 2 later.
    ''' </summary>
    Private Const DAY_COL As Byte = 0
    Private Const TARGET_COL As Byte = 1
    Private Const HEAT_COL As Byte = 2
    Private Const TUNNEL_COL As Byte = 3
    Private Const LOW_ALARM_COL As Byte = 4
    Private Const HI_ALARM_COL As Byte = 5
    Private Const TUN_HI_COL As Byte = 6

    ''' <summary>
    ''' Record lists for Table_Version 1–2 and for later versions; only the one matching
    ''' Table_Version is filled and read. CopyData and UpdateStruct each produce m_intTableTotalRows
    ''' + 1 records in it, with grid row i at index i + 1.
    ''' </summary>
    Private m_listStructTemperatureCurve As New List(Of TemperatureCurve_Struct)
    Private m_listStructTemperatureCurve_Ver3 As New List(Of TemperatureCurve_Struct_Ver3)
    ''' <summary>
    ''' Scratch record held as Object, so one set of late-bound member accesses serves both
    ''' structure types. Each method reassigns it before use, and InitializeTable uses it only to
    ''' size a record.
    ''' </summary>
    Private m_objTemperatureCurve As Object
    ''' <summary>
    ''' Grid table kept by LoadChart so the chart's MouseUp handler can write dragged values back
    ''' into it and validate them.
    ''' </summary>
    Private my_dt As DalnoMex.datagridTable

    ''' <summary>
    ''' Fixes the table's identity and shape: command ID 29, shown column headers, send-to enabled,
    ''' a graph available and 15 data rows. The column count is worked out later by
    ''' SetRowsAndColsNum.
    ''' </summary>
    Public Sub New()
        'Temperature Control
        m_intTableCommandID = 29
        _ShowColumnsHeader = True
        enable_send_to = True
        m_intTableTotalRows = 15
        m_boolUseGraph = True
    End Sub

    ''' <summary>
    ''' Picks the record structure by MemoryVersion, where 17 or more selects the Ver3 layout, and
    ''' sets m_intRecordSize from Len of that structure. The data methods below choose their layout
    ''' by Table_Version instead, so both settings have to describe the same layout.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        If MemoryVersion >= 17 Then
            m_objTemperatureCurve = New TemperatureCurve_Struct_Ver3()
        Else
            m_objTemperatureCurve = New TemperatureCurve_Struct()
        End If
        m_intRecordSize = Len(m_objTemperatureCurve)
    End Sub

    ''' <summary>
    ''' Versions 1 and 2 use the older record layout; any other Table_Version value uses the Ver3
    ''' layout.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Select Case Table_Version()
            Case 1, 2
                CopyDataOld(data_direction)
            Case Else
                CopyData3(data_direction)
        End Select
    End Sub

    ''' <summary>
    ''' Transfers m_intTableTotalRows + 1 records between conv_buf and the version 1–2 list. With 15
    ''' rows the loop runs 16 times, for i = 0 to 15, so the record at index 0 travels with the
    ''' others. On receive, a fresh structure is filled and appended. On send, list entry i is read,
    ''' so the list must already hold 16 entries, as UpdateStruct leaves it.
    ''' </summary>
    Private Sub CopyDataOld(ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Integer
        ' j starts at 1 and goes to every converter call for every record without being reset, so
        ' the order of the calls below decides where each field sits in conv_buf.
        Dim j As Integer = 1

        For i = 0 To m_intTableTotalRows
            If data_direction = DataDirection.DataReceived Then
                m_objTemperatureCurve = New TemperatureCurve_Struct()
            Else
                m_objTemperatureCurve = m_listStructTemperatureCurve(i)
            End If

            ' The field order is Day, Vent, Heat, Cool, Lo_Alarm, Hi_Alarm. A version 1 record
            ' carries these six fields, and a version 2 record adds the two floor-heat values for
            ' eight.
            ElementConverterA(conv_buf, m_objTemperatureCurve.Day, data_direction, j)
            ElementConverterA(conv_buf, m_objTemperatureCurve.Vent, data_direction, j)
            ElementConverterA(conv_buf, m_objTemperatureCurve.Heat, data_direction, j)
            ElementConverterA(conv_buf, m_objTemperatureCurve.Cool, data_direction, j)
            ElementConverterA(conv_buf, m_objTemperatureCurve.Lo_Alarm, data_direction, j)
            ElementConverterA(conv_buf, m_objTemperatureCurve.Hi_Alarm, data_direction, j)

            If Table_Version() >= 2 Then
                ElementConverterA(conv_buf, m_objTemperatureCurve.floorVarHeat1, data_direction, j)
                ElementConverterA(conv_buf, m_objTemperatureCurve.floorVarHeat2, data_direction, j)
            End If

            ' Only the receive path adds to the list; the send path leaves it as it was.
            If data_direction = DataDirection.DataReceived Then
                m_listStructTemperatureCurve.Add(m_objTemperatureCurve)
            End If

        Next

    End Sub
    ''' <summary>
    ''' Same transfer for the Ver3 layout, again covering m_intTableTotalRows + 1 records from index
    ''' 0. Each record has nine fields in the order Day, Vent, Heat, Cool, Lo_Alarm, Hi_Alarm,
    ''' Tun_Hi_Alarm, floorVarHeat1, floorVarHeat2. There is no version test, because the floor-heat
    ''' fields are part of every Ver3 record.
    ''' </summary>
    Private Sub CopyData3(ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Integer
        Dim j As Integer = 1

        For i = 0 To m_intTableTotalRows
            If data_direction = DataDirection.DataReceived Then
                m_objTemperatureCurve = New TemperatureCurve_Struct_Ver3()
            Else
                m_objTemperatureCurve = m_listStructTemperatureCurve_Ver3(i)
            End If

            ElementConverterA(conv_buf, m_objTemperatureCurve.Day, data_direction, j)
            ElementConverterA(conv_buf, m_objTemperatureCurve.Vent, data_direction, j)
            ElementConverterA(conv_buf, m_objTemperatureCurve.Heat, data_direction, j)
            ElementConverterA(conv_buf, m_objTemperatureCurve.Cool, data_direction, j)
            ElementConverterA(conv_buf, m_objTemperatureCurve.Lo_Alarm, data_direction, j)
            ElementConverterA(conv_buf, m_objTemperatureCurve.Hi_Alarm, data_direction, j)

            ElementConverterA(conv_buf, m_objTemperatureCurve.Tun_Hi_Alarm, data_direction, j)

            ElementConverterA(conv_buf, m_objTemperatureCurve.floorVarHeat1, data_direction, j)
            ElementConverterA(conv_buf, m_objTemperatureCurve.floorVarHeat2, data_direction, j)

            If data_direction = DataDirection.DataReceived Then
                m_listStructTemperatureCurve_Ver3.Add(m_objTemperatureCurve)
            End If

        Next

    End Sub


    ''' <summary>
    ''' Sets the caption and centres columns 0 to m_intTableTotalColumns - 1, so SetRowsAndColsNum
    ''' must already have set the count. It then names and formats columns by Table_Version and
    ''' VentMode: Day gets a whole-number format and every temperature column one decimal. Columns
    ''' are addressed by index, so the grid must already have as many columns as SetRowsAndColsNum
    ''' gives for the same settings. Returns True on every path.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.CaptionText = m_strTableCaption

        Dim t As Integer
        For t = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(t) = DataGridViewContentAlignment.MiddleCenter
        Next

        Select Case Table_Version
            Case 1, 2
                ' This parses as (VentMode = DalnoMex.VentMode.Old) = True, a plain equality test.
                If m_objProgramSetup.VentMode = DalnoMex.VentMode.Old = True Then
                    dg_display.TheDataGrid.Columns(DAY_COL).HeaderText = Language("PP_Day").ToString
                    dg_display.TheDataGrid.Columns(TARGET_COL).HeaderText = Language("PP_Temp_Curve1").ToString
                    dg_display.TheDataGrid.Columns(HEAT_COL).HeaderText = Language("PP_Temp_Curve2").ToString
                    dg_display.TheDataGrid.Columns(TUNNEL_COL).HeaderText = Language("PP_Temp_Curve3").ToString
                    dg_display.TheDataGrid.Columns(LOW_ALARM_COL).HeaderText = Language("PP_Temp_Curve4").ToString
                    dg_display.TheDataGrid.Columns(HI_ALARM_COL).HeaderText = Language("PP_Temp_Curve5").ToString
                    Dim intNumOfFloorHeaters As Short
                    dg_display.ColumnFormat(DAY_COL) = "{0:0}"
                    dg_display.ColumnFormat(TARGET_COL) = "{0:0.0}"
                    dg_display.ColumnFormat(HEAT_COL) = "{0:0.0}"
                    dg_display.ColumnFormat(TUNNEL_COL) = "{0:0.0}"
                    dg_display.ColumnFormat(LOW_ALARM_COL) = "{0:0.0}"
                    dg_display.ColumnFormat(HI_ALARM_COL) = "{0:0.0}"
                    ' Floor-heat columns appear only from version 2 and only for the ePlatinumPro
                    ' and eBoilerRoom types. With one connected FloorHeat output, its header
                    ' carries that output's device number; with two, the columns get fixed
                    ' headers. Any other count labels no floor-heat column.
                    If Table_Version() >= 2 And (m_enumPlatinumType = enumPlatinumType.ePlatinumPro Or m_enumPlatinumType = enumPlatinumType.eBoilerRoom) Then
                        '   FloorHeat column
                        intNumOfFloorHeaters = Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("FloorHeat", DalnoMex.TypeOfIO.eOutput)
                        Select Case intNumOfFloorHeaters
                            Case 1
                                dg_display.TheDataGrid.Columns(HI_ALARM_COL + 1).HeaderText = Language("PP_FloorHeat").ToString & " " & Me.m_objDevicesGroupsManager.ConnectedDeviceNumber("FloorHeat")
                                dg_display.ColumnFormat(HI_ALARM_COL + 1) = "{0:0.0}"
                            Case 2
                                dg_display.TheDataGrid.Columns(HI_ALARM_COL + 1).HeaderText = Language("PP_FloorHeat1").ToString
                                dg_display.ColumnFormat(HI_ALARM_COL + 1) = "{0:0.0}"
                                dg_display.TheDataGrid.Columns(HI_ALARM_COL + 2).HeaderText = Language("PP_FloorHeat2").ToString
                                dg_display.ColumnFormat(HI_ALARM_COL + 2) = "{0:0.0}"

                        End Select
                    End If
                Else
                    ' The new-vent layout has four columns: day, target, and two alarm columns
                    ' reusing the old layout's fourth and fifth captions. This matches the fill
                    ' code, which puts Lo_Alarm in column 2 and Hi_Alarm in column 3.
                    dg_display.TheDataGrid.Columns(DAY_COL).HeaderText = Language("PP_Day").ToString
                    dg_display.TheDataGrid.Columns(TARGET_COL).HeaderText = Language("PP_Temp_CurveS1").ToString
                    dg_display.TheDataGrid.Columns(HEAT_COL).HeaderText = Language("PP_Temp_Curve4").ToString
                    dg_display.TheDataGrid.Columns(TUNNEL_COL).HeaderText = Language("PP_Temp_Curve5").ToString
                    dg_display.ColumnFormat(DAY_COL) = "{0:0}"
                    dg_display.ColumnFormat(TARGET_COL) = "{0:0.0}"
                    dg_display.ColumnFormat(HEAT_COL) = "{0:0.0}"
                    dg_display.ColumnFormat(TUNNEL_COL) = "{0:0.0}"
                End If

            ' In old-vent mode, later versions add the tunnel high alarm column at TUN_HI_COL and
            ' suffix the heat header with the OFF caption. The floor-heat columns therefore move
            ' one place right, to TUN_HI_COL + 1 and + 2.
            Case Else
                If m_objProgramSetup.VentMode = DalnoMex.VentMode.Old = True Then
                    dg_display.TheDataGrid.Columns(DAY_COL).HeaderText = Language("PP_Day").ToString
                    dg_display.TheDataGrid.Columns(TARGET_COL).HeaderText = Language("PP_Temp_Curve1").ToString
                    dg_display.TheDataGrid.Columns(HEAT_COL).HeaderText = Language("PP_Temp_Curve2").ToString & " " & Language("PP_OFF").ToString
                    dg_display.TheDataGrid.Columns(TUNNEL_COL).HeaderText = Language("PP_Temp_Curve3").ToString
                    dg_display.TheDataGrid.Columns(LOW_ALARM_COL).HeaderText = Language("PP_Temp_Curve4").ToString
                    dg_display.TheDataGrid.Columns(HI_ALARM_COL).HeaderText = Language("PP_Temp_Curve5").ToString
                    dg_display.TheDataGrid.Columns(TUN_HI_COL).HeaderText = Language("PP_Temp_Curve6").ToString

                    dg_display.ColumnFormat(DAY_COL) = "{0:0}"
                    dg_display.ColumnFormat(TARGET_COL) = "{0:0.0}"
                    dg_display.ColumnFormat(HEAT_COL) = "{0:0.0}"
                    dg_display.ColumnFormat(TUNNEL_COL) = "{0:0.0}"
                    dg_display.ColumnFormat(LOW_ALARM_COL) = "{0:0.0}"
                    dg_display.ColumnFormat(HI_ALARM_COL) = "{0:0.0}"
                    dg_display.ColumnFormat(TUN_HI_COL) = "{0:0.0}"

                    ' This branch has no Table_Version test: the floor-heat columns depend only on
                    ' the platinum type and the connected output count.
                    If (m_enumPlatinumType = enumPlatinumType.ePlatinumPro Or m_enumPlatinumType = enumPlatinumType.eBoilerRoom) Then
                        '   FloorHeat column
                        Select Case Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("FloorHeat", DalnoMex.TypeOfIO.eOutput)
                            Case 1
                                dg_display.TheDataGrid.Columns(TUN_HI_COL + 1).HeaderText = Language("PP_FloorHeat").ToString & " " & Me.m_objDevicesGroupsManager.ConnectedDeviceNumber("FloorHeat")
                                dg_display.ColumnFormat(TUN_HI_COL + 1) = "{0:0.0}"
                            Case 2
                                dg_display.TheDataGrid.Columns(TUN_HI_COL + 1).HeaderText = Language("PP_FloorHeat1").ToString
                                dg_display.ColumnFormat(TUN_HI_COL + 1) = "{0:0.0}"
                                dg_display.TheDataGrid.Columns(TUN_HI_COL + 2).HeaderText = Language("PP_FloorHeat2").ToString
                                dg_display.ColumnFormat(TUN_HI_COL + 2) = "{0:0.0}"
                        End Select
                    End If
                Else
                    ' The new-vent layout for later versions gains a fifth column, at
                    ' LOW_ALARM_COL, for the tunnel high alarm.
                    dg_display.TheDataGrid.Columns(DAY_COL).HeaderText = Language("PP_Day").ToString
                    dg_display.TheDataGrid.Columns(TARGET_COL).HeaderText = Language("PP_Temp_CurveS1").ToString
                    dg_display.TheDataGrid.Columns(HEAT_COL).HeaderText = Language("PP_Temp_Curve4").ToString
                    dg_display.TheDataGrid.Columns(TUNNEL_COL).HeaderText = Language("PP_Temp_Curve5").ToString
                    dg_display.TheDataGrid.Columns(LOW_ALARM_COL).HeaderText = Language("PP_Temp_Curve6").ToString

                    dg_display.ColumnFormat(DAY_COL) = "{0:0}"
                    dg_display.ColumnFormat(TARGET_COL) = "{0:0.0}"
                    dg_display.ColumnFormat(HEAT_COL) = "{0:0.0}"
                    dg_display.ColumnFormat(TUNNEL_COL) = "{0:0.0}"
                    dg_display.ColumnFormat(LOW_ALARM_COL) = "{0:0.0}"
                End If
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Fixes 15 rows and derives the column count that PrepareGridForDisplay labels and
    ''' ConvertDataFromStructureToDataTable fills. Example: old vent, version 3, ePlatinumPro with
    ''' two FloorHeat outputs gives 7 + 2 = 9 columns. The same setup on version 1 gives 6, because
    ''' the floor-heat addition needs Table_Version 2 or more.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 15
        Select Case Table_Version
            Case 1, 2
                If m_objProgramSetup.VentMode = DalnoMex.VentMode.Old = True Then
                    m_intTableTotalColumns = 6
                    ' The width grows by the FloorHeat output count exactly as the devices manager
                    ' returns it.
                    If Table_Version() >= 2 And (m_enumPlatinumType = enumPlatinumType.ePlatinumPro Or m_enumPlatinumType = enumPlatinumType.eBoilerRoom) Then
                        '   FloorHeat column
                        m_intTableTotalColumns += Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("FloorHeat", DalnoMex.TypeOfIO.eOutput)
                    End If
                Else
                    ' New-vent layout for versions 1–2: day, target and two alarm columns.
                    m_intTableTotalColumns = 4
                End If

            Case Else
                If m_objProgramSetup.VentMode = DalnoMex.VentMode.Old = True Then
                    m_intTableTotalColumns = 7
                    If Table_Version() >= 2 And (m_enumPlatinumType = enumPlatinumType.ePlatinumPro Or m_enumPlatinumType = enumPlatinumType.eBoilerRoom) Then
                        '   FloorHeat column
                        m_intTableTotalColumns += Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("FloorHeat", DalnoMex.TypeOfIO.eOutput)
                    End If
                Else
                    ' New-vent layout for later versions: the four columns above plus the tunnel
                    ' high alarm.
                    m_intTableTotalColumns = 5
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Fills grid row i from list index i + 1 for i = 0 to m_intTableTotalRows - 1, so with 15 rows
    ''' it reads indexes 1 to 15 and record 0 never appears. Temperatures pass through TempToView,
    ''' while Day is copied unchanged. Fields with no column in the current mode, such as Heat and
    ''' Cool in new-vent mode, are not shown at all.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer
        Select Case Table_Version
            Case 1, 2

                For i = 0 To m_intTableTotalRows - 1

                    m_objTemperatureCurve = m_listStructTemperatureCurve(i + 1)
                    If m_objProgramSetup.VentMode = DalnoMex.VentMode.Old Then
                        dg_table.AddData(m_objTemperatureCurve.Day, i, DAY_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Vent), i, TARGET_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Heat), i, HEAT_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Cool), i, TUNNEL_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Lo_Alarm), i, LOW_ALARM_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Hi_Alarm), i, HI_ALARM_COL)
                        If Table_Version() >= 2 And (m_enumPlatinumType = enumPlatinumType.ePlatinumPro Or m_enumPlatinumType = enumPlatinumType.eBoilerRoom) Then
                            Select Case Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("FloorHeat", DalnoMex.TypeOfIO.eOutput)
                                Case 1
                                    ' With a single FloorHeat output, its device number decides
                                    ' which stored field is shown: 1 picks floorVarHeat1, any
                                    ' other number picks floorVarHeat2. UpdateStruct uses the same
                                    ' rule when reading the column back.
                                    dg_table.AddData(TempToView(If(Me.m_objDevicesGroupsManager.ConnectedDeviceNumber("FloorHeat") = 1, m_objTemperatureCurve.floorVarHeat1, m_objTemperatureCurve.floorVarHeat2)), i, HI_ALARM_COL + 1)
                                Case 2
                                    dg_table.AddData(TempToView(m_objTemperatureCurve.floorVarHeat1), i, HI_ALARM_COL + 1)
                                    dg_table.AddData(TempToView(m_objTemperatureCurve.floorVarHeat2), i, HI_ALARM_COL + 2)
                            End Select

                        End If
                    Else
                        ' New-vent mapping: Lo_Alarm goes to column 2 and Hi_Alarm to column 3,
                        ' the positions otherwise named HEAT_COL and TUNNEL_COL.
                        dg_table.AddData(m_objTemperatureCurve.Day, i, DAY_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Vent), i, TARGET_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Lo_Alarm), i, HEAT_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Hi_Alarm), i, TUNNEL_COL)
                    End If
                Next i

            Case Else
                For i = 0 To m_intTableTotalRows - 1

                    m_objTemperatureCurve = m_listStructTemperatureCurve_Ver3(i + 1)
                    If m_objProgramSetup.VentMode = DalnoMex.VentMode.Old Then
                        dg_table.AddData(m_objTemperatureCurve.Day, i, DAY_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Vent), i, TARGET_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Heat), i, HEAT_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Cool), i, TUNNEL_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Lo_Alarm), i, LOW_ALARM_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Hi_Alarm), i, HI_ALARM_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Tun_Hi_Alarm), i, TUN_HI_COL)
                        If (m_enumPlatinumType = enumPlatinumType.ePlatinumPro Or m_enumPlatinumType = enumPlatinumType.eBoilerRoom) Then
                            Select Case Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("FloorHeat", DalnoMex.TypeOfIO.eOutput)
                                Case 1
                                    dg_table.AddData(TempToView(If(Me.m_objDevicesGroupsManager.ConnectedDeviceNumber("FloorHeat") = 1, m_objTemperatureCurve.floorVarHeat1, m_objTemperatureCurve.floorVarHeat2)), i, TUN_HI_COL + 1)
                                Case 2
                                    dg_table.AddData(TempToView(m_objTemperatureCurve.floorVarHeat1), i, TUN_HI_COL + 1)
                                    dg_table.AddData(TempToView(m_objTemperatureCurve.floorVarHeat2), i, TUN_HI_COL + 2)
                            End Select

                        End If
                    Else
                        dg_table.AddData(m_objTemperatureCurve.Day, i, DAY_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Vent), i, TARGET_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Lo_Alarm), i, HEAT_COL)
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Hi_Alarm), i, TUNNEL_COL)
                        ' In new-vent mode Tun_Hi_Alarm takes column 4, the position named
                        ' LOW_ALARM_COL.
                        dg_table.AddData(TempToView(m_objTemperatureCurve.Tun_Hi_Alarm), i, LOW_ALARM_COL)
                    End If
                Next i
        End Select
        ' help_array holds the last accepted value of each cell, which ValueValidation puts back
        ' on rejected edits. It is brought up to date from the grid here, after all rows are
        ' filled.
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Rebuilds the list for the current Table_Version from the grid, converting temperatures with
    ''' TempToTransmit and Day with CShort. A blank record goes in first, so grid row i lands again
    ''' at index i + 1 and CopyData's send loop finds m_intTableTotalRows + 1 entries. Each record
    ''' starts as a new structure, so fields with no grid column stay at zero. Examples are Heat and
    ''' Cool in new-vent mode, and the unused floor-heat field when only one output is connected.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer

        Select Case Table_Version()
            Case 1, 2
                ' The previous list is disposed and replaced by a new one rather than cleared in
                ' place.
                DisposeObject(m_listStructTemperatureCurve)
                m_listStructTemperatureCurve = New List(Of TemperatureCurve_Struct)

                ' Placeholder record at index 0, which the grid never shows.
                m_objTemperatureCurve = New TemperatureCurve_Struct()
                m_listStructTemperatureCurve.Add(m_objTemperatureCurve)

                For i = 0 To m_intTableTotalRows - 1
                    m_objTemperatureCurve = New TemperatureCurve_Struct()
                    If m_objProgramSetup.VentMode = DalnoMex.VentMode.Old Then
                        ' CShort and CSng raise an exception on a cell that is not numeric, so
                        ' every cell read here must hold a number.
                        m_objTemperatureCurve.Day = CShort(dg_table(i, DAY_COL))
                        m_objTemperatureCurve.Vent = TempToTransmit(CSng(dg_table(i, TARGET_COL)))
                        m_objTemperatureCurve.Heat = TempToTransmit(CSng(dg_table(i, HEAT_COL)))
                        m_objTemperatureCurve.Cool = TempToTransmit(CSng(dg_table(i, TUNNEL_COL)))
                        m_objTemperatureCurve.Lo_Alarm = TempToTransmit(CSng(dg_table(i, LOW_ALARM_COL)))
                        m_objTemperatureCurve.Hi_Alarm = TempToTransmit(CSng(dg_table(i, HI_ALARM_COL)))
                        If Table_Version() >= 2 And (m_enumPlatinumType = enumPlatinumType.ePlatinumPro Or m_enumPlatinumType = enumPlatinumType.eBoilerRoom) Then
                            '   FloorHeat column
                            Dim iNumOfFloorDevs As Short = Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("FloorHeat", DalnoMex.TypeOfIO.eOutput)
                            Select Case iNumOfFloorDevs
                                Case 1
                                    ' Single output: device number 1 writes floorVarHeat1 and any
                                    ' other number writes floorVarHeat2, mirroring the fill code.
                                    If Me.m_objDevicesGroupsManager.ConnectedDeviceNumber("FloorHeat") = 1 Then
                                        m_objTemperatureCurve.floorVarHeat1 = TempToTransmit(CSng(dg_table(i, HI_ALARM_COL + 1)))
                                    Else
                                        m_objTemperatureCurve.floorVarHeat2 = TempToTransmit(CSng(dg_table(i, HI_ALARM_COL + 1)))
                                    End If
                                Case 2
                                    m_objTemperatureCurve.floorVarHeat1 = TempToTransmit(CSng(dg_table(i, HI_ALARM_COL + 1)))
                                    m_objTemperatureCurve.floorVarHeat2 = TempToTransmit(CSng(dg_table(i, HI_ALARM_COL + 2)))
                            End Select
                        End If
                    Else
                        ' New-vent mapping read back: columns 2 and 3 become Lo_Alarm and
                        ' Hi_Alarm, and Heat and Cool keep their zero defaults.
                        m_objTemperatureCurve.Day = CShort(dg_table(i, DAY_COL))
                        m_objTemperatureCurve.Vent = TempToTransmit(CSng(dg_table(i, TARGET_COL)))
                        m_objTemperatureCurve.Lo_Alarm = TempToTransmit(CSng(dg_table(i, HEAT_COL)))
                        m_objTemperatureCurve.Hi_Alarm = TempToTransmit(CSng(dg_table(i, TUNNEL_COL)))
                    End If

                    '*********************************
                    ' List + RecordNumber
                    m_listStructTemperatureCurve.Add(m_objTemperatureCurve)
                Next i
            Case Else
                ' Same rebuild for the Ver3 list, again with a blank record at index 0.
                DisposeObject(m_listStructTemperatureCurve_Ver3)
                m_listStructTemperatureCurve_Ver3 = New List(Of TemperatureCurve_Struct_Ver3)

                m_objTemperatureCurve = New TemperatureCurve_Struct_Ver3()
                m_listStructTemperatureCurve_Ver3.Add(m_objTemperatureCurve)

                For i = 0 To m_intTableTotalRows - 1
                    m_objTemperatureCurve = New TemperatureCurve_Struct_Ver3()

                    If m_objProgramSetup.VentMode = DalnoMex.VentMode.Old Then
                        m_objTemperatureCurve.Day = CShort(dg_table(i, DAY_COL))
                        m_objTemperatureCurve.Vent = TempToTransmit(CSng(dg_table(i, TARGET_COL)))
                        m_objTemperatureCurve.Heat = TempToTransmit(CSng(dg_table(i, HEAT_COL)))
                        m_objTemperatureCurve.Cool = TempToTransmit(CSng(dg_table(i, TUNNEL_COL)))
                        m_objTemperatureCurve.Lo_Alarm = TempToTransmit(CSng(dg_table(i, LOW_ALARM_COL)))
                        m_objTemperatureCurve.Hi_Alarm = TempToTransmit(CSng(dg_table(i, HI_ALARM_COL)))
                        m_objTemperatureCurve.Tun_Hi_Alarm = TempToTransmit(CSng(dg_table(i, TUN_HI_COL)))
                        If (m_enumPlatinumType = enumPlatinumType.ePlatinumPro Or m_enumPlatinumType = enumPlatinumType.eBoilerRoom) Then
                            '   FloorHeat column
                            Select Case Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("FloorHeat", DalnoMex.TypeOfIO.eOutput)
                                Case 1
                                    If Me.m_objDevicesGroupsManager.ConnectedDeviceNumber("FloorHeat") = 1 Then
                                        m_objTemperatureCurve.floorVarHeat1 = TempToTransmit(CSng(dg_table(i, TUN_HI_COL + 1)))
                                    Else
                                        m_objTemperatureCurve.floorVarHeat2 = TempToTransmit(CSng(dg_table(i, TUN_HI_COL + 1)))
                                    End If
                                Case 2
                                    m_objTemperatureCurve.floorVarHeat1 = TempToTransmit(CSng(dg_table(i, TUN_HI_COL + 1)))
                                    m_objTemperatureCurve.floorVarHeat2 = TempToTransmit(CSng(dg_table(i, TUN_HI_COL + 2)))
                            End Select

                        End If
                    Else
                        m_objTemperatureCurve.Day = CShort(dg_table(i, DAY_COL))
                        m_objTemperatureCurve.Vent = TempToTransmit(CSng(dg_table(i, TARGET_COL)))
                        m_objTemperatureCurve.Lo_Alarm = TempToTransmit(CSng(dg_table(i, HEAT_COL)))
                        m_objTemperatureCurve.Hi_Alarm = TempToTransmit(CSng(dg_table(i, TUNNEL_COL)))
                        ' In new-vent mode column 4 is read back as Tun_Hi_Alarm.
                        m_objTemperatureCurve.Tun_Hi_Alarm = TempToTransmit(CSng(dg_table(i, LOW_ALARM_COL)))
                    End If

                    m_listStructTemperatureCurve_Ver3.Add(m_objTemperatureCurve)
                    '*********************************
                    ' List + RecordNumber
                Next i
        End Select

    End Sub

    ''' <summary>
    ''' Checks one edited cell against help_array, the store of last accepted values. Blank or
    ''' non-numeric input, or input failing CheckMinus, is silently replaced by the help_array
    ''' value. Otherwise the column decides the limits and any coupled columns. Most temperature
    ''' branches decide and exit on their own; the day column, the floor-heat columns and any column
    ''' no case names fall through to the shared range check at the end. Accepted values go into
    ''' help_array, so a later rejection restores them.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        Dim MinValue As Object = 0
        Dim MaxValue As Object = 0
        Dim newValue As Object = dg_table(row_num, col_num)

        ' A blank cell is compared as text and restores the previous value without any message.
        If (newValue.ToString()) = "" Then
            dg_table(row_num, col_num) = (help_array(row_num, col_num))
            Exit Sub
        End If

        If CheckMinus(newValue) = False Or IsNumeric(newValue) = False Then
            dg_table(row_num, col_num) = (help_array(row_num, col_num))
            Exit Sub
        End If

        Select Case Table_Version
            Case 1, 2
                ' Version 1–2 new-vent rules. Column 2 holds Lo_Alarm and column 3 holds Hi_Alarm,
                ' and the target in column 1 is kept between them.
                If Me.m_objProgramSetup.VentMode = DalnoMex.VentMode.NEW Then  ' NEW VENT
                    Select Case col_num
                        Case 0

                            MinValue = -2
                            MaxValue = 999

                            ' Entering 0 as Day clears every column of the row in both the grid
                            ' and help_array. Execution then reaches the final check with the -2
                            ' to 999 range, which accepts 0 and stores it.
                            If newValue = 0 Then

                                For i As Integer = 0 To m_intTableTotalColumns - 1
                                    dg_table(row_num, i) = 0
                                    help_array(row_num, i) = 0
                                Next
                            End If


                        Case 1 'Target Temperature Curve

                            MinValue = TempToView(MIN_TEMP)
                            MaxValue = TempToView(MAX_TEMP)

                            If CheckMinMaxValue(newValue, MinValue, MaxValue) Then

                                ' A valid target moves the bounding columns with it instead of
                                ' being rejected: column 2 is lowered to it if it is lower, and
                                ' column 3 is raised to it if it is higher. Example: alarms 18 and
                                ' 30 with a new target of 15 give a row of 15, 15, 30.
                                If Val(newValue) < Val(dg_table(row_num, 2)) Then
                                    dg_table(row_num, 2) = newValue
                                    help_array(row_num, 2) = newValue
                                End If

                                If Val(newValue) > Val(dg_table(row_num, 3)) Then
                                    dg_table(row_num, 3) = newValue
                                    help_array(row_num, 3) = newValue
                                End If
                                help_array(row_num, col_num) = newValue
                            Else
                                ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                            End If
                            Exit Sub

                        Case 2

                            MinValue = TempToView(MIN_TEMP)
                            ' The upper limit is the row's current target from the grid, so the
                            ' low alarm may not exceed it. The Val comparison repeats the test
                            ' numerically, and when it fails it restores the old value without a
                            ' message.
                            MaxValue = dg_table(row_num, col_num - 1)

                            If CheckMinMaxValue(newValue, MinValue, MaxValue) Then
                                If Val(newValue) > Val(dg_table(row_num, 1)) Then
                                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                                    Exit Sub
                                Else
                                    help_array(row_num, col_num) = newValue
                                    Exit Sub
                                End If
                            Else
                                ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If

                        Case 3

                            ' Mirror of column 2: the lower limit is the current target, so the
                            ' high alarm must be at least the target.
                            MinValue = dg_table(row_num, 1)
                            MaxValue = TempToView(MAX_TEMP)

                            If CheckMinMaxValue(newValue, MinValue, MaxValue) Then

                                If Val(newValue) < Val(dg_table(row_num, 1)) Then
                                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                                    Exit Sub
                                Else
                                    help_array(row_num, col_num) = newValue
                                    Exit Sub
                                End If

                            Else
                                ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If

                    End Select
                Else  ' OLD VENT
                    ' Version 1–2 old-vent rules. Columns 2 and 4 (heat and low alarm) stay at or
                    ' below the target, and columns 3 and 5 (tunnel and high alarm) stay at or
                    ' above it. The lower temperature floor is MIN_TEMP_NEW.
                    Select Case col_num
                        Case 0
                            MinValue = -2
                            MaxValue = 999

                            If newValue = 0 Then

                                For i As Integer = 0 To m_intTableTotalColumns - 1
                                    dg_table(row_num, i) = 0
                                    help_array(row_num, i) = 0
                                Next
                            End If
                        Case 1 'Target Temperature Curve

                            MinValue = TempToView(MIN_TEMP_NEW)
                            MaxValue = TempToView(MAX_TEMP)

                            If CheckMinMaxValue(newValue, MinValue, MaxValue) Then

                                ' A valid target pushes all four bounding columns: 2 and 4 are
                                ' lowered to it if above it, and 3 and 5 are raised to it if below
                                ' it. Example: heat 20, tunnel 26, low alarm 16, high alarm 32 and
                                ' a new target of 27 leave heat 20, tunnel 27, low alarm 16, high
                                ' alarm 32.
                                If Val(newValue) < Val(dg_table(row_num, 2)) Then
                                    dg_table(row_num, 2) = newValue
                                    help_array(row_num, 2) = newValue
                                End If

                                If Val(newValue) > Val(dg_table(row_num, 3)) Then
                                    dg_table(row_num, 3) = newValue
                                    help_array(row_num, 3) = newValue
                                End If
                                If Val(newValue) < Val(dg_table(row_num, 4)) Then
                                    dg_table(row_num, 4) = newValue
                                    help_array(row_num, 4) = newValue
                                End If

                                If Val(newValue) > Val(dg_table(row_num, 5)) Then
                                    dg_table(row_num, 5) = newValue
                                    help_array(row_num, 5) = newValue
                                End If
                                help_array(row_num, col_num) = newValue
                            Else
                                ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                            End If
                            Exit Sub
                        Case 2, 4
                            MinValue = TempToView(MIN_TEMP_NEW)
                            ' Heat and low alarm share one rule: the upper limit is the current
                            ' target.
                            MaxValue = dg_table(row_num, 1)

                            If CheckMinMaxValue(newValue, MinValue, MaxValue) Then
                                If Val(newValue) > Val(dg_table(row_num, 1)) Then
                                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                                    Exit Sub
                                Else
                                    help_array(row_num, col_num) = newValue
                                    Exit Sub
                                End If
                            Else
                                ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If
                        Case 3, 5
                            ' Tunnel and high alarm share one rule: the lower limit is the current
                            ' target.
                            MinValue = dg_table(row_num, 1)
                            MaxValue = TempToView(MAX_TEMP)

                            If CheckMinMaxValue(newValue, MinValue, MaxValue) Then

                                If Val(newValue) < Val(dg_table(row_num, 1)) Then
                                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                                    Exit Sub
                                Else
                                    help_array(row_num, col_num) = newValue
                                    Exit Sub
                                End If
                            Else
                                ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If

                        ' Floor-heat columns 6 and 7 take MIN_TEMP to MAX_TEMP and are settled by
                        ' the final check.
                        Case 6, 7
                            MinValue = TempToView(MIN_TEMP)
                            MaxValue = TempToView(MAX_TEMP)
                    End Select
                End If
            Case Else
                ' Later-version new-vent rules. The target still bounds columns 2 and 3 as before.
                ' Columns 3 and 4 are also linked: raising the high alarm above the tunnel high
                ' alarm carries column 4 up, and column 4 cannot go below column 3.
                If Me.m_objProgramSetup.VentMode = DalnoMex.VentMode.NEW Then  ' NEW VENT
                    Select Case col_num
                        Case 0
                            ' The Day minimum is -2 while MemoryVersion is 1 to 21 and -7 for any
                            ' other value; the maximum stays 999.
                            If Me.MemoryVersion >= 1 And Me.MemoryVersion <= 21 Then
                                MinValue = -2
                            Else
                                MinValue = -7
                            End If
                            MaxValue = 999

                            If newValue = 0 Then

                                For i As Integer = 0 To m_intTableTotalColumns - 1
                                    dg_table(row_num, i) = 0
                                    help_array(row_num, i) = 0
                                Next
                            End If


                        Case 1 'Target Temperature Curve
                            ' From MemoryVersion 17 the target's floor drops from MIN_TEMP (0.5)
                            ' to MIN_TEMP_NEW (-20), the same threshold that selects the Ver3
                            ' record in InitializeTable.
                            If Me.MemoryVersion >= 17 Then
                                MinValue = TempToView(MIN_TEMP_NEW)
                            Else
                                MinValue = TempToView(MIN_TEMP)
                            End If
                            MaxValue = TempToView(MAX_TEMP)

                            If CheckMinMaxValue(newValue, MinValue, MaxValue) Then

                                If Val(newValue) < Val(dg_table(row_num, 2)) Then
                                    dg_table(row_num, 2) = newValue
                                    help_array(row_num, 2) = newValue
                                End If

                                If Val(newValue) > Val(dg_table(row_num, 3)) Then
                                    dg_table(row_num, 3) = newValue
                                    help_array(row_num, 3) = newValue
                                End If

                                help_array(row_num, col_num) = newValue
                            Else
                                ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                            End If
                            Exit Sub

                        Case 2
                            If Me.MemoryVersion >= 17 Then
                                MinValue = TempToView(MIN_TEMP_NEW)
                            Else
                                MinValue = TempToView(MIN_TEMP)
                            End If
                            MaxValue = dg_table(row_num, col_num - 1)

                            If CheckMinMaxValue(newValue, MinValue, MaxValue) Then
                                If Val(newValue) > Val(dg_table(row_num, 1)) Then
                                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                                    Exit Sub
                                Else
                                    help_array(row_num, col_num) = newValue
                                    Exit Sub
                                End If
                            Else
                                ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If

                        Case 3

                            MinValue = dg_table(row_num, 1)
                            MaxValue = TempToView(MAX_TEMP)

                            If CheckMinMaxValue(newValue, MinValue, MaxValue) Then

                                If Val(newValue) < Val(dg_table(row_num, 1)) Then
                                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                                    Exit Sub
                                Else
                                    ' Example: target 24, high alarm 30, tunnel high alarm 32.
                                    ' Entering 34 in column 3 sets both column 3 and column 4 to
                                    ' 34, and both values are stored in help_array.
                                    If Val(newValue) > Val(dg_table(row_num, 4)) Then
                                        dg_table(row_num, col_num) = newValue
                                        help_array(row_num, col_num) = newValue
                                        dg_table(row_num, 4) = newValue
                                        help_array(row_num, 4) = newValue
                                        Exit Sub
                                    Else
                                        help_array(row_num, col_num) = newValue
                                        Exit Sub
                                    End If


                                End If
                            Else
                                ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If

                        Case 4
                            ' The lower limit is column 3's current value, which keeps the tunnel
                            ' high alarm at or above the high alarm.
                            MinValue = dg_table(row_num, 3)
                            MaxValue = TempToView(MAX_TEMP)

                            If CheckMinMaxValue(newValue, MinValue, MaxValue) Then

                                If Val(newValue) < Val(dg_table(row_num, 3)) Then
                                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                                    Exit Sub
                                Else
                                    help_array(row_num, col_num) = newValue
                                    Exit Sub
                                End If

                            Else
                                ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If

                    End Select
                Else  ' OLD VENT
                    ' Later-version old-vent rules. The target bounds columns 2 to 5 as in
                    ' versions 1–2, and column 6, the tunnel high alarm, must stay at or above the
                    ' high alarm in column 5.
                    Select Case col_num
                        Case 0
                            If Me.MemoryVersion >= 1 And Me.MemoryVersion <= 21 Then
                                MinValue = -2
                            Else
                                MinValue = -7
                            End If

                            MaxValue = 999

                            If newValue = 0 Then

                                For i As Integer = 0 To m_intTableTotalColumns - 1
                                    dg_table(row_num, i) = 0
                                    help_array(row_num, i) = 0
                                Next
                            End If
                        Case 1 'Target Temperature Curve
                            If Me.MemoryVersion >= 17 Then
                                MinValue = TempToView(MIN_TEMP_NEW)
                            Else
                                MinValue = TempToView(MIN_TEMP)
                            End If
                            MaxValue = TempToView(MAX_TEMP)

                            If CheckMinMaxValue(newValue, MinValue, MaxValue) Then

                                If Val(newValue) < Val(dg_table(row_num, 2)) Then
                                    dg_table(row_num, 2) = newValue
                                    help_array(row_num, 2) = newValue
                                End If

                                If Val(newValue) > Val(dg_table(row_num, 3)) Then
                                    dg_table(row_num, 3) = newValue
                                    help_array(row_num, 3) = newValue
                                End If
                                If Val(newValue) < Val(dg_table(row_num, 4)) Then
                                    dg_table(row_num, 4) = newValue
                                    help_array(row_num, 4) = newValue
                                End If

                                If Val(newValue) > Val(dg_table(row_num, 5)) Then
                                    dg_table(row_num, 5) = newValue
                                    help_array(row_num, 5) = newValue
                                End If
                                help_array(row_num, col_num) = newValue
                            Else
                                ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                            End If
                            Exit Sub
                        Case 2, 4
                            ' The floor for heat and low alarm depends on MemoryVersion, as it
                            ' does for the target.
                            If Me.MemoryVersion >= 17 Then
                                MinValue = TempToView(MIN_TEMP_NEW)
                            Else
                                MinValue = TempToView(MIN_TEMP)
                            End If
                            MaxValue = dg_table(row_num, 1)

                            If CheckMinMaxValue(newValue, MinValue, MaxValue) Then
                                If Val(newValue) > Val(dg_table(row_num, 1)) Then
                                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                                    Exit Sub
                                Else
                                    help_array(row_num, col_num) = newValue
                                    Exit Sub
                                End If
                            Else
                                ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If
                        Case 3
                            MinValue = dg_table(row_num, 1)
                            MaxValue = TempToView(MAX_TEMP)

                            If CheckMinMaxValue(newValue, MinValue, MaxValue) Then

                                If Val(newValue) < Val(dg_table(row_num, 1)) Then
                                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                                    Exit Sub
                                Else
                                    help_array(row_num, col_num) = newValue
                                    Exit Sub
                                End If
                            Else
                                ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If
                        Case 5
                            MinValue = dg_table(row_num, 1)
                            MaxValue = TempToView(MAX_TEMP)

                            If CheckMinMaxValue(newValue, MinValue, MaxValue) Then

                                If Val(newValue) < Val(dg_table(row_num, 1)) Then
                                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                                    Exit Sub
                                Else
                                    help_array(row_num, col_num) = newValue
                                    ' A high alarm above column 6 pushes column 6 up to match, the
                                    ' same linkage as columns 3 and 4 in new-vent mode.
                                    If Val(newValue) > Val(dg_table(row_num, 6)) Then
                                        help_array(row_num, 6) = newValue
                                        dg_table(row_num, 6) = help_array(row_num, 6)
                                    End If
                                    Exit Sub
                                End If
                            Else
                                ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If
                        Case 6  ' Tunnel Max
                            ' The lower limit is the current high alarm in column 5.
                            MinValue = dg_table(row_num, 5)
                            MaxValue = TempToView(MAX_TEMP)

                            If CheckMinMaxValue(newValue, MinValue, MaxValue) Then

                                If Val(newValue) < Val(dg_table(row_num, 5)) Then
                                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                                    Exit Sub
                                Else
                                    help_array(row_num, col_num) = newValue
                                    Exit Sub
                                End If

                            Else
                                ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If

                        ' Floor-heat columns 7 and 8 follow TUN_HI_COL and use the fixed MIN_TEMP
                        ' to MAX_TEMP range.
                        Case 7, 8
                            MinValue = TempToView(MIN_TEMP)
                            MaxValue = TempToView(MAX_TEMP)
                    End Select
                End If
        End Select

        ' Shared check for branches that did not exit. On success the value becomes the new
        ' help_array entry; otherwise a message shows the limits and the previous value is put
        ' back into the cell.
        If CheckMinMaxValue(newValue, MinValue, MaxValue) Then
            help_array(row_num, col_num) = newValue
        Else
            ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        End If

    End Sub

    ''' <summary>
    ''' Builds a chart from a copy of the grid's DataTable, so building it does not touch the grid
    ''' itself; chart edits reach the grid only through ChangeChartValues. Any earlier chart
    ''' reference is dropped first. Returns True on this path.
    ''' </summary>
    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim date_range As Integer

        Dim tmp_dt As New DataTable

        m_objChart = Nothing

        date_range = 0

        tmp_dt = dg_table.GetDataTable.Copy

        ' date_range counts the leading run of rows whose Day value strictly increases, stopping
        ' at the first row that does not. Example: days 1, 7, 14, 21, 0, 0 give 4, and rows after
        ' the first non-increasing day do not count.
        For ln As Integer = 0 To tmp_dt.Rows.Count - 1
            If ln = 0 Then
                date_range += 1
            Else
                If Val(tmp_dt.Rows(ln).Item(0)) > Val(tmp_dt.Rows(ln - 1).Item(0)) Then
                    date_range += 1
                Else
                    Exit For
                End If
            End If
        Next

        m_objChart = New ZalviNo.Chart(tmp_dt, form_title, date_range, file_path, Me.TableCaption, 2, 0)

        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = True
        ' The Y axis top is MAX_TEMP converted for display, the same upper limit ValueValidation
        ' enforces.
        m_objChart.MaxYAxis = TempToView(MAX_TEMP, False)
        m_objChart.InitializeChart()

        ' Each series shows one decimal. ChangeChartValues formats points with this same series
        ' format to compare them with grid text, so it should stay in line with the grid's
        ' one-decimal column format.
        For s As Integer = 0 To m_objChart.NumberOfSeries - 1
            m_objChart.SeriesFormat(s) = "0.0"
        Next

        ' my_dt keeps the real grid table, not tmp_dt, so values edited on the chart land in the
        ' grid. The handler is attached to the chart created by this call.
        my_dt = dg_table
        AddHandler m_objChart.ActiveChart.MouseUp, AddressOf ChangeChartValues
        m_objChart.ShowChart()

        Return True
    End Function


    ''' <summary>
    ''' Runs after a mouse release on the chart. Series i maps to grid column i + 1, past the Day
    ''' column, and point j maps to grid row j. Each point of an enabled series is formatted and
    ''' compared as text with its cell; a difference is written into the grid and passed to
    ''' ValueValidation. Validation may accept the value, move linked columns or restore the old
    ''' value. Scanning stops after the first series that held a change, though every point of that
    ''' series is checked.
    ''' </summary>
    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim objChart As Dundas.Charting.WinControl.Chart = sender
        Dim Flag As Boolean = False
        Dim points As Dundas.Charting.WinControl.DataPointCollection
        For i As Integer = 0 To objChart.Series.Count - 1
            If objChart.Series(i).Enabled Then
                points = objChart.Series(i).Points
                For j As Integer = 0 To points.Count - 1
                    Dim yValues As Double() = points(j).YValues
                    ' Example: a point dragged to 22.37 formats as "22.4". If the cell holds
                    ' "22.0", the cell becomes "22.4" and is then validated.
                    If my_dt(j, i + 1) <> String.Format("{0:" + m_objChart.SeriesFormat(i) + "}", yValues(0)) Then
                        my_dt(j, i + 1) = String.Format("{0:" + m_objChart.SeriesFormat(i) + "}", yValues(0))
                        ValueValidation(j, i + 1, my_dt)
                        Flag = True
                    End If
                Next
            End If
            If (Flag) Then
                Exit For
            End If
        Next

        ' Every series, enabled or not, is then reloaded from the grid, so the chart shows what
        ' validation left, including restored values and columns pushed by a changed target.
        For k As Integer = 0 To objChart.Series.Count - 1
            For j As Integer = 0 To objChart.Series(k).Points.Count - 1
                objChart.Series(k).Points(j).YValues(0) = my_dt(j, k + 1)
            Next
        Next
        ' The chart is redrawn only when some cell was changed.
        If (Flag) Then
            objChart.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Record layout for Table_Version 1 and 2, with fields in the order CopyDataOld transfers
    ''' them; version 1 transfers only the first six. DiviceNumber is part of the structure whose
    ''' Len InitializeTable takes, but no method in this class copies, shows or sets it.
    ''' </summary>
    Public Structure TemperatureCurve_Struct
        Public Day As Short
        Public Vent As Single
        Public Heat As Single
        Public Cool As Single
        Public Lo_Alarm As Single
        Public Hi_Alarm As Single
        Public floorVarHeat1 As Single
        Public floorVarHeat2 As Single
        Public DiviceNumber As Short
    End Structure

    ''' <summary>
    ''' Record layout for later versions, with Tun_Hi_Alarm between Hi_Alarm and the floor-heat
    ''' fields, the order CopyData3 transfers. DiviceNumber is again not read or written by any
    ''' method in this class.
    ''' </summary>
    Public Structure TemperatureCurve_Struct_Ver3
        Public Day As Short
        Public Vent As Single
        Public Heat As Single
        Public Cool As Single
        Public Lo_Alarm As Single
        Public Hi_Alarm As Single
        Public Tun_Hi_Alarm As Single
        Public floorVarHeat1 As Single
        Public floorVarHeat2 As Single
        Public DiviceNumber As Short
    End Structure

End Class
