' Edits a controller's CO2 treatment settings in a two-column grid, using one of three table
' layouts picked by Table_Version. InitializeTable must run first: it creates the settings object
' of the matching class, where each layout's class adds fields to the one before, and it fills the
' fan choice lists that later steps read. CopyData moves the fields between that object and
' conv_buf in the layout's order, ConvertDataFromStructureToDataTable and PrepareGridForDisplay
' show them, ValueValidation checks edits, and UpdateStruct writes the grid back into the object.
' m_strSelectedDevice carries the chosen treatment text from one of these steps to the next.
Imports DalnoMex.Utilities
Imports DalnoMex


''' <summary>
''' Version 1 shows one row and version 2 shows two rows; version 3 shows two or six rows, depending
''' on the controller type.
''' </summary>
Public Class Sys_CO2
    Inherits ConnectDeviceToDeviceTableBaseClass

    ''' <summary>
    ''' Version 1 layout is a single byte, shown as a yes/no choice through the "PP_Yes_No" text key
    ''' with the value appended.
    ''' </summary>
    Private Class CO2TreatmentSetPoint
        Public Treatment_Below As Byte
    End Class
    ''' <summary>
    ''' Version 2 adds the treatment code and the chosen fan's device ID. UpdateStruct sets the code
    ''' to 0 or 1 for the two text options, 2 for an exhaust fan and 3 for a tunnel fan.
    ''' </summary>
    Private Class CO2Treatment_ExtVer2
        Inherits CO2TreatmentSetPoint
        Public CO2_Treatment As Byte
        Public Fan As Int32
    End Class
    ''' <summary>
    ''' Version 3 adds heater settings: the two Single values are shown through DiffToView and
    ''' stored through DiffToTransmit, and CO2ByHeater is a yes/no byte.
    ''' </summary>
    Private Class CO2Treatment_ExtVer3
        Inherits CO2Treatment_ExtVer2
        Public DiffForHeat As Single
        Public OutTempByHeat As Single
        Public CO2ByHeater As Byte
    End Class


    ''' <summary>
    ''' Holds an instance of one of the three classes, chosen in InitializeTable. It is Nothing
    ''' until then, and the version-specific members reach the added fields with DirectCast.
    ''' </summary>
    Dim m_structCO2 As CO2TreatmentSetPoint
    ''' <summary>
    ''' Takes the fan ID on each version 2 or 3 data copy, so the display name and device number of
    ''' that fan can be derived from it.
    ''' </summary>
    Dim FanId As DeviceID
    ''' <summary>
    ''' Display texts for the treatment combo cell; entry i goes with entry i of m_intComboList.
    ''' </summary>
    Private m_strComboList As New List(Of String)
    ''' <summary>
    ''' Device IDs that match m_strComboList by position. The first two are NONE_DEVICE_ID for the
    ''' two text-only options, and UpdateStruct indexes this list with the position picked in the
    ''' grid.
    ''' </summary>
    Private m_intComboList As New List(Of Integer)
    ''' <summary>
    ''' Text of the current treatment choice. CopyData sets it from the structure, ValueValidation
    ''' sets it from the grid, and UpdateStruct decodes it back into a code.
    ''' </summary>
    Private m_strSelectedDevice As String

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 134
        m_strTableName = "Sys_Param_CO2"
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' Fan and CO2Treatment cast to the version 2 class, so they throw InvalidCastException while a
    ''' version 1 object is held; the heater properties further down need the version 3 class.
    ''' </summary>
    Public Property Fan() As Integer
        Get
            Return DirectCast(m_structCO2, CO2Treatment_ExtVer2).Fan
        End Get
        Set(ByVal value As Integer)
            DirectCast(m_structCO2, CO2Treatment_ExtVer2).Fan = value
        End Set
    End Property
    Public Property StrComboList() As List(Of String)
        Get
            Return m_strComboList
        End Get
        Set(ByVal value As List(Of String))
            m_strComboList = value
        End Set
    End Property
    Public Property IntComboList() As List(Of Integer)
        Get
            Return m_intComboList
        End Get
        Set(ByVal value As List(Of Integer))
            m_intComboList = value
        End Set
    End Property
    Public Property strSelectedDevice() As String
        Get
            Return m_strSelectedDevice
        End Get
        Set(ByVal value As String)
            m_strSelectedDevice = value
        End Set
    End Property
    Public Property CO2Belowheat() As Byte
        Get
            Return m_structCO2.Treatment_Below
        End Get
        Set(ByVal value As Byte)
            m_structCO2.Treatment_Below = value
        End Set
    End Property
    Public Property CO2Treatment() As Byte
        Get
            Return DirectCast(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment
        End Get
        Set(ByVal value As Byte)
            DirectCast(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment = value
        End Set
    End Property
    Public Property CO2ByHeater() As Byte
        Get
            Return DirectCast(m_structCO2, CO2Treatment_ExtVer3).CO2ByHeater
        End Get
        Set(ByVal value As Byte)
            DirectCast(m_structCO2, CO2Treatment_ExtVer3).CO2ByHeater = value
        End Set
    End Property
    Public Property OutTempByHeat() As Single
        Get
            Return DirectCast(m_structCO2, CO2Treatment_ExtVer3).OutTempByHeat
        End Get
        Set(ByVal value As Single)
            DirectCast(m_structCO2, CO2Treatment_ExtVer3).OutTempByHeat = value
        End Set
    End Property
    Public Property DiffForHeat() As Single
        Get
            Return DirectCast(m_structCO2, CO2Treatment_ExtVer3).DiffForHeat
        End Get
        Set(ByVal value As Single)
            DirectCast(m_structCO2, CO2Treatment_ExtVer3).DiffForHeat = value
        End Set
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Version 1 has no fan choice, so the combo lists are not built for it.
        If (Table_Version = 1) Then
            m_structCO2 = New CO2TreatmentSetPoint
        ElseIf (Table_Version = 2) Then
            m_structCO2 = New CO2Treatment_ExtVer2
            ' Clearing first keeps a repeated InitializeTable call from appending every entry a
            ' second time.
            m_strComboList.Clear()
            m_intComboList.Clear()
            ' The two text options take positions 0 and 1, which match treatment codes 0 and 1.
            m_strComboList.AddRange(New String() {Language("PP_TreatmentBy0"), Language("PP_Level")})
            ' For each fan group and card kind, each entry is the group's display name followed by
            ' a device number, so devices numbered 1 and 2 give two entries ending in "1" and "2".
            m_strComboList.AddRange(From x In m_objDevicesGroupsManager.GroupDevicesNumbers("ExhaustFan", CARD_KIND.RELAY, True) Select m_objDevicesGroupsManager.GroupNameForDisplay("ExhaustFan", CARD_KIND.RELAY) & x.ToString)
            m_strComboList.AddRange(From x In m_objDevicesGroupsManager.GroupDevicesNumbers("ExhaustFan", CARD_KIND.IN_16, True) Select m_objDevicesGroupsManager.GroupNameForDisplay("ExhaustFan", CARD_KIND.IN_16) & x.ToString)
            m_strComboList.AddRange(From x In m_objDevicesGroupsManager.GroupDevicesNumbers("ExhaustFan", CARD_KIND.IO_16_9, True) Select m_objDevicesGroupsManager.GroupNameForDisplay("ExhaustFan", CARD_KIND.IO_16_9) & x.ToString)
            m_strComboList.AddRange(From x In m_objDevicesGroupsManager.GroupDevicesNumbers("TunnelFan", CARD_KIND.RELAY, True) Select m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", CARD_KIND.RELAY) & x.ToString)
            m_strComboList.AddRange(From x In m_objDevicesGroupsManager.GroupDevicesNumbers("TunnelFan", CARD_KIND.IN_16, True) Select m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", CARD_KIND.IN_16) & x.ToString)
            m_strComboList.AddRange(From x In m_objDevicesGroupsManager.GroupDevicesNumbers("TunnelFan", CARD_KIND.IO_16_9, True) Select m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", CARD_KIND.IO_16_9) & x.ToString)
            '--------------------------- IntComboList
            m_intComboList.AddRange(New Integer() {m_objDevicesGroupsManager.NONE_DEVICE_ID, m_objDevicesGroupsManager.NONE_DEVICE_ID})
            ' IDs are added exhaust fans first, then tunnel fans, the same group order as the
            ' names above, so that position i in both lists refers to the same fan.
            m_intComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.TYPE_OUTPUT, True))
            m_intComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.TYPE_OUTPUT, True))
        Else
            ' Every version other than 1 and 2 gets the version 3 object; the list setup is the
            ' same as for version 2.
            m_structCO2 = New CO2Treatment_ExtVer3
            m_strComboList.Clear()
            m_intComboList.Clear()
            m_strComboList.AddRange(New String() {Language("PP_TreatmentBy0"), Language("PP_Level")})
            m_strComboList.AddRange(From x In m_objDevicesGroupsManager.GroupDevicesNumbers("ExhaustFan", CARD_KIND.RELAY, True) Select m_objDevicesGroupsManager.GroupNameForDisplay("ExhaustFan", CARD_KIND.RELAY) & x.ToString)
            m_strComboList.AddRange(From x In m_objDevicesGroupsManager.GroupDevicesNumbers("ExhaustFan", CARD_KIND.IN_16, True) Select m_objDevicesGroupsManager.GroupNameForDisplay("ExhaustFan", CARD_KIND.IN_16) & x.ToString)
            m_strComboList.AddRange(From x In m_objDevicesGroupsManager.GroupDevicesNumbers("ExhaustFan", CARD_KIND.IO_16_9, True) Select m_objDevicesGroupsManager.GroupNameForDisplay("ExhaustFan", CARD_KIND.IO_16_9) & x.ToString)
            m_strComboList.AddRange(From x In m_objDevicesGroupsManager.GroupDevicesNumbers("TunnelFan", CARD_KIND.RELAY, True) Select m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", CARD_KIND.RELAY) & x.ToString)
            m_strComboList.AddRange(From x In m_objDevicesGroupsManager.GroupDevicesNumbers("TunnelFan", CARD_KIND.IN_16, True) Select m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", CARD_KIND.IN_16) & x.ToString)
            m_strComboList.AddRange(From x In m_objDevicesGroupsManager.GroupDevicesNumbers("TunnelFan", CARD_KIND.IO_16_9, True) Select m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", CARD_KIND.IO_16_9) & x.ToString)
            '--------------------------- IntComboList
            m_intComboList.AddRange(New Integer() {m_objDevicesGroupsManager.NONE_DEVICE_ID, m_objDevicesGroupsManager.NONE_DEVICE_ID})
            m_intComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.TYPE_OUTPUT, True))
            m_intComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.TYPE_OUTPUT, True))
        End If

        ' The data size is taken from the object created above, so it grows with the version.
        m_intTotalTableDataSize = Utilities.sizeof(m_structCO2)
    End Sub

    ''' <summary>
    ''' Dispatches on Table_Version the same way InitializeTable does, so the object always has the
    ''' fields that the chosen routine casts to.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If (Table_Version = 1) Then
            CopyDataVer1(data_direction)
        ElseIf (Table_Version = 2) Then
            CopyDataVer2(data_direction)
        Else
            CopyDataVer3(data_direction)
        End If
    End Sub

    Public Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim li_size As Integer = 1

        ' This single byte is the whole version 1 layout.
        ElementConverterA(conv_buf, m_structCO2.Treatment_Below, data_direction, li_size)
    End Sub
    Public Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Dim li_size As Integer = 1

        ' The call order sets the field order in conv_buf: the below-heat flag, then the treatment
        ' code, then the fan ID.
        ElementConverterA(conv_buf, m_structCO2.Treatment_Below, data_direction, li_size)
        ElementConverterA(conv_buf, DirectCast(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment, data_direction, li_size)
        ElementConverterA(conv_buf, DirectCast(m_structCO2, CO2Treatment_ExtVer2).Fan, data_direction, li_size)
        ' Copied so that FanId can supply the display name and device number of the stored fan.
        FanId.DeviceID = DirectCast(m_structCO2, CO2Treatment_ExtVer2).Fan

        ' The choice text is rebuilt from the code only when copying into the table; in the other
        ' direction m_strSelectedDevice keeps the text the grid set.
        If (data_direction = DataDirection.FromGridToTable) Then
            Select Case DirectCast(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment
                Case 0
                    ' Code 0 maps to the "PP_TreatmentBy0" text key and code 1 to "PP_Level"; any
                    ' higher code names the selected fan.
                    m_strSelectedDevice = Language("PP_TreatmentBy" & DirectCast(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment)
                Case 1
                    m_strSelectedDevice = Language("PP_Level")
                Case Else
                    ' For codes 2 and above the text is the fan's group display name followed by
                    ' its device number plus one, so DeviceNumber 2 shows as a name ending in "3".
                    m_strSelectedDevice = m_objDevicesGroupsManager.GroupNameForDisplay(FanId.DeviceID) & (FanId.DeviceNumber + 1)
            End Select
        End If
    End Sub

    Public Sub CopyDataVer3(ByVal data_direction As DataDirection)
        Dim li_size As Integer = 1
        ' The version 3 order differs from the class field order: DiffForHeat, OutTempByHeat,
        ' below-heat flag, treatment code, CO2ByHeater, then the fan ID. Reordering these calls
        ' changes the buffer layout.
        ElementConverterA(conv_buf, DirectCast(m_structCO2, CO2Treatment_ExtVer3).DiffForHeat, data_direction, li_size)
        ElementConverterA(conv_buf, DirectCast(m_structCO2, CO2Treatment_ExtVer3).OutTempByHeat, data_direction, li_size)
        ElementConverterA(conv_buf, m_structCO2.Treatment_Below, data_direction, li_size)
        ElementConverterA(conv_buf, DirectCast(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment, data_direction, li_size)
        ElementConverterA(conv_buf, DirectCast(m_structCO2, CO2Treatment_ExtVer3).CO2ByHeater, data_direction, li_size)
        ElementConverterA(conv_buf, DirectCast(m_structCO2, CO2Treatment_ExtVer2).Fan, data_direction, li_size)
        FanId.DeviceID = DirectCast(m_structCO2, CO2Treatment_ExtVer2).Fan

        ' Rebuilds the choice text from the code in the same way as CopyDataVer2.
        If (data_direction = DataDirection.FromGridToTable) Then
            Select Case DirectCast(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment
                Case 0
                    m_strSelectedDevice = Language("PP_TreatmentBy" & DirectCast(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment)
                Case 1
                    m_strSelectedDevice = Language("PP_Level")
                Case Else
                    m_strSelectedDevice = m_objDevicesGroupsManager.GroupNameForDisplay(FanId.DeviceID) & (FanId.DeviceNumber + 1)
            End Select
        End If
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' Column 0 holds the row labels and is locked, while column 1 holds the values and is
        ' centered.
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        If (Table_Version = 1) Then
            ' Successive assignments add "PP_Yes_No0" and then "PP_Yes_No1", so a choice's
            ' position in the combo equals the stored byte 0 or 1.
            dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
            dg_display.ComboCellList(0, 1) = Language("PP_Yes_No0")
            dg_display.ComboCellList(0, 1) = Language("PP_Yes_No1")
        ElseIf (Table_Version = 2) Then
            dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
            dg_display.ComboCellList(0, 1) = Language("PP_Yes_No0")
            dg_display.ComboCellList(0, 1) = Language("PP_Yes_No1")

            dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
            ' Entries are added in m_strComboList order so that the selected position lines up
            ' with m_intComboList in UpdateStruct.
            For i As Int16 = 0 To (m_strComboList.Count - 1)
                dg_display.ComboCellList(1, 1) = m_strComboList(i)
            Next
        ElseIf (Table_Version = 3) Then
            dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
            dg_display.ComboCellList(0, 1) = Language("PP_Yes_No0")
            dg_display.ComboCellList(0, 1) = Language("PP_Yes_No1")

            dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
            For i As Int16 = 0 To (m_strComboList.Count - 1)
                dg_display.ComboCellList(1, 1) = m_strComboList(i)
            Next

            ' The four HPR controller types get no heater rows, which matches the two rows set for
            ' them in SetRowsAndColsNum.
            Select Case m_enumPlatinumType
                Case ControllerType.ePlat_HPR_3, ControllerType.ePlat_HPR_3_TPLC, ControllerType.ePlat_HPR7, ControllerType.ePlat_HPR7_TPLC
                    ' avoid having CO2 by heater
                Case Else
                    ' Row 2 becomes a header row. Row 3 is a yes/no combo for CO2ByHeater, and
                    ' rows 4 and 5 show one decimal place.
                    dg_display.SetRowAsHeader(2, 0)
                    dg_display.CellPresentation(3, 1) = New DataGridViewComboBoxCell
                    dg_display.ComboCellList(3, 1) = Language("PP_Yes_No0")
                    dg_display.ComboCellList(3, 1) = Language("PP_Yes_No1")
                    dg_display.CellFormat(4, 1) = "{0:0.0}"
                    dg_display.CellFormat(5, 1) = "{0:0.0}"

            End Select
        End If
        ' Always reports success.
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        If (Table_Version = 1) Then
            m_intTableTotalRows = 1
        ElseIf (Table_Version = 2) Then
            m_intTableTotalRows = 2
        ElseIf (Table_Version = 3) Then
            ' For version 3 the six rows are: 0 below-heat flag, 1 treatment, 2 heater header, 3
            ' CO2ByHeater, 4 OutTempByHeat, 5 DiffForHeat. The HPR types keep only the first two.
            Select Case m_enumPlatinumType
                Case ControllerType.ePlat_HPR_3, ControllerType.ePlat_HPR_3_TPLC, ControllerType.ePlat_HPR7, ControllerType.ePlat_HPR7_TPLC
                    m_intTableTotalRows = 2
                Case Else
                    m_intTableTotalRows = 6
            End Select
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' The row 0 label is set for every version.
        dg_table(0, 0) = Language("Sys_CO2Level_Struct.CO2TreatmentBelowHeat")
        If (Table_Version = 1) Then
            ' The byte is appended to the text key, so 0 selects "PP_Yes_No0" and 1 selects
            ' "PP_Yes_No1".
            dg_table(0, 1) = Language("PP_Yes_No" & m_structCO2.Treatment_Below)
        ElseIf (Table_Version = 2) Then
            dg_table(1, 0) = Language("Sys_CO2_Treatment")
            dg_table(0, 1) = Language("PP_Yes_No" & m_structCO2.Treatment_Below)
            ' The treatment cell shows m_strSelectedDevice, which CopyData or ValueValidation has
            ' to set first.
            dg_table(1, 1) = m_strSelectedDevice
        ElseIf (Table_Version = 3) Then
            dg_table(1, 0) = Language("Sys_CO2_Treatment")
            dg_table(0, 1) = Language("PP_Yes_No" & m_structCO2.Treatment_Below)
            dg_table(1, 1) = m_strSelectedDevice
            Select Case m_enumPlatinumType
                Case ControllerType.ePlat_HPR_3, ControllerType.ePlat_HPR_3_TPLC, ControllerType.ePlat_HPR7, ControllerType.ePlat_HPR7_TPLC
                    ' avoid having CO2 by heater
                Case Else
                    dg_table(2, 0) = Language("Sys_Param_CO2_Heater_Header")
                    dg_table(3, 0) = Language("Sys_CO2_New.CO2ByHeater")
                    dg_table(4, 0) = Language("Sys_CO2_New.OutTempByHeat")
                    dg_table(5, 0) = Language("Sys_CO2_New.DiffForHeat")
                    ' The header row has an empty value cell.
                    dg_table(2, 1) = ""
                    dg_table(3, 1) = Language("PP_Yes_No" & DirectCast(m_structCO2, CO2Treatment_ExtVer3).CO2ByHeater)
                    ' Both heater temperatures pass through DiffToView for display; UpdateStruct
                    ' converts them back with DiffToTransmit.
                    dg_table(4, 1) = DiffToView(DirectCast(m_structCO2, CO2Treatment_ExtVer3).OutTempByHeat)
                    dg_table(5, 1) = DiffToView(DirectCast(m_structCO2, CO2Treatment_ExtVer3).DiffForHeat)
            End Select
        End If
        ' Refreshes help_array from the table so that ValueValidation can put a rejected cell back
        ' to the last value shown.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If (Table_Version = 1) Then
            ' The display grid's value for the yes/no cell is stored as the byte, in line with the
            ' 0/1 order of the combo entries.
            m_structCO2.Treatment_Below = dg_display(0, 1)
        ElseIf (Table_Version = 2) Then
            m_structCO2.Treatment_Below = dg_display(0, 1)
            ' Decodes the choice text into a code. An exact match with either text option gives 0
            ' or 1; otherwise the text is searched for the exhaust fan or tunnel fan label, giving
            ' 2 or 3. If neither label is found, the previous code stays.
            Select Case m_strSelectedDevice
                Case Language("PP_TreatmentBy0")
                    DirectCast(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment = 0
                Case Language("PP_Level")
                    DirectCast(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment = 1
                Case Else
                    If (InStr(m_strSelectedDevice, Language("Relay_layout_ExhFan")) <> 0) Then
                        DirectCast(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment = 2
                    ElseIf (InStr(m_strSelectedDevice, Language("Relay_layout_TunnelFan")) <> 0) Then
                        DirectCast(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment = 3
                    End If
            End Select
            ' The combo position selected in the display grid indexes m_intComboList, so positions
            ' 0 and 1 store NONE_DEVICE_ID and later positions store the matching fan ID.
            DirectCast(m_structCO2, CO2Treatment_ExtVer2).Fan = m_intComboList(dg_display(1, 1))
        ElseIf (Table_Version = 3) Then
            m_structCO2.Treatment_Below = dg_display(0, 1)
            ' Same decoding of the choice text as for version 2.
            Select Case m_strSelectedDevice
                Case Language("PP_TreatmentBy0")
                    DirectCast(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment = 0
                Case Language("PP_Level")
                    DirectCast(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment = 1
                Case Else
                    If (InStr(m_strSelectedDevice, Language("Relay_layout_ExhFan")) <> 0) Then
                        DirectCast(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment = 2
                    ElseIf (InStr(m_strSelectedDevice, Language("Relay_layout_TunnelFan")) <> 0) Then
                        DirectCast(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment = 3
                    End If
            End Select
            DirectCast(m_structCO2, CO2Treatment_ExtVer2).Fan = m_intComboList(dg_display(1, 1))
            Select Case m_enumPlatinumType
                Case ControllerType.ePlat_HPR_3, ControllerType.ePlat_HPR_3_TPLC, ControllerType.ePlat_HPR7, ControllerType.ePlat_HPR7_TPLC
                    ' avoid having CO2 by heater
                Case Else
                    ' The heater fields are written only when rows 3 to 5 exist; for the HPR types
                    ' they keep the values last copied in.
                    DirectCast(m_structCO2, CO2Treatment_ExtVer3).CO2ByHeater = dg_display(3, 1)
                    DirectCast(m_structCO2, CO2Treatment_ExtVer3).OutTempByHeat = DiffToTransmit(dg_table(4, 1))
                    DirectCast(m_structCO2, CO2Treatment_ExtVer3).DiffForHeat = DiffToTransmit(dg_table(5, 1))
            End Select
        End If
    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_value As Object = 0
        Dim max_value As Object = 0
        Dim new_value As Object
        new_value = dg_table(row_num, col_num)

        ' Row 1 is the treatment combo, and its text is kept so that UpdateStruct can decode it
        ' later.
        If (row_num = 1) Then
            m_strSelectedDevice = CStr(new_value)
        End If

        ' The range check covers only version 3 rows 4 and 5; edits to other rows pass through
        ' unchecked.
        If (Table_Version = 3) Then
            Select Case row_num
                Case 4, 5
                    ' The limits -55 and 55 are converted with DiffToView so they are in the same
                    ' units as the shown value.
                    min_value = DiffToView(-55)
                    max_value = DiffToView(55)
                    If (Not CheckMinMaxValue(new_value, min_value, max_value)) Then
                        ShowMinMaxMsg(Language("PP_Message5"), min_value, max_value)
                        ' A rejected value is replaced by the last accepted one from help_array,
                        ' and the method returns.
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                        Exit Sub
                    Else
                        ' An accepted value becomes the new restore point for later rejections.
                        help_array(row_num, col_num) = new_value
                    End If
            End Select
        End If
    End Sub

End Class
