' Presents the controller's housekeeping curtain table as a read-only grid of curtains, tunnel
' curtains, four inlets and the attic. InitializeTable allocates a single record of three parallel
' Short arrays (target, position, step) with one slot per vent. CopyData moves that record to or
' from conv_buf, and SetRowsAndColsNum fixes the grid at 15 rows by 4 columns.
' ConvertDataFromStructureToDataTable then maps the arrays onto grid rows. InitializeTable must
' run before CopyData or the conversion, because both read the arrays it allocates.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class HK_CurtainsNew
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Holds one value per vent in three parallel arrays, and the conversion reads all three with
    ''' the same index, so index k means the same vent slot in each.
    ''' </summary>
    Protected Structure HK_Curtain_Struct
        Public VentTarget() As Short
        Public VentPosition() As Short
        Public StepNo() As Short

        ''' <summary>
        ''' ReDim takes an upper bound, so passing TOTAL_VENTS - 1 (14) gives each array 15
        ''' elements, indexed 0 to 14.
        ''' </summary>
        Public Sub New(ByVal TotalVent)
            ReDim VentTarget(TotalVent)
            ReDim VentPosition(TotalVent)
            ReDim StepNo(TotalVent)
        End Sub
    End Structure

    Protected m_structHK As HK_Curtain_Struct

    ''' <summary>
    ''' Number of vent slots per array and of grid rows; the struct is built with TOTAL_VENTS - 1 as
    ''' its upper bound so the arrays hold exactly this many entries.
    ''' </summary>
    Protected Const TOTAL_VENTS As Byte = 15

    Public Sub New()

        ' Sets the command ID used for this table and asks for the table size to be read from the
        ' controller; the record layout itself is set later in InitializeTable.
        m_intTableCommandID = 307
        m_boolReadTableSizeFromController = True

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The whole struct is one record: its size from sizeof becomes both the record size and
        ' the total table data size.
        m_structHK = New HK_Curtain_Struct(TOTAL_VENTS - 1)
        struct_size = sizeof(m_structHK)
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize

    End Sub

    Public Overloads Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' Column 0 holds row labels and columns 1 to 3 show target, position and step, all centred
        ' in a read-only grid.
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.ColumnHeadersHeight = 27
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("HK_CurtainTargetHeader")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("HK_CurtainPositionHeader")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("HK_CurtainStepHeader")
        dg_display.TheDataGrid.Columns(0).HeaderText = ""

        ' Keeps the position column at whole numbers, matching the rounding done in
        ' ConvertDataFromStructureToDataTable.
        dg_display.ColumnFormat(2) = "{0:0}"

        Return True

    End Function

    ''' <summary>
    ''' Moves the single record between the struct and conv_buf in the given direction. The loops
    ''' must keep this order (all targets, then all positions, then all steps) because they share
    ''' intOffset, which starts at 1, and so decide which part of conv_buf each array lines up with.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim i As Int32
        Dim intOffset As Int32 = 1

        For i = 0 To m_structHK.VentTarget.Length - 1
            ElementConverterA(conv_buf, m_structHK.VentTarget(i), data_direction, intOffset)
        Next

        For i = 0 To m_structHK.VentPosition.Length - 1
            ElementConverterA(conv_buf, m_structHK.VentPosition(i), data_direction, intOffset)
        Next

        For i = 0 To m_structHK.StepNo.Length - 1
            ElementConverterA(conv_buf, m_structHK.StepNo(i), data_direction, intOffset)
        Next

    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        ' One label column plus target, position and step, and one row per vent slot; the row
        ' count also bounds the target-column reset at the end of
        ' ConvertDataFromStructureToDataTable.
        m_intTableTotalColumns = 4
        m_intTableTotalRows = TOTAL_VENTS

    End Sub

    ''' <summary>
    ''' intIndexVent counts only connected devices, so values are packed: the k-th connected device,
    ''' taken in the order curtains, tunnels, inlets 1 to 4, attic, reads slot k. For example, with
    ''' curtains 1 and 3 and tunnel 1 connected, curtain 1 reads slot 0, curtain 3 reads slot 1 and
    ''' tunnel 1 reads slot 2.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim DeviceNumInTable As CurtainsDevicesNew
        Dim intDeviceNum As Short = 1
        Dim i, intIndexVent As Int32

        intIndexVent = 0

        ' Curtain labels fill the first rows, and tunnel labels follow, shifted down by the
        ' curtain group's maximum size; rows 10 to 14 get fixed labels.
        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("CurtainOpen", TypeOfIO.Relay) - 1
            dg_table(i, 0, -1) = Language("PP_Curtain") & " " & i + 1
        Next

        For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen", TypeOfIO.Relay) - 1
            dg_table(i + m_objDevicesGroupsManager.MaxDevicesInGroup("CurtainOpen", TypeOfIO.Relay), 0, -1) = Language("VentMode_Tunnel") & " " & i + 1
        Next
        dg_table(10, 0, -1) = Language("FirstVent")
        dg_table(11, 0, -1) = Language("SecondVent")
        dg_table(12, 0, -1) = Language("ThirdVent")
        dg_table(13, 0, -1) = Language("ForthVent")
        dg_table(14, 0, -1) = Language("Sys_Param_Attic_Header")

        i = 0
        For DeviceNumInTable = CurtainsDevicesNew.Curtain_1 To CurtainsDevicesNew.Curtain_4
            If m_objDevicesGroupsManager.IsDeviceConnected("CurtainOpen", intDeviceNum, TypeOfIO.Relay) Then
                dg_table(i, 1, -1) = m_structHK.VentTarget(intIndexVent)
                ' Position is stored in tenths, so a stored 457 becomes 45.7, which {0:0} rounds
                ' to 46.
                dg_table(i, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(intIndexVent) / 10)
                dg_table(i, 3, -1) = m_structHK.StepNo(intIndexVent)
                intIndexVent += 1
            Else
                ' A disconnected device shows '---' and does not use up a packed slot; its step is
                ' read by the device's enum value instead of the packed counter.
                dg_table(i, 1, -1) = "---"
                dg_table(i, 2, -1) = "---"
                dg_table(i, 3, -1) = m_structHK.StepNo(DeviceNumInTable)
            End If
            i += 1
            intDeviceNum += 1
        Next
        intDeviceNum = 1
        ' i carries on from the curtain loop so tunnel rows follow the curtain rows, while
        ' intDeviceNum restarts at 1 for the tunnel group.
        For DeviceNumInTable = CurtainsDevicesNew.Tunnel_Curtain_1 To CurtainsDevicesNew.Tunnel_Curtain_6

            If m_objDevicesGroupsManager.IsDeviceConnected("TunnelOpen", intDeviceNum, TypeOfIO.Relay) Then
                dg_table(i, 1, -1) = m_structHK.VentTarget(intIndexVent)
                dg_table(i, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(intIndexVent) / 10)
                dg_table(i, 3, -1) = m_structHK.StepNo(intIndexVent)
                intIndexVent += 1
            Else
                dg_table(i, 1, -1) = "---"
                dg_table(i, 2, -1) = "---"
                dg_table(i, 3, -1) = m_structHK.StepNo(DeviceNumInTable)
            End If
            i += 1
            intDeviceNum += 1
        Next

        ' Inlet and attic rows have no target, so column 1 is cleared for them.
        For i = 10 To 14

            dg_table(i, 1, -1) = ""

        Next

        ' Each connected inlet takes the next packed slot for position and step; a disconnected
        ' one gets its step from the matching Attic_Curtain enum value.
        If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 1, TypeOfIO.Relay) Then
            dg_table(10, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(intIndexVent) / 10)
            dg_table(10, 3, -1) = m_structHK.StepNo(intIndexVent)
            intIndexVent += 1
        Else
            dg_table(10, 2, -1) = "---"
            dg_table(10, 3, -1) = m_structHK.StepNo(CurtainsDevicesNew.Attic_Curtain_1)
        End If
        If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 2, TypeOfIO.Relay) Then
            dg_table(11, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(intIndexVent) / 10)
            dg_table(11, 3, -1) = m_structHK.StepNo(intIndexVent)
            intIndexVent += 1
        Else
            dg_table(11, 2, -1) = "---"
            dg_table(11, 3, -1) = m_structHK.StepNo(CurtainsDevicesNew.Attic_Curtain_2)
        End If
        If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 3, TypeOfIO.Relay) Then
            dg_table(12, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(intIndexVent) / 10)
            dg_table(12, 3, -1) = m_structHK.StepNo(intIndexVent)
            intIndexVent += 1
        Else
            dg_table(12, 2, -1) = "---"
            dg_table(12, 3, -1) = m_structHK.StepNo(CurtainsDevicesNew.Attic_Curtain_3)
        End If
        If m_objDevicesGroupsManager.IsDeviceConnected("InletOpen", 4, TypeOfIO.Relay) Then
            dg_table(13, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(intIndexVent) / 10)
            dg_table(13, 3, -1) = m_structHK.StepNo(intIndexVent)
            intIndexVent += 1
        Else
            dg_table(13, 2, -1) = "---"
            dg_table(13, 3, -1) = m_structHK.StepNo(CurtainsDevicesNew.Attic_Curtain_4)
        End If
        ' The attic comes last in the packed order, so its slot is read without advancing the
        ' counter, and its step cell is always left blank.
        If m_objDevicesGroupsManager.IsDeviceConnected("AtticOpen", 1, TypeOfIO.Relay) Then
            dg_table(14, 2, -1) = String.Format("{0:0}", m_structHK.VentPosition(intIndexVent) / 10)
        Else
            dg_table(14, 2, -1) = "---"
        End If
        dg_table(14, 3, -1) = ""


        ' For the listed controller types, or for any other type when natural ventilation is not
        ' Yes, the whole target column is replaced with '---', including the inlet and attic rows
        ' cleared above; otherwise the targets stay as filled.
        Select Case m_enumPlatinumType
            Case ControllerType.GPM_750_FF, ControllerType.GPM_1000_FF, ControllerType.GPM_1008, ControllerType.GPM_1016
                For i = 0 To m_intTableTotalRows - 1
                    dg_table(i, 1, -1) = "---"
                Next
            Case Else
                If m_enumNaturalVentilation <> YES_NO.Yes Then
                    For i = 0 To m_intTableTotalRows - 1
                        dg_table(i, 1, -1) = "---"
                    Next
                End If
        End Select

    End Sub
End Class
