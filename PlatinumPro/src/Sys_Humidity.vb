' Edits a humidity treatment table in a grid and moves it to and from a byte buffer, using one of
' three layouts chosen by Table_Version. InitializeTable must run first: it creates the record for
' that version, where each later class extends the one before. It also fills the combo text and
' device ID lists and sets the data size. CopyData moves fields through conv_buf and rebuilds the
' treatment text. ConvertDataFromStructureToDataTable fills the grid, ValueValidation checks edits
' and records the treatment choice, and UpdateStruct writes the grid back. Version 3 adds heater
' rows only for five controller types.
Imports DalnoMex

Public Class Sys_Humidity
    Inherits ConnectDeviceToDeviceTableBaseClass
    ''' <summary>
    ''' Fields of the version 1 record; the later versions inherit them, so one field typed as this
    ''' class can hold any version.
    ''' </summary>
    Private Class HumidityTreatmentSetPoint
        Public Humidity_Hyst As Byte
        Public Humidity_Below_heat As Byte
    End Class
    ''' <summary>
    ''' Version 2 record: adds the treatment code and the fan device ID to the version 1 fields.
    ''' </summary>
    Private Class HumidityTreatment_ExtVer2
        Inherits HumidityTreatmentSetPoint
        Public Humidity_Treatment As Byte
        Public Fan As Integer
    End Class
    ''' <summary>
    ''' Version 3 record: adds the heater treatment flag and two heater values to the version 2
    ''' fields.
    ''' </summary>
    Private Class HumidityTreatment_ExtVer3
        Inherits HumidityTreatment_ExtVer2
        Public Humidity_diff_for_heat As Single
        Public Humidity_outside_temp_by_heater As Single
        Public Humidity_by_heater As Byte
    End Class


    ''' <summary>
    ''' Holds the instance created by InitializeTable for the current Table_Version; stays Nothing
    ''' until then, so every property below needs InitializeTable to have run.
    ''' </summary>
    Private m_structHumidty As HumidityTreatmentSetPoint
    ''' <summary>
    ''' Takes the Fan value in CopyDataVer2 and CopyDataVer3 so that its DeviceNumber can build the
    ''' display name of the selected fan.
    ''' </summary>
    Private FanId As DeviceID
    ''' <summary>
    ''' Combo text entries for the treatment row, paired by position with m_intComboList. The first
    ''' two entries are the fixed options, followed by the fan names.
    ''' </summary>
    Private m_strComboList As New List(Of String)
    ''' <summary>
    ''' Device IDs matched by index to the combo entries; UpdateStruct uses the selected combo index
    ''' to pick the Fan value from here.
    ''' </summary>
    Private m_intComboList As New List(Of Integer)
    ''' <summary>
    ''' Text of the current treatment choice. CopyData sets it from the record and ValueValidation
    ''' sets it from the grid, and UpdateStruct turns it back into a treatment code.
    ''' </summary>
    Private m_strSelectedDevice As String
    Public Sub New()
        MyBase.New()
        ' Sets inherited table settings: the fixed command identifier, no column header row, and
        ' sending enabled.
        m_intTableCommandID = 108
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    'properties setting and geting 
    Public Property HumidityHyst() As Byte
        Get
            Return m_structHumidty.Humidity_Hyst
        End Get
        Set(ByVal value As Byte)
            m_structHumidty.Humidity_Hyst = value
        End Set
    End Property

    Public Property HumidityBelowheat() As Byte
        Get
            Return m_structHumidty.Humidity_Below_heat
        End Get
        Set(ByVal value As Byte)
            m_structHumidty.Humidity_Below_heat = value
        End Set
    End Property
    ''' <summary>
    ''' Needs a version 2 or 3 record; on a version 1 instance the CType cast throws
    ''' InvalidCastException.
    ''' </summary>
    Public Property HumidityTreatment() As Byte
        Get
            Return CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment
        End Get
        Set(ByVal value As Byte)
            CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment = value
        End Set
    End Property
    ''' <summary>
    ''' Stores a device ID, not a list index. Same version 2 or 3 requirement as HumidityTreatment.
    ''' </summary>
    Public Property Fan() As Integer
        Get
            Return CType(m_structHumidty, HumidityTreatment_ExtVer2).Fan
        End Get
        Set(ByVal value As Integer)
            CType(m_structHumidty, HumidityTreatment_ExtVer2).Fan = value
        End Set
    End Property
    Public Property StrComboList() As List(Of String)
        Get
            Return m_strComboList
        End Get
        Set(value As List(Of String))
            m_strComboList = value
        End Set
    End Property
    Public Property IntComboList() As List(Of Integer)
        Get
            Return m_intComboList
        End Get
        Set(value As List(Of Integer))
            m_intComboList = value
        End Set
    End Property
    Public Property strSelectedDevice() As String
        Get
            Return m_strSelectedDevice
        End Get
        Set(value As String)
            m_strSelectedDevice = value
        End Set
    End Property
    ''' <summary>
    ''' This and the next two properties need a version 3 record; any other instance makes the cast
    ''' throw.
    ''' </summary>
    Public Property HumidityOutsideTempByHeater() As Single
        Get
            Return CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_outside_temp_by_heater
        End Get
        Set(value As Single)
            CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_outside_temp_by_heater = value
        End Set
    End Property
    Public Property HumidityDiffforHeat() As Single
        Get
            Return CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_diff_for_heat
        End Get
        Set(value As Single)
            CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_diff_for_heat = value
        End Set
    End Property
    Public Property HumidityByHeater() As Byte
        Get
            Return CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_by_heater
        End Get
        Set(value As Byte)
            CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_by_heater = value
        End Set
    End Property
    ''' <summary>
    ''' Chooses the record class by Table_Version, then builds the treatment combo lists for
    ''' versions 2 and 3. A version other than 1 to 3 leaves m_structHumidty as it was.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        If Table_Version = 1 Then
            m_structHumidty = New HumidityTreatmentSetPoint
        ElseIf Table_Version = 2 Then
            m_structHumidty = New HumidityTreatment_ExtVer2
            ' Clearing first keeps a repeated InitializeTable from adding the options twice.
            m_strComboList.Clear()
            m_intComboList.Clear()
            ' The two fixed options come first, so indices 0 and 1 of the combo are "treatment by
            ' 0" and "level", matching the two NONE_DEVICE_ID entries added below.
            m_strComboList.AddRange({Language("PP_TreatmentBy0"), Language("PP_Level")})
            ' Each fan entry is the group display name followed by its device number, listed per
            ' card kind: exhaust fans for T, KS and PS, then tunnel fans in the same order.
            m_strComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesNumbers("ExhaustFan", CARD_KIND.TYPE_T, True).Select(Function(x) m_objDevicesGroupsManager.GroupNameForDisplay("ExhaustFan", CARD_KIND.TYPE_T) & x.ToString))
            m_strComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesNumbers("ExhaustFan", CARD_KIND.TYPE_KS, True).Select(Function(x) m_objDevicesGroupsManager.GroupNameForDisplay("ExhaustFan", CARD_KIND.TYPE_KS) & x.ToString))
            m_strComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesNumbers("ExhaustFan", CARD_KIND.TYPE_PS, True).Select(Function(x) m_objDevicesGroupsManager.GroupNameForDisplay("ExhaustFan", CARD_KIND.TYPE_PS) & x.ToString))
            m_strComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesNumbers("TunnelFan", CARD_KIND.TYPE_T, True).Select(Function(x) m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", CARD_KIND.TYPE_T) & x.ToString))
            m_strComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesNumbers("TunnelFan", CARD_KIND.TYPE_KS, True).Select(Function(x) m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", CARD_KIND.TYPE_KS) & x.ToString))
            m_strComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesNumbers("TunnelFan", CARD_KIND.TYPE_PS, True).Select(Function(x) m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", CARD_KIND.TYPE_PS) & x.ToString))
            ' Two placeholder IDs keep this list aligned with the two fixed text options.
            ' Selecting either of them stores NONE_DEVICE_ID as the fan.
            m_intComboList.AddRange({m_objDevicesGroupsManager.NONE_DEVICE_ID, m_objDevicesGroupsManager.NONE_DEVICE_ID})
            ' Relay output IDs for the exhaust fans and then the tunnel fans. Their positions must
            ' match the text entries added above for the index lookup in UpdateStruct to give the
            ' right device.
            m_intComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.eTypeRelayOut, True))
            m_intComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.eTypeRelayOut, True))
        ElseIf Table_Version = 3 Then
            ' Same list building as version 2; only the record class differs.
            m_structHumidty = New HumidityTreatment_ExtVer3
            m_strComboList.Clear()
            m_intComboList.Clear()
            m_strComboList.AddRange({Language("PP_TreatmentBy0"), Language("PP_Level")})
            m_strComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesNumbers("ExhaustFan", CARD_KIND.TYPE_T, True).Select(Function(x) m_objDevicesGroupsManager.GroupNameForDisplay("ExhaustFan", CARD_KIND.TYPE_T) & x.ToString))
            m_strComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesNumbers("ExhaustFan", CARD_KIND.TYPE_KS, True).Select(Function(x) m_objDevicesGroupsManager.GroupNameForDisplay("ExhaustFan", CARD_KIND.TYPE_KS) & x.ToString))
            m_strComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesNumbers("ExhaustFan", CARD_KIND.TYPE_PS, True).Select(Function(x) m_objDevicesGroupsManager.GroupNameForDisplay("ExhaustFan", CARD_KIND.TYPE_PS) & x.ToString))
            m_strComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesNumbers("TunnelFan", CARD_KIND.TYPE_T, True).Select(Function(x) m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", CARD_KIND.TYPE_T) & x.ToString))
            m_strComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesNumbers("TunnelFan", CARD_KIND.TYPE_KS, True).Select(Function(x) m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", CARD_KIND.TYPE_KS) & x.ToString))
            m_strComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesNumbers("TunnelFan", CARD_KIND.TYPE_PS, True).Select(Function(x) m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", CARD_KIND.TYPE_PS) & x.ToString))
            m_intComboList.AddRange({m_objDevicesGroupsManager.NONE_DEVICE_ID, m_objDevicesGroupsManager.NONE_DEVICE_ID})
            m_intComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.eTypeRelayOut, True))
            m_intComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.eTypeRelayOut, True))
        End If
        ' Measured after the record is created, so the data size matches the chosen version's
        ' fields.
        m_intTotalTableDataSize = Utilities.sizeof(m_structHumidty)
    End Sub
    ''' <summary>
    ''' Sends the copy to the layout method for the current version; for any other version nothing
    ''' is copied.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        ElseIf Table_Version = 2 Then
            CopyDataVer2(data_direction)
        ElseIf Table_Version = 3 Then
            CopyDataVer3(data_direction)
        End If
    End Sub
    ''' <summary>
    ''' Each ElementConverterA call moves one element between conv_buf and a field, as set by
    ''' data_direction. The call order fixes each field's place in the buffer.
    ''' </summary>
    Public Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim intDataSize As Integer = 1

        Utilities.ElementConverterA(conv_buf, m_structHumidty.Humidity_Hyst, data_direction, intDataSize)
        Utilities.ElementConverterA(conv_buf, m_structHumidty.Humidity_Below_heat, data_direction, intDataSize)
    End Sub
    ''' <summary>
    ''' Version 2 layout: hysteresis, below-heat, treatment code, fan ID. The treatment text is then
    ''' rebuilt from these values.
    ''' </summary>
    Public Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Dim intDataSize As Integer = 1

        Utilities.ElementConverterA(conv_buf, m_structHumidty.Humidity_Hyst, data_direction, intDataSize)
        Utilities.ElementConverterA(conv_buf, m_structHumidty.Humidity_Below_heat, data_direction, intDataSize)
        Utilities.ElementConverterA(conv_buf, CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment, data_direction, intDataSize)
        Utilities.ElementConverterA(conv_buf, CType(m_structHumidty, HumidityTreatment_ExtVer2).Fan, data_direction, intDataSize)
        ' Copies the fan ID into FanId in both directions, so the Case Else branch below names the
        ' fan that was just copied.
        FanId.DeviceID = CType(m_structHumidty, HumidityTreatment_ExtVer2).Fan
        If data_direction = DataDirection.FromTableToBuffer Then
            Select Case (CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment)
                Case 0
                    ' For code 0 the text comes from a language key built from the code itself,
                    ' which gives "PP_TreatmentBy0". Code 1 uses the "PP_Level" entry.
                    m_strSelectedDevice = Language("PP_TreatmentBy" & CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment)
                Case 1
                    m_strSelectedDevice = Language("PP_Level")
                Case Else
                    ' Codes 2 and above name a fan by its group display name plus its one-based
                    ' number. For example, DeviceNumber 0 shows as that group's name followed by
                    ' 1.
                    m_strSelectedDevice = m_objDevicesGroupsManager.GroupNameForDisplay(FanId.DeviceID) & (FanId.DeviceNumber + 1)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Version 3 buffer order: heater diff, outside temperature, hysteresis, below-heat, treatment,
    ''' heater flag, fan. This order is set by the calls and differs from the field order in the
    ''' classes.
    ''' </summary>
    Public Sub CopyDataVer3(ByVal data_direction As DataDirection)
        Dim intDataSize As Integer = 1

        Utilities.ElementConverterA(conv_buf, CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_diff_for_heat, data_direction, intDataSize)
        Utilities.ElementConverterA(conv_buf, CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_outside_temp_by_heater, data_direction, intDataSize)

        Utilities.ElementConverterA(conv_buf, m_structHumidty.Humidity_Hyst, data_direction, intDataSize)
        Utilities.ElementConverterA(conv_buf, m_structHumidty.Humidity_Below_heat, data_direction, intDataSize)
        Utilities.ElementConverterA(conv_buf, CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment, data_direction, intDataSize)

        Utilities.ElementConverterA(conv_buf, CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_by_heater, data_direction, intDataSize)

        Utilities.ElementConverterA(conv_buf, CType(m_structHumidty, HumidityTreatment_ExtVer2).Fan, data_direction, intDataSize)
        ' Same fan and treatment text rebuild as CopyDataVer2.
        FanId.DeviceID = CType(m_structHumidty, HumidityTreatment_ExtVer2).Fan
        If data_direction = DataDirection.FromTableToBuffer Then
            Select Case (CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment)
                Case 0
                    ' Like version 2, code 0 produces the key "PP_TreatmentBy0".
                    m_strSelectedDevice = Language("PP_TreatmentBy" & CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment)
                Case 1
                    m_strSelectedDevice = Language("PP_Level")
                Case Else
                    m_strSelectedDevice = m_objDevicesGroupsManager.GroupNameForDisplay(FanId.DeviceID) & (FanId.DeviceNumber + 1)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Sets up combo cells and formats by version. The treatment combo takes its items from
    ''' m_strComboList, so InitializeTable must run before this.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        'set the display of the grid
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        ' Column 0 holds the row labels; only column 1 can be edited.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        If Table_Version = 1 Then
            dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
            ' The combo list setter is assigned once per option, so these two lines give the
            ' No/Yes choices for the below-heat row in order.
            dg_display.ComboCellList(1, 1) = Language("PP_Yes_No0")
            dg_display.ComboCellList(1, 1) = Language("PP_Yes_No1")
        ElseIf Table_Version = 2 Then
            dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
            dg_display.ComboCellList(1, 1) = Language("PP_Yes_No0")
            dg_display.ComboCellList(1, 1) = Language("PP_Yes_No1")
            dg_display.CellPresentation(2, 1) = New DataGridViewComboBoxCell
            ' Adds every combo text entry in list order, so the selected index lines up with
            ' m_intComboList.
            For i As Int16 = 0 To m_strComboList.Count - 1
                dg_display.ComboCellList(2, 1) = m_strComboList(i)
            Next
        ElseIf Table_Version = 3 Then
            dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
            dg_display.ComboCellList(1, 1) = Language("PP_Yes_No0")
            dg_display.ComboCellList(1, 1) = Language("PP_Yes_No1")
            dg_display.CellPresentation(2, 1) = New DataGridViewComboBoxCell
            For i As Int16 = 0 To m_strComboList.Count - 1
                dg_display.ComboCellList(2, 1) = m_strComboList(i)
            Next
            ' The heater rows exist only for these five controller types; the same type list
            ' appears in SetRowsAndColsNum, ConvertDataFromStructureToDataTable and UpdateStruct
            ' and must stay the same in all four.
            Select Case m_enumPlatinumType
                Case CNTRL_TYPE.CNTRL_03_40A_Bulbs, CNTRL_TYPE.CNTRL_03_10A_Boxes, CNTRL_TYPE.CNTRL_03_10A, CNTRL_TYPE.CNTRL_03_40A_Cable, CNTRL_TYPE.CNTRL_3_10KMH
                    dg_display.CellPresentation(4, 1) = New DataGridViewComboBoxCell
                    dg_display.ComboCellList(4, 1) = Language("PP_Yes_No0")
                    dg_display.ComboCellList(4, 1) = Language("PP_Yes_No1")
                    ' The outside temperature and heater diff rows show one decimal place. Row 3
                    ' becomes a section header with no value.
                    dg_display.CellFormat(5, 1) = "{0:0.0}"
                    dg_display.CellFormat(6, 1) = "{0:0.0}"
                    dg_display.SetRowAsHeader(3, 0)

            End Select
        End If
        Return True
    End Function
    ''' <summary>
    ''' The row count must agree with the rows filled and read elsewhere: 2 for version 1, 3 for
    ''' version 2, and 7 or 3 for version 3 depending on the controller type.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        If Table_Version = 1 Then
            m_intTableTotalRows = 2
        ElseIf Me.Table_Version = 2 Then
            m_intTableTotalRows = 3
        ElseIf Table_Version = 3 Then
            Select Case m_enumPlatinumType
                Case CNTRL_TYPE.CNTRL_03_40A_Bulbs, CNTRL_TYPE.CNTRL_03_10A_Boxes, CNTRL_TYPE.CNTRL_03_10A, CNTRL_TYPE.CNTRL_03_40A_Cable, CNTRL_TYPE.CNTRL_3_10KMH
                    m_intTableTotalRows = 7
                Case Else
                    m_intTableTotalRows = 3
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Writes labels into column 0 and values into column 1, then saves a snapshot that
    ''' ValueValidation uses to restore rejected edits.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        For row As Integer = 0 To m_intTableTotalRows - 1
            ' The label key is the row plus 14, so row 0 reads "PP_Set_Points14" and row 2 reads
            ' "PP_Set_Points16". Version 3 overwrites the first three labels below.
            dg_table(row, 0, -1) = Language("PP_Set_Points" & row + 14)
        Next
        If Table_Version = 1 Then
            'copying data from structure to table
            For row As Integer = 0 To m_intTableTotalRows - 1
                dg_table(row, 0, -1) = Language("PP_Set_Points" & row + 14)
            Next
            dg_table(0, 1, -1) = m_structHumidty.Humidity_Hyst
            ' A byte 0 or 1 selects "PP_Yes_No0" or "PP_Yes_No1" as the combo text.
            dg_table(1, 1, -1) = Language("PP_Yes_No" & m_structHumidty.Humidity_Below_heat)

        ElseIf Me.Table_Version = 2 Then
            'copying data from structure to table
            For row As Integer = 0 To m_intTableTotalRows - 1
                dg_table(row, 0, -1) = Language("PP_Set_Points" & row + 14)
            Next
            dg_table(2, 0, -1) = Language("Sys_Humidity_Treatment")
            dg_table(0, 1, -1) = m_structHumidty.Humidity_Hyst
            dg_table(1, 1, -1) = Language("PP_Yes_No" & m_structHumidty.Humidity_Below_heat)
            'set table text and value 
            dg_table(2, 1, -1) = m_strSelectedDevice
        ElseIf Me.Table_Version = 3 Then
            dg_table(0, 0, -1) = Language("Sys_Humidity_struct.Humidity_Hyst")
            dg_table(1, 0, -1) = Language("Sys_Humidity_struct.Humidity_Below_heat")
            dg_table(2, 0, -1) = Language("Sys_Humidity_Treatment")
            'set table text and value 
            dg_table(0, 1, -1) = m_structHumidty.Humidity_Hyst
            dg_table(1, 1, -1) = Language("PP_Yes_No" & m_structHumidty.Humidity_Below_heat)
            dg_table(2, 1, -1) = m_strSelectedDevice
            Select Case m_enumPlatinumType
                Case CNTRL_TYPE.CNTRL_03_40A_Bulbs, CNTRL_TYPE.CNTRL_03_10A_Boxes, CNTRL_TYPE.CNTRL_03_10A, CNTRL_TYPE.CNTRL_03_40A_Cable, CNTRL_TYPE.CNTRL_3_10KMH
                    dg_table(3, 0, -1) = Language("Sys_Param_Humidity_Heater_Header")
                    dg_table(4, 0, -1) = Language("Sys_Humidity_New.Treatment_By_Heaters")
                    dg_table(5, 0, -1) = Language("Sys_Humidity_New.Treatment_Out_Temp")
                    dg_table(6, 0, -1) = Language("Sys_Humidity_New.Diff_to_Stop_Treat_By_Heaters")

                    ' The header row has an empty value, so ValueValidation returns at its empty
                    ' check for this row.
                    dg_table(3, 1, -1) = ""
                    dg_table(4, 1, -1) = Language("PP_Yes_No" & CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_by_heater)
                    ' Both heater values pass through DiffToView for display; UpdateStruct
                    ' reverses this with DiffToTransmit.
                    dg_table(5, 1, -1) = DiffToView(CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_outside_temp_by_heater)
                    dg_table(6, 1, -1) = DiffToView(CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_diff_for_heat)
            End Select

        End If
        'update help table
        UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Reads typed values from dg_table and combo selections from dg_display.Item, which gives the
    ''' selected index used both as a yes/no byte and as the m_intComboList position.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Table_Version
            Case 1
                m_structHumidty.Humidity_Hyst = dg_table(0, 1, -1)
                m_structHumidty.Humidity_Below_heat = dg_display.Item(1, 1)
            Case 2
                m_structHumidty.Humidity_Hyst = dg_table(0, 1, -1)
                m_structHumidty.Humidity_Below_heat = dg_display.Item(1, 1)
                ' Turns the chosen text back into a treatment code: the two fixed texts give 0 and
                ' 1. A name containing the exhaust or tunnel fan layout text gives 2 or 3. If no
                ' text matches, the previous code is kept.
                Select Case m_strSelectedDevice
                    Case Language("PP_TreatmentBy0")
                        CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment = 0
                    Case Language("PP_Level")
                        CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment = 1
                    Case Else
                        ' InStr returns the match position, and any nonzero position counts as
                        ' True.
                        If InStr(m_strSelectedDevice, Language("Relay_layout_ExhFan")) Then
                            CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment = 2
                        ElseIf InStr(m_strSelectedDevice, Language("Relay_layout_TunnelFan")) Then
                            CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment = 3
                        End If
                End Select
                ' Combo index 0 or 1 gives NONE_DEVICE_ID; index 2 gives the first exhaust fan
                ' relay ID.
                CType(m_structHumidty, HumidityTreatment_ExtVer2).Fan = m_intComboList(dg_display.Item(2, 1))
            ' Version 3 and any other value take this branch and cast to ExtVer2 and ExtVer3, so
            ' the record must have been created as version 3.
            Case Else
                m_structHumidty.Humidity_Hyst = dg_table(0, 1, -1)
                m_structHumidty.Humidity_Below_heat = dg_display.Item(1, 1)
                Select Case m_strSelectedDevice
                    Case Language("PP_TreatmentBy0")
                        CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment = 0
                    Case Language("PP_Level")
                        CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment = 1
                    Case Else
                        If InStr(m_strSelectedDevice, Language("Relay_layout_ExhFan")) Then
                            CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment = 2
                        ElseIf InStr(m_strSelectedDevice, Language("Relay_layout_TunnelFan")) Then
                            CType(m_structHumidty, HumidityTreatment_ExtVer2).Humidity_Treatment = 3
                        End If
                End Select
                CType(m_structHumidty, HumidityTreatment_ExtVer2).Fan = m_intComboList(dg_display.Item(2, 1))
                ' For controller types outside this list the heater fields are not read from the
                ' grid and keep their current values.
                Select Case m_enumPlatinumType
                    Case CNTRL_TYPE.CNTRL_03_40A_Bulbs, CNTRL_TYPE.CNTRL_03_10A_Boxes, CNTRL_TYPE.CNTRL_03_10A, CNTRL_TYPE.CNTRL_03_40A_Cable, CNTRL_TYPE.CNTRL_3_10KMH
                        CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_by_heater = dg_display.Item(4, 1)
                        ' Converts the displayed values back to the form sent to the device;
                        ' DiffToView is its display counterpart.
                        CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_outside_temp_by_heater = DiffToTransmit(dg_table(5, 1, -1))
                        CType(m_structHumidty, HumidityTreatment_ExtVer3).Humidity_diff_for_heat = DiffToTransmit(dg_table(6, 1, -1))
                End Select
        End Select

    End Sub
    ''' <summary>
    ''' Checks one edited cell against its row's range and restores the last accepted value from
    ''' help_array when the input is rejected.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_value As Object, max_value As Object
        Dim val = dg_table(row_num, col_num, -1)
        min_value = 0
        max_value = 0
        If row_num = 2 Then
            ' Records the treatment choice text for UpdateStruct before the combo rows return
            ' below.
            m_strSelectedDevice = val
        End If
        ' Rows 1, 2 and 4 are combo cells whose choices are already limited, so they get no range
        ' check.
        If (row_num = 1 Or row_num = 2) Or row_num = 4 Then
            Exit Sub
        End If
        'check not null even for combo box
        If val.ToString = "" Then
            ' An empty cell is refilled with its previous value instead of being saved as blank.
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Exit Sub
        End If
        Select Case row_num
            Case 0
                ' Hysteresis must be numeric and pass CheckMinus before its 1 to 10 range check;
                ' for example, 12 shows the range message and the old value returns.
                If Not Utilities.CheckMinus(val) Or Not IsNumeric(val) Then
                    dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                    Exit Sub
                End If
                min_value = 1
                max_value = 10

            Case 5
                ' The ±55 limits are passed through DiffToView so the check uses the same units as
                ' the grid shows.
                min_value = DiffToView(-55.0F)
                max_value = DiffToView(55.0F)
            Case 6
                min_value = DiffToView(-55.0F)
                max_value = DiffToView(55.0F)
        End Select
        'check minimum and maximum only for text
        If Not Utilities.CheckMinMaxValue(val, min_value, max_value) Then
            Utilities.ShowMinMaxMsg(Language("PP_Message5"), min_value, max_value)
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Exit Sub
        Else
            ' Updates the snapshot so later rejected edits go back to this value.
            help_array(row_num, col_num) = val 'change the old value to the new one
        End If
    End Sub
End Class
