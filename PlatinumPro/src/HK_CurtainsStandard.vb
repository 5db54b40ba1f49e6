' Shows the housekeeping curtain table for the standard layout, with a grid shape that depends on
' the memory version. From version 17 the grid has 12 rows and 3 columns (label, position, step),
' covering curtains, tunnels, a spacer row, two inlets and the attic. Older versions use 8 rows
' and 4 columns, covering only tunnels, inlets and the attic. SetRowsAndColsNum,
' PrepareGridForDisplay and ConvertDataFromStructureToDataTable each branch on m_intMemoryVersion,
' and the display also checks the vent mode. Unlike the packed layout in HK_CurtainsNew, values
' here are indexed directly by each device's CurtainsDevices enum value.
Imports DalnoMex

Public Class HK_CurtainsStandard
    Inherits HK_CurtainsBase

    Public Sub New(ByVal memory_version As Memory_Version)
        ' The memory version goes to the base class, and the branches below read
        ' m_intMemoryVersion.
        MyBase.New(memory_version)
    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' The three-column headers (position, step) are used only when the memory version is at
        ' least 17 and the vent mode is natural ventilation; every other case gets the four-column
        ' headers with a target column.
        If m_intMemoryVersion >= 17 And m_enumVentMode = DalnoMex.VentMode.Natural_Ventilation Then
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
            dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.ReadOnly = True
            dg_display.TheDataGrid.ColumnHeadersHeight = 27
            dg_display.TheDataGrid.Columns(1).HeaderText = Language("HK_CurtainPositionHeader")
            dg_display.TheDataGrid.Columns(2).HeaderText = Language("HK_CurtainStepHeader")
            dg_display.TheDataGrid.Columns(0).HeaderText = ""

            ' Position sits in column 1 in this layout, so the whole-number format moves with it.
            dg_display.ColumnFormat(1) = "{0:0}"
        Else
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
            dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
            dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.ReadOnly = True
            dg_display.TheDataGrid.ColumnHeadersHeight = 27
            dg_display.TheDataGrid.Columns(1).HeaderText = Language("HK_CurtainTargetHeader")
            dg_display.TheDataGrid.Columns(2).HeaderText = Language("HK_CurtainPositionHeader")
            dg_display.TheDataGrid.Columns(3).HeaderText = Language("HK_CurtainStepHeader")
            dg_display.TheDataGrid.Columns(0).HeaderText = ""

            dg_display.ColumnFormat(2) = "{0:0}"

        End If
        Return True
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim i As Int32
        Dim DeviceNumInTable As CurtainsDevices
        Dim intDeviceNum As Short = 1

        ' These labels suit the version-17 layout; the older branch below overwrites rows 0 to 7
        ' with its own labels.
        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("CurtainOpen", TypeOfIO.Relay) - 1
            dg_table(i, 0, -1) = Language("PP_Curtain") & " " & i + 1
        Next
        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen", TypeOfIO.Relay) - 1
            dg_table(i + m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen", TypeOfIO.Relay), 0, -1) = Language("VentMode_Tunnel") & " " & i + 1
        Next
        ' Row 8 is a blank spacer between the tunnel rows and the inlet and attic rows.
        dg_table(8, 0, -1) = ""
        dg_table(9, 0, -1) = Language("FirstVent")
        dg_table(10, 0, -1) = Language("SecondVent")
        dg_table(11, 0, -1) = Language("Sys_Param_Attic_Header")

        ' From version 17 each device reads its own slot by enum value, such as
        ' VentPosition(Curtain_1); a stored position of 457 tenths shows as 46.
        If m_intMemoryVersion >= 17 Then
            i = 0
            For DeviceNumInTable = CurtainsDevices.Curtain_1 To CurtainsDevices.Curtain_4
                ' Position shows '---' when the device is disconnected, but the step is written
                ' either way.
                If m_objDevicesGroupsManager.IsDeviceConnected("CurtainOpen", intDeviceNum, TypeOfIO.Relay) Then
                    dg_table(i, 1, -1) = String.Format("{0:0}", m_structHK.VentPosition(DeviceNumInTable) / 10)
                Else
                    dg_table(i, 1, -1) = "---"
                End If
                dg_table(i, 2, -1) = m_structHK.StepNo(DeviceNumInTable)
                i += 1
                intDeviceNum += 1
            Next
            ' i continues from the curtain rows, while intDeviceNum restarts at 1 for the tunnel
            ' group.
            intDeviceNum = 1
            For DeviceNumInTable = CurtainsDevices.Tunnel_Curtain_1 To CurtainsDevices.Tunnel_Curtain_4

                If m_objDevicesGroupsManager.IsDeviceConnected("TunnelOpen", intDeviceNum, TypeOfIO.Relay) Then
                    dg_table(i, 1, -1) = String.Format("{0:0}", m_structHK.VentPosition(DeviceNumInTable) / 10)
                Else
                    dg_table(i, 1, -1) = "---"
                End If
                dg_table(i, 2, -1) = m_structHK.StepNo(DeviceNumInTable)
                i += 1
                intDeviceNum += 1
            Next
            dg_table(8, 1, -1) = ""
            dg_table(8, 2, -1) = ""

            If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 1, TypeOfIO.Relay) Then
                dg_table(9, 1, -1) = String.Format("{0:0}", m_structHK.VentPosition(CurtainsDevices.Attic_Curtain_1) / 10)
            Else
                dg_table(9, 1, -1) = "---"
            End If
            dg_table(9, 2, -1) = m_structHK.StepNo(CurtainsDevices.Attic_Curtain_1)
            If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 2, TypeOfIO.Relay) Then
                dg_table(10, 1, -1) = String.Format("{0:0}", m_structHK.VentPosition(CurtainsDevices.Attic_Curtain_2) / 10)
            Else
                dg_table(10, 1, -1) = "---"
            End If
            dg_table(10, 2, -1) = m_structHK.StepNo(CurtainsDevices.Attic_Curtain_2)
            ' The attic position is shown without a connection check, and its step cell is left
            ' blank.
            dg_table(11, 1, -1) = String.Format("{0:0}", m_structHK.VentPosition(CurtainsDevices.Attic_Curtain_3) / 10)
            dg_table(11, 2, -1) = ""
        Else
            ' Older layout: tunnel rows start at 0, row 4 is a spacer and rows 5 to 7 hold the two
            ' inlets and the attic, with column 1 (target) left empty throughout.
            For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen", TypeOfIO.Relay) - 1
                dg_table(i, 0, -1) = Language("VentMode_Tunnel") & " " & i + 1
            Next
            dg_table(4, 0, -1) = ""
            dg_table(5, 0, -1) = Language("FirstVent")
            dg_table(6, 0, -1) = Language("SecondVent")
            dg_table(7, 0, -1) = Language("Sys_Param_Attic_Header")

            i = 0
            For DeviceNumInTable = CurtainsDevices.Tunnel_Curtain_1 To CurtainsDevices.Tunnel_Curtain_4

                dg_table(i, 1, -1) = ""
                ' In this layout, tunnel positions and steps are shown without any connection
                ' check.
                dg_table(i, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(DeviceNumInTable) / 10)
                dg_table(i, 3, -1) = m_structHK.StepNo(DeviceNumInTable)
                i += 1

            Next
            dg_table(4, 1, -1) = ""
            dg_table(4, 2, -1) = ""
            dg_table(4, 3, -1) = ""
            For i = 5 To 7
                dg_table(i, 1, -1) = ""
            Next
            dg_table(7, 3, -1) = ""

            ' Only the two inlets are checked for connection; the attic position in row 7 is
            ' always shown, and its step cell is blank.
            If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 1, TypeOfIO.Relay) Then
                dg_table(5, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(CurtainsDevices.Attic_Curtain_1) / 10)
            Else
                dg_table(5, 2, -1) = "---"
            End If
            dg_table(5, 3, -1) = m_structHK.StepNo(CurtainsDevices.Attic_Curtain_1)
            If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 2, TypeOfIO.Relay) Then
                dg_table(6, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(CurtainsDevices.Attic_Curtain_2) / 10)
            Else
                dg_table(6, 2, -1) = "---"
            End If
            dg_table(6, 3, -1) = m_structHK.StepNo(CurtainsDevices.Attic_Curtain_2)
            dg_table(7, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(CurtainsDevices.Attic_Curtain_3) / 10)
        End If
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' The grid shape follows the memory version alone: 12 rows by 3 columns from version 17,
        ' otherwise 8 rows by 4 columns.
        If m_intMemoryVersion >= 17 Then
            m_intTableTotalColumns = 3
            m_intTableTotalRows = 12
        Else
            m_intTableTotalColumns = 4
            m_intTableTotalRows = 8
        End If
    End Sub
End Class
