' Edits the assignment of temperature sensors to devices, one row per device and one checkbox
' column per sensor. Versions 6 and 0x46 store each record as a device word plus a 16-bit sensor
' mask in temp_definition. Version 7 stores a device and a sensors value in temp_definition_ver7.
' InitializeTable fixes the record size and NOF_SENSORS, SetRowsAndColsNum counts the devices, and
' the update methods move each mask between bits and checkbox cells. get_sensor_group turns a
' device number into a group name and a number suffix for the row label.
Imports SolnoLio
Imports DalnoMex
Imports DalnoMex.Utilities


Public Class TempDefinition
    Inherits cPlatinumTable
    ''' <summary>
    ''' Entry 0 is never shown, so rows start at entry 1.
    ''' </summary>
    Private Const ARRAY_SIZE As Short = 144
    Dim temp_definition(ARRAY_SIZE - 1) As TempDefinition_Struct
    ''' <summary>
    ''' Its record length is also the default record size set in InitializeTable.
    ''' </summary>
    Protected temp_definition_ver7(ARRAY_SIZE - 1) As TempDefinition_Struct_ver7
    ''' <summary>
    ''' Nine sensors per analog input card. With two cards this becomes 18 check columns, or 16 in
    ''' versions 6 and 0x46.
    ''' </summary>
    Protected NOF_SENSORS As Integer = 9

#Region "InitializingTable"

    Public Sub New()
        MyBase.New()
        MyBase.m_intTableCommandID = &H35S
        MyBase._ShowColumnsHeader = True
        m_strTableName = "TableName_TempDef"
        enable_send_to = True
    End Sub
    ''' <summary>
    ''' The record size defaults to the version 7 record and switches to the older record, after
    ''' initialising the array, for versions 6 and 0x46. With two cards, version 7 shows 18 sensor
    ''' columns and version 6 is capped at 16.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        Dim i As Integer
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        MyBase.m_intRecordSize = Len(temp_definition_ver7(0))
        If Table_Version = &H6S Or Table_Version = &H46S Then
            For i = 0 To ARRAY_SIZE - 1
                temp_definition(i).Initialize()
            Next
            MyBase.m_intRecordSize = Len(temp_definition(0))
        End If
        If MyBase._NofAnalogInputCards = 2 Then
            NOF_SENSORS += 9
        End If
        ' The version 6 and 0x46 mask is one 16-bit word, so it holds sensors 1 to 16 only.
        If Table_Version <> 7S Then NOF_SENSORS = Math.Min(NOF_SENSORS, 16)
    End Sub

#End Region

#Region "CopyDataFromConverterBufToStructure _ CopyDataFromStructureToConvertBuf"
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = &H6S Or Table_Version = &H46S Then
            CopyDataVer6(data_direction)
        ElseIf Table_Version = 7S Then
            CopyDataVer7(data_direction)
        End If
    End Sub


    ''' <summary>
    ''' Each record holds two elements, at count and at count + 2. Records are read from position 1
    ''' with a stride of one record length.
    ''' </summary>
    Private Sub CopyDataVer6(ByVal data_direction As DataDirection)
        Dim count As Integer
        Dim pointer_index As Integer = 0
        Dim cell_index As Integer = 1
        Dim total_size As Integer = MyBase.m_intTotalTableDataSize
        Dim alementry_len As Integer = Len(temp_definition(0))

        count = cell_index
        Do While (count <= total_size)
            Utilities.ElementConverter(conv_buf, temp_definition(pointer_index).Temp_Definition(0), data_direction, count)
            Utilities.ElementConverter(conv_buf, temp_definition(pointer_index).Temp_Definition(1), data_direction, count + 2)
            pointer_index += 1
            count += alementry_len
        Loop
    End Sub

    ''' <summary>
    ''' The buffer position is passed through buf_index to both calls. count only moves in steps of
    ''' the record length, to limit how many records are handled.
    ''' </summary>
    Private Sub CopyDataVer7(ByVal data_direction As DataDirection)
        Dim count As Integer
        Dim buf_index As Integer = 1
        Dim pointer_index As Integer = 0
        Dim cell_index As Integer = 1
        Dim total_size As Integer = MyBase.m_intTotalTableDataSize
        Dim alementry_len As Integer = Len(temp_definition_ver7(0))

        count = cell_index
        Do While (count <= total_size)
            Utilities.ElementConverterA(conv_buf, temp_definition_ver7(pointer_index).device, data_direction, buf_index)
            Utilities.ElementConverterA(conv_buf, temp_definition_ver7(pointer_index).sensors, data_direction, buf_index)
            pointer_index += 1
            count += alementry_len
        Loop

    End Sub
#End Region

    ''' <summary>
    ''' The member names become part of language keys in get_sensor_group. Values from &amp;HF6 up
    ''' are reached only through its Case Else branch.
    ''' </summary>
    Private Enum Temp_Sensors_Groups
        None = &H0
        Heaters = &H1S
        Rad_Heaters = &H2S
        Tunnels = &H3S
        Exh_Fan = &H4S
        Stir_Fan = &H5S
        Cool = &H6S
        Cool_Pad = &H7S
        Foggers = &H8S
        Curtains = &H9S
        Ext_Sys = &HAS
        Tunnel_Curtain = &HBS
        ATTIC = &HF6S
        OUTSIDE = &HF7S
        Third_BROOD = &HF8S
        Second_BROOD = &HF9S
        First_BROOD = &HFAS
        FULL_HOUSE = &HFBS
        NATURAL = &HFCS
        TUNNEL_SETTING = &HFDS
    End Enum

#Region "Displaying relevant datagrid"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        If Table_Version = &H6S Or Table_Version = &H46S Or Table_Version = 7S Then
            Return DisplayDataGridVer6(dg_display)
        End If
    End Function

    ''' <summary>
    ''' All three versions use this layout. Column 0 holds the frozen, read-only device labels, and
    ''' every other column is a checkbox headed by the sensor text and its 1-based number.
    ''' </summary>
    Private Function DisplayDataGridVer6(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language("PP_R_Layout1"))
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(0).Frozen = True
        For i = 1 To m_intTableTotalColumns - 1 'm_intTableTotalColumns = NUMBER OF SENSORS + 1
            dg_display.ColumnPresentation(i) = New DataGridViewCheckBoxCell
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(i).HeaderText = CStr(Language("PP_Temp_Deff") & " " & i)
        Next
        Return True
    End Function

#End Region

#Region "Set Rows & Columns Amount"

    Public Overrides Sub SetRowsAndColsNum()
        Dim i As Integer

        ' Each sensor gets one column, plus one for the label.
        m_intTableTotalColumns = NOF_SENSORS + 1
        MyBase.m_intTableTotalRows = 0
        If Table_Version = &H6S Or Table_Version = &H46S Then
            ' Counting starts at entry 1, so entry 0 is never a row.
            For i = 1 To ARRAY_SIZE - 1
                If temp_definition(i).Temp_Definition(0) > 0 Then
                    MyBase.m_intTableTotalRows += 1
                End If
            Next
        ElseIf Table_Version = 7S Then
            For i = 1 To ARRAY_SIZE - 1
                If temp_definition_ver7(i).device > 0 Then
                    MyBase.m_intTableTotalRows += 1
                End If
            Next
        End If
    End Sub
#End Region


#Region "Copy Data From Structure To DataGrid"

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Table_Version = &H6S Or Table_Version = &H46S Then
            UpdateDataGridVer6(dg_table)
        ElseIf Table_Version = 7S Then
            UpdateDataGridVer7(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer6(ByRef dg_table As datagridTable)
        Dim i, j As Integer
        Dim var As Short
        Dim index As Integer = 1
        Dim group As String
        group = ""
        For i = 0 To m_intTableTotalRows - 1
            ' Row i shows entry i + 1, and filling stops at the first entry whose device is 0.
            If (temp_definition(i + 1).Temp_Definition(0) > 0) Then
                index = 1
                For j = 1 To NOF_SENSORS
                    var = CShort((temp_definition(i + 1).Temp_Definition(1) And index) / mul2(index))
                    ' Column j holds sensor j.
                    dg_table.AddData(var, i, j)
                Next
                ' The label is the language text for the device group, followed by the number
                ' suffix that get_sensor_group returns through its ByRef argument.
                dg_table(i, 0) = Language("Temp_def_" & get_sensor_group(CType(temp_definition(i + 1).Temp_Definition(0), Relays), group)) & " " & group
            Else
                Exit For
            End If
        Next
    End Sub

    Private Sub UpdateDataGridVer7(ByRef dg_table As datagridTable)
        Dim i, j As Integer
        Dim var As Short
        Dim index As Integer = 1
        Dim group As String
        group = ""
        For i = 0 To m_intTableTotalRows - 1
            If (temp_definition_ver7(i + 1).device > 0) Then
                index = 1
                For j = 1 To NOF_SENSORS
                    var = CShort((temp_definition_ver7(i + 1).sensors And index) / mul2(index))
                    dg_table.AddData(var, i, j)
                Next
                dg_table(i, 0) = Language("Temp_def_" & get_sensor_group(CType(temp_definition_ver7(i + 1).device, Relays), group)) & " " & group
            Else
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Maps a device number to a Temp_Sensors_Groups name and returns, through sensor_num, the text
    ''' of the Relays name from its first digit onward. Numbers from versions 6 and 0x46 are shifted
    ''' into the version 7 numbering first, so one set of ranges serves every version.
    ''' </summary>
    Private Function get_sensor_group(ByVal sensor As Relays, Optional ByRef sensor_num As String = "") As String
        Dim t As String = ""
        Dim Charage() As Char = {"1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c, "0"c}
        Dim i As Integer
        If Table_Version = &H46S Or Table_Version = &H6S Then
            ' Each value is shifted only once, so 10 becomes 18 and 40 becomes 72.
            If sensor >= 9 And sensor <= 32 Then
                sensor += 8S
            ElseIf sensor >= 33 And sensor <= 168 Then
                sensor += 32S
            End If
        End If
        sensor_num = ""
        If sensor > 0 And sensor <= 168 Then
            ' A value with no Relays name prints as its number, which starts with a digit, so the
            ' whole number becomes the suffix.
            i = sensor.ToString.IndexOfAny(Charage)
            If i > -1 Then
                sensor_num = (sensor.ToString.Substring(i))
            End If
        End If
        ' The suffix is lower-cased, and "low" and "_op" are removed.
        sensor_num = sensor_num.ToLower.Replace("low", "")
        sensor_num = sensor_num.ToLower.Replace("_op", "")

        Select Case sensor
            Case 1 To 16
                t = Temp_Sensors_Groups.Heaters.ToString
            Case 17 To 64
                t = Temp_Sensors_Groups.Rad_Heaters.ToString
            Case 65 To 84
                t = Temp_Sensors_Groups.Tunnels.ToString
            Case 85 To 94
                t = Temp_Sensors_Groups.Exh_Fan.ToString
            Case 95 To 109
                t = Temp_Sensors_Groups.Stir_Fan.ToString
            Case 110 To 113
                t = Temp_Sensors_Groups.Cool.ToString
            Case 114 To 117
                t = Temp_Sensors_Groups.Cool_Pad.ToString
            Case 118 To 121
                t = Temp_Sensors_Groups.Foggers.ToString
            Case 122 To 129
                t = Temp_Sensors_Groups.Curtains.ToString
            Case 130 To 133
                t = Temp_Sensors_Groups.Ext_Sys.ToString
            Case 134 To 135
                t = Temp_Sensors_Groups.Tunnel_Curtain.ToString
            Case Else
                ' In version 7, 253 becomes 246, which is &HF6, so the group is ATTIC. A value
                ' with no enum member prints as digits, so the language key ends in a number.
                If Table_Version = 7S And sensor >= 168 Then
                    sensor = sensor - 7S
                End If
                t = CType(sensor, Temp_Sensors_Groups).ToString
        End Select
        Return t
    End Function
#End Region


#Region "Copy Data From DataGrid To Structure"

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Table_Version = &H46S Or Table_Version = &H6S Then
            UpdateStructVer6(dg_table, dg_display)
        ElseIf Table_Version = 7S Then
            UpdateStructVer7(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer6(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Dim i, j As Integer
        Dim var As Short
        For i = 0 To m_intTableTotalRows - 1
            ' The mask is cleared first so that unticked columns drop their bits.
            temp_definition(i + 1).Temp_Definition(1) = 0
            For j = 1 To NOF_SENSORS
                If dg_table(i, j) <> "False" And dg_table(i, j) <> "0" Then
                    ' Column j sets bit j - 1. Ticking columns 1 and 3 gives 1 + 4 = 5. A cell
                    ' counts as ticked unless it reads "False" or "0". Column 16 sets the sign
                    ' bit of the Short, which a shift gives without overflow.
                    var = 1S << (j - 1)
                    temp_definition(i + 1).Temp_Definition(1) += var
                End If
            Next
        Next
    End Sub


    Private Sub UpdateStructVer7(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Dim i, j As Integer
        Dim var As Integer
        For i = 0 To m_intTableTotalRows - 1
            temp_definition_ver7(i + 1).sensors = 0
            For j = 1 To NOF_SENSORS
                If dg_table(i, j) <> "False" And dg_table(i, j) <> "0" Then
                    ' The Integer mask holds all 18 columns, and column 18 adds 2^17 = 131072. The
                    ' ^ operator gives a Double, which CInt converts.
                    var = CInt(2 ^ (j - 1))
                    temp_definition_ver7(i + 1).sensors += var
                End If
            Next
        Next
    End Sub

#End Region

#Region "Value Validation"
    ''' <summary>
    ''' No check is made for any version, because the sensor cells are checkboxes and column 0 is
    ''' read-only.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub
#End Region

End Class
