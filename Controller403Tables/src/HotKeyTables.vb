
''' <summary>
''' Live light status (command 130): the signal light, light spike and natural light flags, then per
''' light its relay state, target and current intensity. 255 means not installed.
''' </summary>
Public Class HK_Light
    Inherits SolnoLio.cPlatinumTable

    Protected Structure HK_Light_Struct
        Public SignalLight As Byte
        Public LightSpike As Byte
        Public NaturalLight As Byte
        Public LightRelay() As Byte
        Public LightTarget() As Byte
        Public LightCurrent() As Byte
    End Structure

    Protected Const MAX_LIGHTS As Integer = 10
    Protected m_structHK As HK_Light_Struct
    ''' <summary>
    ''' Names of LIGHT1 to LIGHT4 in Relays enumeration order, filled by InitializeTable. Its count
    ''' sets the rows and how many of each per-light value are copied, and must stay within
    ''' MAX_LIGHTS.
    ''' </summary>
    Protected m_strListLightMultiLang As New List(Of String)

    Public Sub New()
        m_intTableCommandID = 130
        _ShowColumnsHeader = True
        ' Visual Basic allows no bound on an array declared in a structure, so the three per-light
        ' arrays are sized here to MAX_LIGHTS.
        ReDim m_structHK.LightRelay(MAX_LIGHTS - 1)
        ReDim m_structHK.LightTarget(MAX_LIGHTS - 1)
        ReDim m_structHK.LightCurrent(MAX_LIGHTS - 1)
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Each call appends, so a single call per instance keeps one name per light.
        For relay As Ralsator.modConsts.Relays = Ralsator.modConsts.Relays.LIGHT1 To Ralsator.modConsts.Relays.LIGHT4
            m_strListLightMultiLang.Add(GetRelayLanguageString(relay))
        Next
    End Sub

    ''' <summary>One relay, target and current per light named in m_strListLightMultiLang.</summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Values are grouped, not interleaved: three flags, then all relay states, then all
        ' targets, then all currents. Before InitializeTable the name list is empty and only the
        ' flags are copied.
        Dim offset As Integer = 1
        ElementConverterA(conv_buf, m_structHK.SignalLight, data_direction, offset)
        ElementConverterA(conv_buf, m_structHK.LightSpike, data_direction, offset)
        ElementConverterA(conv_buf, m_structHK.NaturalLight, data_direction, offset)
        For i As Integer = 0 To m_strListLightMultiLang.Count - 1
            ElementConverterA(conv_buf, m_structHK.LightRelay(i), data_direction, offset)
        Next
        For i As Integer = 0 To m_strListLightMultiLang.Count - 1
            ElementConverterA(conv_buf, m_structHK.LightTarget(i), data_direction, offset)
        Next
        For i As Integer = 0 To m_strListLightMultiLang.Count - 1
            ElementConverterA(conv_buf, m_structHK.LightCurrent(i), data_direction, offset)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' The whole grid is read-only, which is why UpdateStruct and ValueValidation have nothing
        ' to do.
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.TheDataGrid.Columns(1).HeaderText = CStr(Language.Item("Relay"))
        dg_display.TheDataGrid.Columns(2).HeaderText = CStr(Language.Item("HK_LightTarget"))
        dg_display.TheDataGrid.Columns(3).HeaderText = CStr(Language.Item("HK_LightCurrent"))
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        ' One row per light name.
        m_intTableTotalRows = m_strListLightMultiLang.Count
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = m_strListLightMultiLang(i)
            ' 255 in any field shows as dashes. Otherwise the relay state picks the text keyed
            ' PP_On_Off plus its value, and target and current get a percent sign, so 40 shows as
            ' 40%.
            dg_table(i, 1) = IIf(m_structHK.LightRelay(i) = 255, "---", Language.Item("PP_On_Off" & m_structHK.LightRelay(i)))
            dg_table(i, 2) = IIf(m_structHK.LightTarget(i) = 255, "---", m_structHK.LightTarget(i) & "%")
            dg_table(i, 3) = IIf(m_structHK.LightCurrent(i) = 255, "---", m_structHK.LightCurrent(i) & "%")
        Next
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub
End Class

''' <summary>
''' Live analog outputs (command 131): the output level in percent of each of the eight outputs,
''' named by the function each is set to (m_listStrAnalogOutput, keyed by the function number).
''' </summary>
Public Class HK_AnalogOutoput
    Inherits SolnoLio.cPlatinumTable

    Protected Const NOF_OUTPUTS As Integer = 8
    ''' <summary>
    ''' Output level in percent of each output, in output order.
    ''' </summary>
    Protected m_byteArrayOutput(NOF_OUTPUTS - 1) As Byte
    ''' <summary>
    ''' Display names keyed by the Analog_Outputs value, so a function number read from
    ''' m_arrayAnalogOutputs finds its name.
    ''' </summary>
    Protected m_listStrAnalogOutput As New SortedList(Of Integer, String)

    Public Sub New()
        m_intTableCommandID = 131
        _ShowColumnsHeader = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Each language key is PP_AnalogOutput plus the member's name. SortedList.Add throws on a
        ' key already present, so this runs once per instance.
        For item As Ralsator.modConsts.Analog_Outputs = Ralsator.modConsts.Analog_Outputs.NONE To Ralsator.modConsts.Analog_Outputs.VARIABLE_STIR_FAN_4
            m_listStrAnalogOutput.Add(CInt(item), CStr(Language("PP_AnalogOutput" & item.ToString)))
        Next
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim offset As Integer = 1
        For i As Integer = 0 To NOF_OUTPUTS - 1
            ' One byte per output, starting at index 1.
            ElementConverterA(conv_buf, m_byteArrayOutput(i), data_direction, offset)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language.Item("HK_ScalesAndFeedNo"))
        dg_display.TheDataGrid.Columns(1).HeaderText = CStr(Language.Item("Function"))
        dg_display.TheDataGrid.Columns(2).HeaderText = CStr(Language.Item("PP_Analog Output"))
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = NOF_OUTPUTS
    End Sub

    ''' <summary>Outputs with no function, or one without a name, keep their dashes.</summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim intFunction As Integer
        For i As Integer = 0 To NOF_OUTPUTS - 1
            ' Outputs are numbered from 1 in column 0.
            dg_table(i, 0) = i + 1
            dg_table(i, 1) = "-----"
            dg_table(i, 2) = "-----"
            ' Dashes stay when the function list is missing or shorter than the output count.
            ' Example: output 3 set to function 5 with level 60 shows 3, the name stored for 5,
            ' and 60%.
            If m_arrayAnalogOutputs IsNot Nothing AndAlso i < m_arrayAnalogOutputs.Length Then
                intFunction = CInt(m_arrayAnalogOutputs(i))
                ' Function 0, or a number with no stored name, keeps the dashes.
                If intFunction <> 0 AndAlso m_listStrAnalogOutput.ContainsKey(intFunction) Then
                    dg_table(i, 1) = m_listStrAnalogOutput(intFunction)
                    dg_table(i, 2) = m_byteArrayOutput(i) & "%"
                End If
            End If
        Next
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub
End Class
