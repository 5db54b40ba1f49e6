' Maps a block of curtain, tunnel, inlet and attic vent readings between a raw buffer and a
' read-only four-column grid of target, position and step values. The base class allocates one
' structure of three parallel 15-element Short arrays, and CopyData moves those arrays through the
' buffer in a fixed order. ConvertDataFromStructureToDataTable lays the arrays out row by row, and
' SetRowsAndColsNum decides how many rows the grid holds. The broiler subclass switches between a
' 12-row curtain-plus-tunnel layout and an 8-row tunnel-only layout by vent mode. The layers
' subclass fills the 12-row layout and takes target visibility from the program setup.
Imports DalnoMex

Public Class HK_CurtainsBase
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Shared by every method below: CopyData moves it to or from the buffer, and the grid
    ''' conversions only read it. In every layout here, indexes 8 and 9 hold the two inlets and
    ''' index 10 holds the attic.
    ''' </summary>
    Protected m_structHK As HK_Curtain_Struct
    ''' <summary>
    ''' Fifteen vents per array; the constructor passes 14 because ReDim takes an upper bound,
    ''' giving indices 0 to 14.
    ''' </summary>
    Protected Const TOTAL_VENTS As Byte = 15

    Sub New(ByVal memory_version As Memory_Version)
        m_intTableCommandID = 86

        ' The structure is built before its size is taken, and that size becomes the record size.
        m_structHK = New HK_Curtain_Struct(TOTAL_VENTS - 1)
        struct_size = sizeof(m_structHK)
        m_intRecordSize = struct_size
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    ''' <summary>
    ''' Moves all 45 Short values between conv_buf and the structure: all 15 targets, then all 15
    ''' positions, then all 15 step numbers. Both directions run through the same loops, so this
    ''' field order is shared by reading and writing.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim str_length As Byte
        Dim incoming_outgoing_index As Integer
        Dim loopx As Integer

        str_length = 1
        incoming_outgoing_index = 1

        ' Each loop walks its whole array, so changing TOTAL_VENTS changes how many values are
        ' moved per field.
        For loopx = 0 To m_structHK.VentTarget.Length - 1
            ElementConverterA(conv_buf, m_structHK.VentTarget(loopx), data_direction, incoming_outgoing_index)
        Next

        For loopx = 0 To m_structHK.VentPosition.Length - 1
            ElementConverterA(conv_buf, m_structHK.VentPosition(loopx), data_direction, incoming_outgoing_index)
        Next

        For loopx = 0 To m_structHK.StepNo.Length - 1
            ElementConverterA(conv_buf, m_structHK.StepNo(loopx), data_direction, incoming_outgoing_index)
        Next

    End Sub

    ''' <summary>
    ''' Styles the grid only; the values come from ConvertDataFromStructureToDataTable. Columns 1 to
    ''' 3 are centred and titled target, position and step from the language table, and column 0
    ''' gets an empty header.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.ReadOnly = True

        dg_display.TheDataGrid.ColumnHeadersHeight = 27
        dg_display.TheDataGrid.Columns(1).HeaderText = CStr(Language("HK_CurtainTargetHeader"))
        dg_display.TheDataGrid.Columns(2).HeaderText = CStr(Language("HK_CurtainPositionHeader"))
        dg_display.TheDataGrid.Columns(3).HeaderText = CStr(Language("HK_CurtainStepHeader"))
        dg_display.TheDataGrid.Columns(0).HeaderText = ""

        ' The position column rounds to a whole number, so 45.7 shows as 46.
        dg_display.ColumnFormat(2) = "{0:0}"

        Return True

    End Function


    ''' <summary>
    ''' Fixed 8-row layout: four tunnel rows, a blank separator at row 4, two inlet rows and the
    ''' attic row.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        m_intTableTotalRows = 8
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim loopx As Integer
        Dim Device As modConsts.CurtainsDevices

        ' Rows 0 to 3 are labelled with tunnel numbers 1 to 4.
        For loopx = 0 To 3
            dg_table(loopx, RowHeaders.ParamName) = Language("VentMode_Tunnel") & " " & (loopx + 1)
        Next

        dg_table(4, RowHeaders.ParamName) = ""
        ' Inlet labels are written only in static pressure mode; otherwise rows 5 and 6 get no
        ' label here.
        If m_enumVentMode = DalnoMex.VentMode.VentModeStaticPressure Then
            dg_table(5, RowHeaders.ParamName) = Language("FirstVent")
            dg_table(6, RowHeaders.ParamName) = Language("SecondVent")
        End If
        dg_table(7, RowHeaders.ParamName) = Language("Sys_Param_Attic_Header")

        loopx = 0
        ' Each device from Tunnel_Curtain_1 up to index 10 writes its target, rounded position and
        ' step into the next row, starting at row 0. The lines after this loop overwrite cells in
        ' rows 4 to 7, so they must stay after it.
        For Device = modConsts.CurtainsDevices.Tunnel_Curtain_1 To 10
            'target
            dg_table(loopx, RowHeaders.param_value) = m_structHK.VentTarget(Device)
            'position
            dg_table(loopx, RowHeaders.data_value) = String.Format("{0:0}", m_structHK.VentPosition(Device))
            'step no.
            dg_table(loopx, RowHeaders.param_default) = m_structHK.StepNo(Device)

            loopx = loopx + 1
        Next
        ' Row 4 is the blank separator in every column.
        dg_table(4, RowHeaders.param_value) = ""
        dg_table(4, RowHeaders.data_value) = ""
        dg_table(4, RowHeaders.param_default) = ""

        ' Inlet and attic rows have no target.
        For loopx = 5 To 7
            dg_table(loopx, RowHeaders.param_value) = ""
        Next

        dg_table(7, RowHeaders.param_default) = ""

        ' Inlet 1 reads structure index 8 and shows it only when output 1 of the InletOpen group
        ' is connected. The raw value is divided by 10 before rounding, so 457 shows as 46.
        If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 1, TypeOfIO.Output) Then
            dg_table(5, RowHeaders.data_value) = String.Format("{0:0}", m_structHK.VentPosition(8) / 10)
        Else
            dg_table(5, RowHeaders.data_value) = ""
        End If
        ' The step count is shown whether or not the inlet is connected.
        dg_table(5, RowHeaders.param_default) = m_structHK.StepNo(8)

        If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 2, TypeOfIO.Output) Then
            dg_table(6, RowHeaders.data_value) = String.Format("{0:0}", m_structHK.VentPosition(9))
        Else
            dg_table(6, RowHeaders.data_value) = ""
        End If
        dg_table(6, RowHeaders.param_default) = m_structHK.StepNo(9)
        ' The attic position at index 10 is shown with no connection check.
        dg_table(7, RowHeaders.data_value) = String.Format("{0:0}", m_structHK.VentPosition(10))

    End Sub
    ''' <summary>
    ''' Three parallel arrays with one slot per vent; the same index in each array refers to the
    ''' same vent.
    ''' </summary>
    Protected Structure HK_Curtain_Struct
        Public VentTarget() As Short
        Public VentPosition() As Short
        Public StepNo() As Short


        ''' <summary>
        ''' TotalVent is an upper bound, not a count, so passing n gives n+1 elements.
        ''' </summary>
        Public Sub New(ByVal TotalVent As Object)
            ReDim VentTarget(TotalVent)
            ReDim VentPosition(TotalVent)
            ReDim StepNo(TotalVent)
        End Sub

    End Structure

End Class

''' <summary>
''' Overrides the row count and the conversion so that static pressure mode places curtain rows
''' ahead of the tunnel rows.
''' </summary>
Public Class HK_CurtainsBroiler
    Inherits HK_CurtainsBase

    Public Sub New(ByVal memory_version As Memory_Version)
        MyBase.New(memory_version)
    End Sub

    ''' <summary>
    ''' Same styling as the base version.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.ReadOnly = True

        dg_display.TheDataGrid.ColumnHeadersHeight = 27
        dg_display.TheDataGrid.Columns(1).HeaderText = CStr(Language("HK_CurtainTargetHeader"))
        dg_display.TheDataGrid.Columns(2).HeaderText = CStr(Language("HK_CurtainPositionHeader"))
        dg_display.TheDataGrid.Columns(3).HeaderText = CStr(Language("HK_CurtainStepHeader"))
        dg_display.TheDataGrid.Columns(0).HeaderText = ""

        dg_display.ColumnFormat(2) = "{0:0}"

        Return True

    End Function

    ''' <summary>
    ''' Chooses between two layouts on m_enumVentMode. SetRowsAndColsNum picks the row count from
    ''' the same field, so the two must agree.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim Device As modConsts.CurtainsDevices
        ' The 1-based output number within the device group being checked; it is reset for each
        ' group.
        Dim add_num As Short = 1
        Dim loopx As Integer

        If m_enumVentMode = DalnoMex.VentMode.VentModeStaticPressure Then
            ' Curtain labels fill rows from 0, one per CurtainOpen output.
            For loopx = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("CurtainOpen") - 1
                dg_table(loopx, RowHeaders.ParamName) = Language("PP_Curtain") & " " & (loopx + 1)
            Next
            ' Tunnel labels start at the row equal to the TunnelOpen count. With four tunnels they
            ' land on rows 4 to 7, just before the separator at row 8.
            For loopx = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen") - 1
                dg_table(loopx + m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen"), RowHeaders.ParamName) = Language("VentMode_Tunnel") & " " & (loopx + 1)
            Next
            dg_table(8, RowHeaders.ParamName) = ""
            dg_table(9, RowHeaders.ParamName) = Language("FirstVent")
            dg_table(10, RowHeaders.ParamName) = Language("SecondVent")
            dg_table(11, RowHeaders.ParamName) = Language("Sys_Param_Attic_Header")

            loopx = 0
            ' Devices from Curtain_1 up to the one before Tunnel_Curtain_1 fill rows from 0. loopx
            ' is not reset afterwards, so the tunnel data follows straight after the last curtain
            ' row.
            For Device = modConsts.CurtainsDevices.Curtain_1 To modConsts.CurtainsDevices.Tunnel_Curtain_1 - 1
                dg_table(loopx, RowHeaders.param_value) = m_structHK.VentTarget(Device)

                ' An unconnected curtain output shows "---". A connected one shows its raw value
                ' divided by 10 and rounded.
                If m_objDevicesGroupsManager.IsDeviceConnected("CurtainOpen", add_num, TypeOfIO.Output) Then
                    dg_table(loopx, RowHeaders.data_value) = String.Format("{0:0}", m_structHK.VentPosition(Device) / 10)
                Else
                    dg_table(loopx, RowHeaders.data_value) = "---"
                End If
                dg_table(loopx, RowHeaders.param_default) = m_structHK.StepNo(Device)

                loopx = loopx + 1
                add_num = add_num + 1
            Next

            ' Tunnel outputs are numbered from 1 in their own group.
            add_num = 1
            For Device = modConsts.CurtainsDevices.Tunnel_Curtain_1 To 7
                dg_table(loopx, RowHeaders.param_value) = m_structHK.VentTarget(Device)

                If m_objDevicesGroupsManager.IsDeviceConnected("TunnelOpen", add_num, TypeOfIO.Output) Then
                    dg_table(loopx, RowHeaders.data_value) = String.Format("{0:0}", m_structHK.VentPosition(Device) / 10)
                Else
                    dg_table(loopx, RowHeaders.data_value) = "---"
                End If
                dg_table(loopx, RowHeaders.param_default) = m_structHK.StepNo(Device)

                loopx = loopx + 1
                add_num = add_num + 1
            Next
            ' The separator and the inlet and attic target cells are cleared after the device
            ' loops.
            dg_table(8, RowHeaders.param_value) = ""
            dg_table(8, RowHeaders.data_value) = ""
            dg_table(8, RowHeaders.param_default) = ""

            For loopx = 9 To 11
                dg_table(loopx, RowHeaders.param_value) = ""
            Next

            dg_table(11, RowHeaders.param_default) = ""

            ' Inlets use indexes 8 and 9 and check their InletOpen outputs, the same way curtains
            ' and tunnels do.
            If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 1, TypeOfIO.Output) Then
                dg_table(9, RowHeaders.data_value) = String.Format("{0:0}", m_structHK.VentPosition(8) / 10)

            Else
                dg_table(9, RowHeaders.data_value) = "---"
            End If
            dg_table(9, RowHeaders.param_default) = m_structHK.StepNo(8)

            If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 2, TypeOfIO.Output) Then
                dg_table(10, RowHeaders.data_value) = String.Format("{0:0}", m_structHK.VentPosition(9) / 10)
            Else
                dg_table(10, RowHeaders.data_value) = "---"
            End If
            dg_table(10, RowHeaders.param_default) = m_structHK.StepNo(9)

            'Here: attic is no curtain 

            dg_table(11, RowHeaders.data_value) = String.Format("{0:0}", m_structHK.VentPosition(10) / 10)

            ' Without natural ventilation, every target cell is blanked across all rows counted by
            ' m_intTableTotalRows, which SetRowsAndColsNum sets to 12 in this mode.
            If m_enumNaturalVentilation = YES_NO.No Then
                For loopx = 0 To m_intTableTotalRows - 1
                    dg_table(loopx, RowHeaders.param_value) = ""
                Next
            End If
        Else

            ' Tunnel-only layout of 8 rows, matching SetRowsAndColsNum outside static pressure.
            For loopx = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen") - 1
                dg_table(loopx, RowHeaders.ParamName) = Language("VentMode_Tunnel") & " " & (loopx + 1)
            Next

            dg_table(4, RowHeaders.ParamName) = ""
            dg_table(5, RowHeaders.ParamName) = Language("FirstVent")
            dg_table(6, RowHeaders.ParamName) = Language("SecondVent")
            dg_table(7, RowHeaders.ParamName) = Language("Sys_Param_Attic_Header")

            loopx = 0
            ' Targets are never shown here, and tunnel positions are shown without a connection
            ' check.
            For Device = modConsts.CurtainsDevices.Tunnel_Curtain_1 To 7
                dg_table(loopx, RowHeaders.param_value) = ""
                dg_table(loopx, RowHeaders.data_value) = String.Format("{0:0}", m_structHK.VentPosition(Device) / 10)
                dg_table(loopx, RowHeaders.param_default) = m_structHK.StepNo(Device)
                loopx = loopx + 1
            Next

            dg_table(4, RowHeaders.param_value) = ""
            dg_table(4, RowHeaders.data_value) = ""
            dg_table(4, RowHeaders.param_default) = ""

            For loopx = 5 To 7
                dg_table(loopx, RowHeaders.param_value) = ""
            Next

            dg_table(7, RowHeaders.param_default) = ""


            ' Inlets still check their outputs and show "---" when unconnected.
            If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 1, TypeOfIO.Output) Then
                dg_table(5, RowHeaders.data_value) = String.Format("{0:0}", m_structHK.VentPosition(8) / 10)
            Else
                dg_table(5, RowHeaders.data_value) = "---"
            End If
            dg_table(5, RowHeaders.param_default) = m_structHK.StepNo(8)

            If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 2, TypeOfIO.Output) Then
                dg_table(6, RowHeaders.data_value) = String.Format("{0:0}", m_structHK.VentPosition(9) / 10)
            Else
                dg_table(6, RowHeaders.data_value) = "---"
            End If
            dg_table(6, RowHeaders.param_default) = m_structHK.StepNo(9)

            'Here: attic is no curtain 
            dg_table(7, RowHeaders.data_value) = String.Format("{0:0}", m_structHK.VentPosition(10) / 10)
        End If

    End Sub


    ''' <summary>
    ''' Uses the same vent-mode test as the conversion, so the grid has 12 rows whenever rows up to
    ''' 11 are written.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4

        If m_enumVentMode = DalnoMex.VentMode.VentModeStaticPressure Then
            m_intTableTotalRows = 12
        Else
            m_intTableTotalRows = 8
        End If
    End Sub


End Class

''' <summary>
''' Inherits the broiler grid styling and row count, but always fills the 12-row curtain, tunnel,
''' inlet and attic layout.
''' </summary>
Public Class HK_CurtainsLayers

    Inherits HK_CurtainsBroiler
    Public Sub New(ByVal memory_version As Memory_Version)

        MyBase.New(memory_version)
    End Sub


    ''' <summary>
    ''' Vent mode is not checked here. Target visibility is decided row by row from
    ''' m_objProgramSetup.NaturalVentilation, instead of clearing the column afterwards as the
    ''' broiler version does.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim Device As modConsts.CurtainsDevices
        Dim add_num As Short = 1
        Dim loopx As Integer

        For loopx = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("CurtainOpen") - 1
            dg_table(loopx, RowHeaders.ParamName) = Language("PP_Curtain") & " " & (loopx + 1)
        Next
        For loopx = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen") - 1
            dg_table(loopx + m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen"), RowHeaders.ParamName) = Language("VentMode_Tunnel") & " " & (loopx + 1)
        Next
        dg_table(8, RowHeaders.ParamName) = ""
        dg_table(9, RowHeaders.ParamName) = Language("FirstVent")
        dg_table(10, RowHeaders.ParamName) = Language("SecondVent")
        dg_table(11, RowHeaders.ParamName) = Language("Sys_Param_Attic_Header")

        loopx = 0
        For Device = modConsts.CurtainsDevices.Curtain_1 To modConsts.CurtainsDevices.Tunnel_Curtain_1 - 1
            ' Curtain targets are blank when natural ventilation is off; position and step still
            ' show.
            If m_objProgramSetup.NaturalVentilation = YES_NO.No Then
                dg_table(loopx, RowHeaders.param_value) = ""
            Else
                dg_table(loopx, RowHeaders.param_value) = m_structHK.VentTarget(Device)
            End If

            If m_objDevicesGroupsManager.IsDeviceConnected("CurtainOpen", add_num, TypeOfIO.Output) Then
                dg_table(loopx, RowHeaders.data_value) = String.Format("{0:0}", m_structHK.VentPosition(Device) / 10)
            Else
                dg_table(loopx, RowHeaders.data_value) = "---"
            End If
            dg_table(loopx, RowHeaders.param_default) = m_structHK.StepNo(Device)

            loopx = loopx + 1
            add_num = add_num + 1
        Next

        ' Numbering restarts for the TunnelOpen group, while loopx carries on from the curtain
        ' rows.
        add_num = 1
        For Device = modConsts.CurtainsDevices.Tunnel_Curtain_1 To 7
            If m_objProgramSetup.NaturalVentilation = YES_NO.No Then
                dg_table(loopx, RowHeaders.param_value) = ""
            Else
                dg_table(loopx, RowHeaders.param_value) = m_structHK.VentTarget(Device)
            End If

            If m_objDevicesGroupsManager.IsDeviceConnected("TunnelOpen", add_num, TypeOfIO.Output) Then
                dg_table(loopx, RowHeaders.data_value) = String.Format("{0:0}", m_structHK.VentPosition(Device) / 10)
            Else
                dg_table(loopx, RowHeaders.data_value) = "---"
            End If
            dg_table(loopx, RowHeaders.param_default) = m_structHK.StepNo(Device)

            loopx = loopx + 1
            add_num = add_num + 1
        Next
        dg_table(8, RowHeaders.param_value) = ""
        dg_table(8, RowHeaders.data_value) = ""
        dg_table(8, RowHeaders.param_default) = ""

        For loopx = 9 To 11
            dg_table(loopx, RowHeaders.param_value) = ""
        Next

        dg_table(11, RowHeaders.param_default) = ""

        ' Inlet and attic handling matches the broiler static pressure branch: indexes 8 and 9 for
        ' the inlets with a connection check, and index 10 for the attic unconditionally.
        If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 1, TypeOfIO.Output) Then
            dg_table(9, RowHeaders.data_value) = String.Format("{0:0}", m_structHK.VentPosition(8) / 10)

        Else
            dg_table(9, RowHeaders.data_value) = "---"
        End If
        dg_table(9, RowHeaders.param_default) = m_structHK.StepNo(8)

        If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 2, TypeOfIO.Output) Then
            dg_table(10, RowHeaders.data_value) = String.Format("{0:0}", m_structHK.VentPosition(9) / 10)
        Else
            dg_table(10, RowHeaders.data_value) = "---"
        End If
        dg_table(10, RowHeaders.param_default) = m_structHK.StepNo(9)

        'Here: attic is no curtain 

        dg_table(11, RowHeaders.data_value) = String.Format("{0:0}", m_structHK.VentPosition(10) / 10)

    End Sub

End Class
