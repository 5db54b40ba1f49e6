' Table classes for one controller generation, each overriding hooks of a base table from
' Controller_403_Tables, Ralsator or SolnoLio to change how its data are converted, shown in a
' grid, validated and written back. Two pairs of overrides store a chosen fan as an offset from
' RADIANT16IGNITION, so a stored number and a combo entry line up. Sys_STDVar_Speed shows the
' whole cycle. CopyData moves fields between conv_buf and the structure, and
' ConvertDataFromStructureToDataTable fills the grid and help_array. ValueValidation then checks
' each edit against help_array, and UpdateStruct copies the accepted values back. RelaysTest
' decodes one record per relay into display text, cell colours and relay info entries.
Imports DalnoMex.Utilities
Imports DalnoMex.modFileSystem
Imports DalnoMex.CONSTS
Imports DalnoMex.modEnvironment
Imports DalnoMex.modGenerics
Imports SolnoLio
Imports System.Runtime.InteropServices
Imports Ralsator
Imports System.Windows.Forms
Imports System.Drawing
Imports DalnoMex
Imports ZalviNo

Public Class Sys_Light
    Inherits Controller_403_Tables.Sys_Light

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The base initialization runs first, and then the light list is rebuilt as None followed
        ' by LIGHT1 to LIGHT4, so list index n is light n.
        m_strListLightsComboText.Clear()
        m_strListLightsComboText.AddRange(New String() {Language.Item("PP_None"), GetRelayLanguageString(Relays.LIGHT1), GetRelayLanguageString(Relays.LIGHT2), GetRelayLanguageString(Relays.LIGHT3), GetRelayLanguageString(Relays.LIGHT4)})

    End Sub

End Class


Public Class Sys_NippleFlushing
    Inherits Ralsator.Sys_NippleFlushing


    Public Overrides Property TableCaption() As String
        Get
            Return m_strTableCaption
        End Get
        Set(ByVal value As String)
            ' The assigned value is not used; any assignment stores the localized
            ' PP_Flushing_Order0 text.
            m_strTableCaption = Language.Item("PP_Flushing_Order0")
        End Set
    End Property


    ''' <summary>
    ''' The grid runs across columns: row 0 holds the position number and row 1 the order value,
    ''' column 0 carries the two headings, and columns 1 to 10 stand for relay codes 165 to 174.
    ''' </summary>
    Public Overrides Sub UpdateDataGridVer7(ByRef dg_table As datagridTable)
        Dim Line_num As Integer

        ' Every column starts as "---", so a column whose relay is not in the layout stays marked
        ' empty.
        For Line_num = 0 To m_intTableTotalColumns - 1

            dg_table(0, Line_num) = "---"
            dg_table(1, Line_num) = "---"

        Next

        dg_table(0, 0) = Language.Item("PP_Nipple_Set0")
        dg_table(1, 0) = Language.Item("PP_Nipple_Set1")

        'Start the check first one that have the enable.
        Line_num = 1

        ' 165 to 174 are the values the Relays enum gives WATER_LINE1 to WATER_LINE10; code 165
        ' lands in column 1 and 174 in column 10.
        For index = 165 To 174


            ' FindItemInArray receives only each layout element, so the code being looked for
            ' travels through the SearchedValue field, which must be set before Array.Exists runs.
            SearchedValue = index

            If Array.Exists(_RelaysLayout, AddressOf FindItemInArray) Then

                dg_table(0, Line_num) = Line_num
                ' Order is zero-based, so column n shows Order(n - 1); if only 167 is in the
                ' layout, column 3 shows 3 and Order(2).
                dg_table(1, Line_num) = m_structNippleFlush.Order(Line_num - 1)

            End If

            ' The column advances for every code, found or not, so each code keeps its fixed
            ' column.
            Line_num = Line_num + 1

        Next

        UpdateHelpArray(dg_table)
    End Sub

End Class


Public Class Sys_STDVar_Speed
    Inherits SolnoLio.cPlatinumTable


    ''' <summary>
    ''' CopyData converts the fields in this order; Dummy is carried through so that MV_Off is read
    ''' from the position after it.
    ''' </summary>
    Structure SetVariableSpeedFans_Struct
        Dim MV_Day As Byte
        Dim Dummy As Byte
        Dim MV_Off As Single
    End Structure

    Public m_objSetVarSpeedFan As SetVariableSpeedFans_Struct


    Sub New()
        MyBase.New()

        m_intTableCommandID = 163
        _ShowColumnsHeader = False


    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' enterInt is the running position in conv_buf, starting at 1. The same variable goes to
        ' every call, so each field follows the previous one and the three calls must keep this
        ' order.
        Dim enterInt As Integer = 1


        With m_objSetVarSpeedFan
            ElementConverterA(conv_buf, .MV_Day, data_direction, enterInt)
            ElementConverterA(conv_buf, .Dummy, data_direction, enterInt)
            ElementConverterA(conv_buf, .MV_Off, data_direction, enterInt)
        End With

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' Each field is one row: column 0 holds the read-only label and column 1 the value, with
        ' MV_Off shown to one decimal and MV_Day as a whole number.
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        dg_display.CellFormat(0, 1) = "{0:0.0}"
        dg_display.CellFormat(1, 1) = "{0:0}"

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalRows = 2
        m_intTableTotalColumns = 2


    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        With m_objSetVarSpeedFan
            dg_table(0, 0) = Language.Item("Sys_SpeedFan_struct.MV_Off")
            dg_table(1, 0) = Language.Item("Sys_SpeedFan_struct.MV_Day")

            ' MV_Off is shown through DiffToView and written back through DiffToTransmit in
            ' UpdateStruct, so the two conversions must stay paired.
            dg_table(0, 1) = DiffToView(.MV_Off)
            dg_table(1, 1) = .MV_Day


        End With


        ' ValueValidation restores rejected edits from help_array, so it must be filled here after
        ' the grid is built.
        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        ' Reads the value column: row 0 goes back into MV_Off and row 1 into MV_Day.
        m_objSetVarSpeedFan.MV_Off = DiffToTransmit(dg_display.Item(0, 1))
        m_objSetVarSpeedFan.MV_Day = dg_display.Item(1, 1)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim thevalue, min, max As Object

        min = 0
        max = 0

        thevalue = dg_table(row_num, col_num)

        ' Input that fails either check reverts to the last accepted value from help_array, with
        ' no message.
        If (Not CheckMinus(thevalue)) Or (Not IsNumeric(thevalue)) Then

            dg_table(row_num, col_num) = help_array(row_num, col_num)

        Else

            Select Case row_num
                ' Row 0 (MV_Off) is checked in displayed units, between DiffToView(-20) and
                ' DiffToView(0).
                Case 0
                    min = DiffToView(-20)
                    max = DiffToView(0.0)


                ' Row 1 (MV_Day) is kept to 0 to 255, the range of its Byte field.
                Case 1
                    min = 0
                    max = 255

            End Select

            If (Not CheckMinMaxValue(thevalue, min, max)) Then

                ShowMinMaxMsg(Language.Item("PP_Message5"), min, max)
                dg_table(row_num, col_num) = help_array(row_num, col_num)

            Else

                ' Only an accepted value replaces the help_array entry, so the next rejected edit
                ' reverts to it.
                help_array(row_num, col_num) = thevalue

            End If

        End If

    End Sub


End Class


Public Class Sys_StaticPressure
    Inherits Controller_403_Tables.Sys_StaticPressure

    ''' <summary>
    ''' A stored 0 gives NONE; any n &gt; 0 is added to RADIANT16IGNITION (64). So 1 gives 65 =
    ''' TUN_FAN1, 21 gives 85 = EXH_FAN1 and 30 gives 94 = EXH_FAN10.
    ''' </summary>
    Protected Overrides Function Get2ndPressureString() As String

        Dim tmpRelay As Relays = Relays.NONE

        If m_structSysPressure.SecondPressureFan > 0 Then
            tmpRelay = Relays.RADIANT16IGNITION
        End If

        tmpRelay += m_structSysPressure.SecondPressureFan

        Return GetRelayLanguageString(tmpRelay)

    End Function

    Protected Overrides Sub SetScondPressureDeviceCombo(ByRef dg_display As datagridDisplay)



        ' Entries go None, then TUN_FAN1 to EXH_FAN10, the consecutive codes 65 to 94, matching
        ' the offset Get2ndPressureString decodes; row 10, column 1 is the device cell.
        dg_display.ComboCellList(10, 1) = GetRelayLanguageString(Relays.NONE)
        For i As Relays = Relays.TUN_FAN1 To Relays.EXH_FAN10
            dg_display.ComboCellList(10, 1) = GetRelayLanguageString(i)
        Next

    End Sub


End Class

Public Class Sys_VentAndCurtainLevels
    Inherits Controller_403_Tables.Sys_VentAndCurtainLevels

#Region "New Vent and curtain"

    ''' <summary>
    ''' Same decoding as the static pressure device: 0 gives NONE and 5 gives 64 + 5 = 69 =
    ''' TUN_FAN5.
    ''' </summary>
    Protected Overrides Function GetAtticStopFanDeviceString() As String

        Dim tmpRelay As Relays = Relays.NONE

        If m_structSysCurtain.Attic_Stop_Fan > 0 Then
            tmpRelay = Relays.RADIANT16IGNITION
        End If

        tmpRelay += m_structSysCurtain.Attic_Stop_Fan

        Return GetRelayLanguageString(tmpRelay)

    End Function

    Protected Overrides Sub SetAtticStopFanDeviceCombo(ByVal AtticStopFanRow As Integer, ByRef dg_display As datagridDisplay)



        ' The list uses the order None, TUN_FAN1 to EXH_FAN10 that GetAtticStopFanDeviceString
        ' decodes, placed in the row the caller passes.
        dg_display.ComboCellList(AtticStopFanRow, 1) = GetRelayLanguageString(Relays.NONE)
        For i As Relays = Relays.TUN_FAN1 To Relays.EXH_FAN10
            dg_display.ComboCellList(AtticStopFanRow, 1) = GetRelayLanguageString(i)
        Next

    End Sub


#End Region


End Class

Public Class RelaysTest
    Inherits Controller_403_Tables.RelaysTest

    ''' <summary>
    ''' CopyData fills these for relays 1 to 80 only, so list item 0 belongs to relay 1.
    ''' </summary>
    Private m_strListRelaysCurrentText As New List(Of String)
    ''' <summary>
    ''' Indexed by the BelowMinOrOverMax state: item 0 is empty and items 1 and 2 hold the low and
    ''' high texts.
    ''' </summary>
    Private m_strListAlarmText As New List(Of String)

#Region "Current Property"

    Default Public ReadOnly Property IsCurrentRelays(ByVal index As Integer) As Boolean
        Get
            ' The index is one-based like the relay numbers, so relay 1 reads card type item 0.
            Return m_enumListRelaySwitchCardType(index - 1) = SWITCHED_CARD_TYPE.CURRENT_SENSE
        End Get
    End Property

    Public ReadOnly Property RelayCurrent(ByVal index As Integer) As String
        Get

            ' Turns the one-based relay number into a list position, since CopyData skips record
            ' 0.
            index -= 1

            Return m_strListRelaysCurrentText(index)

        End Get
    End Property

    Dim m_objCurrentBackround As New List(Of Color)

    Public ReadOnly Property RelayCurrentBackround(ByVal index As Integer) As Color
        Get
            index -= 1

            Return m_objCurrentBackround(index)

        End Get
    End Property

#End Region

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_strListAlarmText.AddRange(New String() {"", Language.Item("CurrentSenseRelayTestStatusLow"), Language.Item("CurrentSenseRelayTestStatusHi")})


    End Sub

    Sub New()

        MyBase.new()

        ' 81 entries, 0 to 80; record 0 is converted but not listed.
        ReDim _RelaysData(80)

        ' 14 bytes per record: three 4-byte Single values plus 2 bytes for the fields read before
        ' them.
        m_intRecordSize = 3 * 4 + 2

    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim enterInt As Integer
        Dim LimitCurrentValue As Single
        Dim CurrentValue As Single
        Dim Status As Byte
        Dim MinCurrentValue As Single
        Dim MaxCurrentValue As Single
        Dim RelaysCurrentBackround As List(Of Color)
        Dim TmpAlarmState As BelowMinOrOverMax


        ' When the table is hidden, nothing is decoded and the current lists keep their previous
        ' contents.
        If Not show_table Then
            Exit Sub
        End If

        enterInt = 1
        m_strListRelaysCurrentText.Clear()
        m_objCurrentBackround.Clear()
        ' Indexed like m_strListAlarmText: white within limits, red for either alarm state.
        RelaysCurrentBackround = New List(Of Color)(New Color() {Color.White, Color.Red, Color.Red})

        Try
            For index As Integer = 0 To _RelaysData.Length - 1
                ' All five fields of each record, record 0 included, are read from the same
                ' running position, so the buffer stays aligned.
                ElementConverterA(conv_buf, _RelaysData(index), data_direction, enterInt)
                ElementConverterA(conv_buf, Status, data_direction, enterInt)
                ElementConverterA(conv_buf, CurrentValue, data_direction, enterInt)
                ElementConverterA(conv_buf, MinCurrentValue, data_direction, enterInt)
                ElementConverterA(conv_buf, MaxCurrentValue, data_direction, enterInt)

                If index > 0 Then
                    'Set the current color, red if the current is high or low.
                    TmpAlarmState = CheckValueLimit(CurrentValue, MinCurrentValue, MaxCurrentValue)
                    ' A current of 2.5 in state 1 becomes "2.5: " plus the low text on a red cell;
                    ' in state 0 it stays "2.5" on white.
                    m_strListRelaysCurrentText.Add(CurrentValue)
                    If m_strListAlarmText.Item(TmpAlarmState) <> "" Then
                        m_strListRelaysCurrentText.Item(m_strListRelaysCurrentText.Count - 1) += ": " & m_strListAlarmText.Item(TmpAlarmState)
                    End If

                    m_objCurrentBackround.Add(RelaysCurrentBackround.Item(TmpAlarmState))
                End If

            Next

            ' Relay info is rebuilt from scratch after every decode.
            _RelaysInfo.Clear()

            ConvertRawDataToInfoStruct()

        Catch ex As Exception
            WriteErrorToFile("RelaysTest", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
            ' The error is logged and then rethrown, so callers still see the failure.
            Throw ex

        End Try

    End Sub


    Protected Overrides Sub ConvertRawDataToInfoStruct()

        'The the status of the relays.
        Dim tmp_Relays_status_Array As String() = {"Low", "High"}
        Dim tmp_set_type As String
        Dim tmp_info As Relay_Info
        Dim index As Integer
        Dim ArrayOffset As Integer = 1

        ' Starts at 1 like CopyData; each relay adds two entries, Low then High, so 80 relays give
        ' 160 entries in relay order.
        For index = 1 To _RelaysData.Length - 1

            ArrayOffset = 1
            For Each tmp_set_type In tmp_Relays_status_Array

                tmp_info = New Relay_Info
                GetRelayInfo(_RelaysData(index), tmp_set_type, tmp_info)

                Try

                    ' A layout shorter than _RelaysData leaves relay_function at its default
                    ' instead of stopping the loop, and the entry is still added.
                    tmp_info.relay_function = _RelaysLayout(index)

                Catch ex As Exception


                End Try

                _RelaysInfo.Add(tmp_info)
            Next

        Next

    End Sub

End Class

Friend Structure FeedBinSetting_Struct
    Public Resume_Time As Byte
    Public Dummy As Byte
    Public Min_Fill As Single
    Public Fill_Detection As Single
End Structure

Public Structure STD_Struct
    Public Set_Temperature As Single
    Public Tunnel_On As Single
    Public Tunnel_Off As Single
    Public Natural_On As Single
    Public Natural_Off As Single
End Structure

Friend Structure TempDefinition_Struct
    Public device As Short
    Public sensors As Integer
End Structure
