' Defines three read-only status tables for hot-key screens: bird scales with feed bins, light
' status, and analog output status. Each class finds its companion table objects in the
' RelatedObjects list by runtime type name during InitializeTable, so those objects must be
' supplied before ReadData or CopyData run. ReadData refreshes the companions from the controller
' in a fixed order and stops at the first failure. CopyData then moves bytes between buffers and
' structures, and ConvertDataFromStructureToDataTable fills the cells that PrepareGridForDisplay
' has labelled and styled. The light and analog classes copy and fill data only for Table_Version
' 1 and 6 respectively.
Imports System.Runtime.InteropServices
Imports DalnoMex
Imports DalnoMex.Language
Imports DalnoMex.DataGridExtenders
Imports SolnoLio
Imports System.Windows.Forms
Imports System.Drawing

#Region "Birds_Parts"

''' <summary>
''' Holds no data of its own. It shows values read by the HotKeys, MainScreen and
''' ScaleGeneralSetting companions, and uses HotKeyFlag only to send a flag before reading.
''' </summary>
Public Class HK_BirdScales
    Inherits cPlatinumTable
    ''' <summary>
    ''' Companion tables filled in by InitializeTable. They remain Nothing if the matching object is
    ''' absent from RelatedObjects.
    ''' </summary>
    Private m_objHotKeyFlag As HotKeyFlag
    Private m_objHotKeys As HotKeys
    Private m_objGeneralSet As ScaleGeneralSetting
    Private m_objMainScreen As MainScreen
    Public Property SetForm() As Form
        Get
            Return hot_key_form
        End Get
        Set(ByVal value As Form)
            hot_key_form = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as an empty Form until a real one is assigned through SetForm. DisplayDownGrid looks
    ''' up its controls.
    ''' </summary>
    Dim hot_key_form As Form = New Form
    Dim lbl As Label = New Label
    Dim grid As DataGridView = New DataGridView
    Dim doggrid As DataGridView = New DataGridView

    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = False
    End Sub

    ''' <summary>
    ''' Matches on GetType.Name, so only objects whose exact runtime type name matches are kept.
    ''' Unmatched objects are ignored, and a later object of the same type replaces an earlier one.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects.Item(i).GetType.Name
                Case Is = "HotKeyFlag"
                    m_objHotKeyFlag = _RelatedObjects.Item(i)
                Case Is = "HotKeys"
                    m_objHotKeys = _RelatedObjects.Item(i)
                Case Is = "ScaleGeneralSetting"
                    m_objGeneralSet = _RelatedObjects.Item(i)
                Case Is = "MainScreen"
                    m_objMainScreen = _RelatedObjects.Item(i)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The order matters. The flag table is read first. With flag assigned 1 beforehand, its
    ''' structure is serialized and transmitted at offset 0. Only then are the hot keys, main screen
    ''' and general settings read. MyBase.ReadData is never called, so the result is that of the
    ''' last read.
    ''' </summary>
    Public Overrides Function ReadData(Primery As Byte, Secondery As Byte, offset As UShort) As Boolean
        m_intControllerID = Primery
        curr_secondery = Secondery
        m_objHotKeyFlag.flag = 1
        If Not m_objHotKeyFlag.ReadData(Primery, Secondery, offset) Then Return False
        m_objHotKeyFlag.CopyData(DataDirection.StructureToByteArray)
        If Not m_objHotKeyFlag.TransmitData(Primery, Secondery, 0) Then Return False
        If Not m_objHotKeys.ReadData(Primery, Secondery, offset) Then Return False
        If Not m_objMainScreen.ReadData(Primery, Secondery, offset) Then Return False
        Return m_objGeneralSet.ReadData(Primery, Secondery, offset)
    End Function

    ''' <summary>
    ''' HotKeyFlag is left out. Only the three tables whose data appears in the grid are converted.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        m_objHotKeys.CopyData(data_direction)
        m_objGeneralSet.CopyData(data_direction)
        m_objMainScreen.CopyData(data_direction)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        For i = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        dg_display.TheDataGrid.ReadOnly = True

        ' The top-left header cell gets its caption only when ScaleMode is 0, and is blanked
        ' otherwise.
        If m_objGeneralSet.ScaleMode = 0 Then
            dg_display.TheDataGrid.Item(0, 0).Value = Language.Item("PPE_HK_Bird_Scales")
        Else
            dg_display.TheDataGrid.Item(0, 0).Value = ""
        End If
        dg_display.TheDataGrid.Item(1, 0).Value = Language.Item("PPE_HK_Bird_Scales0")
        dg_display.TheDataGrid.Item(2, 0).Value = Language.Item("PPE_HK_Bird_Scales1")
        dg_display.TheDataGrid.Item(3, 0).Value = Language.Item("PPE_HK_Bird_Scales2")
        dg_display.TheDataGrid.Item(4, 0).Value = Language.Item("PPE_HK_Bird_Scales3")

        ' Row 6 is a second header row that captions the feed-bin rows 7 and 8.
        dg_display.TheDataGrid.Item(0, 6).Value = Language.Item("PPE_HK_Bird_Scales5")
        dg_display.TheDataGrid.Item(1, 6).Value = Language.Item("PPE_HK_Bird_Scales6")
        dg_display.TheDataGrid.Item(2, 6).Value = Language.Item("PPE_HK_Bird_Scales7")
        dg_display.TheDataGrid.Item(3, 6).Value = Language.Item("PPE_HK_Bird_Scales8")
        dg_display.TheDataGrid.Item(4, 6).Value = Language.Item("PPE_HK_Bird_Scales9")
        ' The two header rows (0 and 6) get the Blue row colour and white text across every
        ' column.
        dg_display.RowColor(0) = Color.Blue
        dg_display.RowColor(6) = Color.Blue
        For i = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Item(i, 0).Style.ForeColor = Color.White
            dg_display.TheDataGrid.Item(i, 6).Style.ForeColor = Color.White
        Next
        dg_display.TheDataGrid.ColumnHeadersHeight = 27

        DisplayDownGrid()

        Return True
    End Function
    Private Sub DisplayDownGrid()
        ' Looks up the control named "Label2" on the form given through SetForm and stores it in
        ' lbl.
        lbl = hot_key_form.Controls.Item("Label2")
    End Sub
    ''' <summary>
    ''' Nine rows: header row 0, scale rows 1 to 3, header row 6 and feed-bin rows 7 and 8. Rows 4
    ''' and 5 are not written by the fill routines.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intTableTotalRows = 9
    End Sub

    ''' <summary>
    ''' Any ScaleMode other than Single takes the multi-scale layout.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If m_objGeneralSet.ScaleMode = ScaleMode.Single Then
            UpdateDataGridS(dg_table)
        Else
            UpdateDataGridM(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' dg_table is indexed (row, column), the reverse of DataGridView.Item(column, row) in
    ''' PrepareGridForDisplay. Rows 1 to 3 are the scales. Columns 1 to 4 hold average, reference,
    ''' last weight and count.
    ''' </summary>
    Private Sub UpdateDataGridS(ByRef dg_table As datagridTable)
        Dim weight_arg_form As String = ""
        Dim frm As Integer

        dg_table(1, 0) = "1"
        dg_table(2, 0) = "2"
        dg_table(3, 0) = Language("PPE_HK_Bird_Scales0")

        ' Grams use three decimals and kilograms use two. For any other unit the format string
        ' stays empty, so String.Format returns an empty string for those cells.
        If weight_unit = WeightUnits.g Then
            weight_arg_form = "{0:0.000}"
        ElseIf weight_unit = WeightUnits.Kg Then
            weight_arg_form = "{0:0.00}"
        End If

        For frm = 0 To 2
            ' The raw value is divided by 1000 with VB floating-point division before unit
            ' conversion. For example, Bird_Avg 2450 becomes 2.45, and in kilograms it is then
            ' shown with "{0:0.00}".
            dg_table(frm + 1, 1) = String.Format(weight_arg_form, WeightToViewNoFormat(m_objHotKeys.hot_keys.Bird_Avg(frm) / 1000))

            ' In single mode the last weight of scales 1 and 2 always shows three decimals, while
            ' scale 3 follows the unit format. Multi mode reverses this.
            If frm < 2 Then
                dg_table(frm + 1, 3) = String.Format("{0:0.000}", WeightToViewNoFormat(m_objHotKeys.hot_keys.Bird_Last(frm) / 1000))
            Else
                dg_table(frm + 1, 3) = String.Format(weight_arg_form, WeightToViewNoFormat(m_objHotKeys.hot_keys.Bird_Last(frm) / 1000))
            End If
            dg_table(frm + 1, 4) = m_objHotKeys.hot_keys.Bird_Count(frm)
        Next
        ' Only the first two scales have a reference weight, so column 2 of row 3 is not written
        ' here.
        For frm = 0 To 1
            dg_table(frm + 1, 2) = String.Format(weight_arg_form, WeightToViewNoFormat(m_objHotKeys.hot_keys.Bird_Ref(frm) / 1000))
        Next
        UpdateFeedBin(dg_table)
    End Sub

    ''' <summary>
    ''' Same layout as single mode, but with captions from language keys for rows 1 and 2. Average
    ''' and reference go through WeightToView(..., False) rather than WeightToViewNoFormat.
    ''' </summary>
    Private Sub UpdateDataGridM(ByRef dg_table As datagridTable)
        Dim weight_arg_form As String = ""
        Dim frm As Integer

        dg_table(1, 0) = Language("PPE_HK_Bird_Scales11")
        dg_table(2, 0) = Language("PPE_HK_Bird_Scales12")
        dg_table(3, 0) = Language("PPE_HK_Bird_Scales0")

        If weight_unit = WeightUnits.g Then
            weight_arg_form = "{0:0.000}"
        ElseIf weight_unit = WeightUnits.Kg Then
            weight_arg_form = "{0:0.00}"
        End If

        For frm = 0 To 2
            dg_table(frm + 1, 1) = String.Format(weight_arg_form, WeightToView(m_objHotKeys.hot_keys.Bird_Avg(frm) / 1000, False))

            If frm < 2 Then
                dg_table(frm + 1, 3) = String.Format(weight_arg_form, WeightToViewNoFormat(m_objHotKeys.hot_keys.Bird_Last(frm) / 1000))
            Else
                dg_table(frm + 1, 3) = String.Format("{0:0.000}", WeightToViewNoFormat(m_objHotKeys.hot_keys.Bird_Last(frm) / 1000))
            End If
            dg_table(frm + 1, 4) = m_objHotKeys.hot_keys.Bird_Count(frm)
        Next
        For frm = 0 To 1
            dg_table(frm + 1, 2) = String.Format(weight_arg_form, WeightToView(m_objHotKeys.hot_keys.Bird_Ref(frm) / 1000, False))
        Next
        UpdateFeedBin(dg_table)
    End Sub

    ''' <summary>
    ''' Fills rows 7 and 8 for the two bins. Columns hold the bin number, status text, feed
    ''' inventory, a2d reading and zero value. Inventory is rounded to a whole number by "{0:0}".
    ''' </summary>
    Private Sub UpdateFeedBin(ByRef dg_table As datagridTable)

        For frm = 0 To 1
            dg_table(7 + frm, 0) = frm + 1
            ' The status text key is built by appending the numeric Silo_Status, so a status of 2
            ' looks up "PPE_HotKey_Feed2".
            dg_table(7 + frm, 1) = Language("PPE_HotKey_Feed" & m_objHotKeys.hot_keys.Silo_Status(frm))
            dg_table(7 + frm, 2) = String.Format("{0:0}", m_objMainScreen.k.Feed_Inv(frm))
            dg_table(7 + frm, 3) = m_objHotKeys.hot_keys.Silo_a2d(frm)
            dg_table(7 + frm, 4) = m_objHotKeys.hot_keys.Silo_zero(frm)
        Next
    End Sub

End Class
#End Region

''' <summary>
''' Shows two light channels. Relay state comes from the relay layout and main-screen outputs, and
''' analog percentages come from this table's own LightStatus_Struct records.
''' </summary>
Public Class HK_LightStatus
    Inherits cPlatinumTable
    Private m_objRelaysLayout As RelayLayout
    Private m_objMainScreen As MainScreen
    Private m_objAnalogOutput As AnalogOutput

    ''' <summary>
    ''' Two records, indexed 0 and 1, one for each grid row.
    ''' </summary>
    Const ARRAY_SIZE As Integer = 2
    Dim light_status(ARRAY_SIZE - 1) As LightStatus_Struct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 132
        _ShowColumnsHeader = True
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects.Item(i).GetType.Name
                Case Is = "RelayLayout"
                    m_objRelaysLayout = _RelatedObjects.Item(i)
                Case Is = "MainScreen"
                    m_objMainScreen = _RelatedObjects.Item(i)
                Case Is = "AnalogOutput"
                    m_objAnalogOutput = _RelatedObjects.Item(i)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The three companion tables are read at offset 0 before the table's own data, which is read
    ''' at the requested offset.
    ''' </summary>
    Public Overrides Function ReadData(Primery As Byte, Secondery As Byte, offset As UShort) As Boolean
        m_intControllerID = Primery
        curr_secondery = Secondery
        If Not m_objRelaysLayout.ReadData(Primery, Secondery, 0) Then Return False
        If Not m_objMainScreen.ReadData(Primery, Secondery, 0) Then Return False
        If Not m_objAnalogOutput.ReadData(Primery, Secondery, 0) Then Return False
        Return MyBase.ReadData(Primery, Secondery, offset)
    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Other table versions leave both the buffer and the structures untouched.
        If Table_Version = 1 Then CopyDataVer1(data_direction)
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim frm As Integer
        Dim ptr As Integer = 0
        Dim pos As Integer = 1
        ' Len on a structure gives its size in the VB layout, so each loop pass consumes one
        ' record's worth of bytes. pos starts at 1, matching the 1-based buffer position.
        Dim c_size As Integer = Len(light_status(1))

        ' One pass per record in the data size. A size of two records runs twice and fills
        ' light_status(0) and light_status(1) in turn.
        For frm = 1 To m_intTotalTableDataSize Step c_size
            ElementConverter(conv_buf, light_status(ptr).I_Old, data_direction, pos, IsBigEndian)
            ElementConverter(conv_buf, light_status(ptr).I_New, data_direction, pos, IsBigEndian)
            ElementConverter(conv_buf, light_status(ptr).I_Now, data_direction, pos, IsBigEndian)
            ptr += 1
        Next

        ' The companions are converted in the same direction, so the relay and output data used by
        ' the grid stays consistent with this table's bytes.
        m_objRelaysLayout.CopyData(data_direction)
        m_objMainScreen.CopyData(data_direction)
        m_objAnalogOutput.CopyData(data_direction)

    End Sub
    ''' <summary>
    ''' Column 1 through 3 headers come from language keys. Column 0 holds the channel name and has
    ''' no header text.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PPE_HK_Light_Status0")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language.Item("PPE_HK_Light_Status1")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language.Item("PPE_HK_Light_Status2")
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ColumnHeadersHeight = 25
        Return True
    End Function

    ''' <summary>
    ''' For other versions the row and column counts are not set here.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            m_intTableTotalColumns = 4
            m_intTableTotalRows = 2
        End If
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then UpdateDataGridVer1(dg_table)
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim row As Integer
        Dim col As Integer

        ' Cells start as "-----" so a channel without a relay or analog output keeps placeholders.
        For row = 0 To m_intTableTotalRows - 1
            For col = 0 To m_intTableTotalColumns - 1
                dg_table(row, col) = "-----"
            Next
        Next

        dg_table(0, 0) = GetRelayLanguageString(modConsts.Relays.LightRelay)
        dg_table(1, 0) = GetRelayLanguageString(modConsts.Relays.LightVar)

        For row = 0 To 1
            ' Row 0 checks the LightRelay relay and row 1 the next enum value. The On/Off text key
            ' ends in 0 or 1 from LightRelayStatus.
            If m_objRelaysLayout.RelayExist(modConsts.Relays.LightRelay + row) Then dg_table(row, 1) = Language.Item("PPE_On_Off" & LightRelayStatus(modConsts.Relays.LightRelay + row))
            If LightAnalogExist(row) Then
                ' I_New is shown as a whole percent and I_Now with one decimal.
                dg_table(row, 2) = String.Format("{0:0}", light_status(row).I_New) & "%"
                dg_table(row, 3) = String.Format("{0:0.0}", light_status(row).I_Now) & "%"
            End If
        Next

    End Sub

    ''' <summary>
    ''' Scans analog output slots 1 to AnalogOutCount for a slot whose value equals num + 5. Row 0
    ''' looks for 5 and row 1 for 6. With no slots it returns False.
    ''' </summary>
    Private Function LightAnalogExist(num As Integer) As Boolean
        Dim x As Integer
        Dim ret As Boolean = False

        For x = 0 To m_objAnalogOutput.AnalogOutCount - 1
            If m_objAnalogOutput(x + 1) = num + 5 Then ret = True
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Searches relay positions 1 to 40 for the first one assigned the given relay and returns 0 if
    ''' none is found. Otherwise it returns 1 when that position's main-screen output is 1 or 3, and
    ''' 0 for any other value.
    ''' </summary>
    Private Function LightRelayStatus(relay As modConsts.Relays) As Integer
        Dim x As Integer
        Dim light_relay As Integer = -1
        For x = 1 To 40
            Dim r As modConsts.Relays = m_objRelaysLayout(x)
            If r = relay Then
                light_relay = x
                Exit For
            End If
        Next x
        If light_relay = -1 Then Return 0
        If m_objMainScreen.k.Outputs(light_relay) = 3 Or m_objMainScreen.k.Outputs(light_relay) = 1 Then
            Return 1
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Empty because the grid is set read-only in PrepareGridForDisplay, so no edits are written
    ''' back to the structure.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        'do nothing
    End Sub
End Class

''' <summary>
''' VBFixedArray gives the upper bound, so the arrays hold 2, 4, 12, 8 and 8 bytes: 34 in all.
''' </summary>
Friend Structure AnalogStatus_Struct
    <VBFixedArray(1)> Public light() As Byte
    <VBFixedArray(3)> Public v_speed() As Byte
    <VBFixedArray(11)> Public curtain() As Byte
    <VBFixedArray(7)> Public var_heat() As Byte
    <VBFixedArray(7)> Public out() As Byte

    ''' <summary>
    ''' Structure arrays start as Nothing. This must run before CopyDataVer6 indexes them, which is
    ''' why the constructor calls it.
    ''' </summary>
    Public Sub Initialize()
        ReDim v_speed(3)
        ReDim light(1)
        ReDim curtain(11)
        ReDim out(7)
        ReDim var_heat(7)
    End Sub

End Structure
''' <summary>
''' Unlike the other tables it derives from cTable. The grid shows only the out bytes, paired with
''' the configured analog output types.
''' </summary>
Public Class HK_AnalogStatus
    Inherits cTable
    Private m_objAnalogOutput As AnalogOutput
    Dim analog_status As AnalogStatus_Struct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 130
        _ShowColumnsHeader = True
        analog_status.Initialize()
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects.Item(i).GetType.Name
                Case Is = "AnalogOutput"
                    m_objAnalogOutput = _RelatedObjects.Item(i)
            End Select
        Next
    End Sub

    Public Overrides Function ReadData(Primery As Byte, Secondery As Byte, offset As UShort) As Boolean
        m_intControllerID = Primery
        curr_secondery = Secondery
        If Not m_objAnalogOutput.ReadData(Primery, Secondery, 0) Then Return False
        Return MyBase.ReadData(Primery, Secondery, offset)
    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 6 Then CopyDataVer6(data_direction)
    End Sub
    ''' <summary>
    ''' Bytes are read or written in this fixed field order, one byte per element for 34 positions.
    ''' Changing the order would shift every later field.
    ''' </summary>
    Private Sub CopyDataVer6(ByVal data_direction As DataDirection)
        Dim frm As Integer
        Dim pos As Integer = 1
        For frm = 0 To 1
            ElementConverter(conv_buf, analog_status.light(frm), data_direction, pos, IsBigEndian)
        Next
        For frm = 0 To 3
            ElementConverter(conv_buf, analog_status.v_speed(frm), data_direction, pos, IsBigEndian)
        Next
        For frm = 0 To 11
            ElementConverter(conv_buf, analog_status.curtain(frm), data_direction, pos, IsBigEndian)
        Next
        For frm = 0 To 7
            ElementConverter(conv_buf, analog_status.var_heat(frm), data_direction, pos, IsBigEndian)
        Next
        For frm = 0 To 7
            ElementConverter(conv_buf, analog_status.out(frm), data_direction, pos, IsBigEndian)
        Next

        ' The analog output configuration is converted together with the status, because the
        ' grid's type column reads from it.
        m_objAnalogOutput.CopyData(data_direction)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PPE_HK_Analog_Output0")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PPE_HK_Analog_Output1")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language.Item("PPE_HK_Analog_Output2")
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ColumnHeadersHeight = 27
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 8
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 6 Then UpdateDataGridVer6(dg_table)
    End Sub

    ''' <summary>
    ''' Every row first gets placeholders and its 1-based number. Types are filled only for the
    ''' AnalogOutCount configured outputs, so remaining rows keep "-----" in column 1.
    ''' </summary>
    Private Sub UpdateDataGridVer6(ByRef dg_table As datagridTable)
        Dim row As Integer
        Dim col As Integer

        For row = 0 To m_intTableTotalRows - 1
            For col = 0 To m_intTableTotalColumns - 1
                dg_table(row, col) = "-----"
            Next
        Next

        For row = 0 To m_intTableTotalRows - 1
            dg_table(row, 0) = row + 1
        Next

        For row = 0 To m_objAnalogOutput.AnalogOutCount - 1
            ' The type key is formed from the output's value, so an output value of 3 looks up
            ' "PPE_Install_Analog_Out_Combo3".
            dg_table(row, 1) = Language.Item("PPE_Install_Analog_Out_Combo" & m_objAnalogOutput(row + 1))
        Next
        ' All eight out bytes are shown as percentages, whether or not an output type is
        ' configured for that row.
        For row = 0 To 7
            dg_table(row, 2) = analog_status.out(row) & "%"
        Next
    End Sub

    ''' <summary>
    ''' Empty for the same reason as in the light table: the grid is read-only, so nothing is
    ''' written back.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        'do nothing
    End Sub

End Class
