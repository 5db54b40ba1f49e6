' Two controller tables. FailSave exchanges one on/off byte per alarm type (six in all), read into
' a list, shown as a two-column grid of names and checkboxes, rebuilt from the grid and sent back
' in the same order. ActiveAlarm only receives: TableSize divided by the record size gives the
' number of alarm slots, and each slot with a non-zero code is kept as an ActiveAlarm_Struct. Its
' status properties, check functions and message lookup all read the data that receive leaves
' behind. InitializeTable must set the record size before TableSize is assigned; otherwise the
' slot count stays 0.
Imports System.Runtime.InteropServices
Imports DalnoMex

''' <summary>
''' Data structure representing fail save per alarm code
''' </summary>
''' <remarks></remarks>
Public Class FailSave
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Members are in the order the bytes travel and the order of the grid rows.
    ''' TotalAlarmsForSaveFail is the count (6), not an alarm, and every loop and the row count use
    ''' it, so a new alarm belongs before it.
    ''' </summary>
    Private Enum AlarmsTypeForFailSave
        HighTemeprature
        LowTemeprature
        LowStaticPressure
        HighStaticPressure
        AverageTemperatureFail
        AUX
        TotalAlarmsForSaveFail
    End Enum


    ''' <summary>
    ''' Each cell indicates the fail save state
    ''' </summary>
    ''' <remarks></remarks>
    Private m_listenumAlarmsTypeFailSaveState As New List(Of Byte)
    ''' <summary>
    ''' The fail save state eithar active or inactive
    ''' </summary>
    ''' <remarks></remarks>
    Private m_enumFailSaveState As Byte

    Public Sub New()
        m_intTableCommandID = 145
        enable_send_to = True
        _ShowColumnsHeader = True
    End Sub


    Protected Overrides Sub CopyDataForReceive()
        m_listenumAlarmsTypeFailSaveState.Clear()
        ' Reads six consecutive bytes from conv_buf, so list position N holds the flag for enum
        ' value N.
        For bytCount As Byte = 0 To AlarmsTypeForFailSave.TotalAlarmsForSaveFail - 1
            ElementConverterA(conv_buf, m_enumFailSaveState, DataDirection.Receive)
            m_listenumAlarmsTypeFailSaveState.Add(m_enumFailSaveState)
        Next
    End Sub


    Protected Overrides Sub CopyDataForTransmit()
        ' Indexes the list by position, so it needs all six entries from a receive or UpdateStruct
        ' first; a shorter list throws ArgumentOutOfRangeException.
        For bytCount As Byte = 0 To AlarmsTypeForFailSave.TotalAlarmsForSaveFail - 1
            m_enumFailSaveState = m_listenumAlarmsTypeFailSaveState(bytCount)
            ElementConverterA(conv_buf, m_enumFailSaveState)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.Visible = False
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        ' Column 1 becomes a checkbox, so UpdateStruct later finds its value as text such as
        ' "True" or "False".
        dg_display.ColumnPresentation(1) = New System.Windows.Forms.DataGridViewCheckBoxCell
        dg_display.TheDataGrid.Columns(0).ReadOnly = True 'The alarms should be displayed, but cannot be changed
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("AlarmType").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Select").ToString 'Activate Fail Save
        dg_display.TheDataGrid.Visible = True
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = AlarmsTypeForFailSave.TotalAlarmsForSaveFail '6 Alarms
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' Rows are indexed by the enum, so each label sits beside the flag that
        ' ConvertDataFromStructureToDataTable puts in column 1 of the same row.
        dg_table(AlarmsTypeForFailSave.HighTemeprature, 0) = Language("PP_HighTemperature")
        dg_table(AlarmsTypeForFailSave.LowTemeprature, 0) = Language("PP_LowTemperature")
        dg_table(AlarmsTypeForFailSave.LowStaticPressure, 0) = Language("PP_LowStaticPressure")
        dg_table(AlarmsTypeForFailSave.HighStaticPressure, 0) = Language("PP_HighStaticPressure")
        dg_table(AlarmsTypeForFailSave.AverageTemperatureFail, 0) = Language("PP_AllHouseSensorsFail")
        dg_table(AlarmsTypeForFailSave.AUX, 0) = Language("PP_Aux")

        For lngItem As Integer = 0 To AlarmsTypeForFailSave.TotalAlarmsForSaveFail - 1
            dg_table.AddData(m_listenumAlarmsTypeFailSaveState(lngItem), lngItem, 1)
        Next
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        m_listenumAlarmsTypeFailSaveState.Clear()
        ' Any cell text other than exactly "False" counts as set, so "True" or an empty cell both
        ' give 1. The list is rebuilt in row order, which is the order transmit sends.
        For intAlarmType As Integer = 0 To AlarmsTypeForFailSave.TotalAlarmsForSaveFail - 1
            m_enumFailSaveState = 0
            If dg_table(intAlarmType, 1) <> "False" Then
                m_enumFailSaveState = 1
            End If

            m_listenumAlarmsTypeFailSaveState.Add(m_enumFailSaveState)
        Next
    End Sub

End Class
''' <summary>
''' Data structure representing the active alarms
''' </summary>
''' <remarks></remarks>
Public Class ActiveAlarm
    Inherits cPlatinumProTable

    ''' <summary>
    ''' What CheckActiveAlarm and CheckResetAlarm report to the screen.
    ''' </summary>
    Private Enum Screen_Msg_Code As Byte
        No_Msg = 0
        Reset = 1
        Active = 2
    End Enum

    ''' <summary>
    ''' One slot record as the controller sends it. InitializeTable takes its size with sizeof, so
    ''' adding or reordering fields changes both the record size and the slot count.
    ''' </summary>
    Structure ActiveAlarm_Struct
        Dim Code As UInt16
        Dim State As AlarmState
        Dim Day As Short
        Dim Time As UInt16
    End Structure

    Public LangCollection As MyCol

    Private m_intMaxActiveAlarmsParameter As Integer


    Private m_objActiveAlarm As ActiveAlarm_Struct
    Private m_listStructActiveAlarm As New List(Of ActiveAlarm_Struct)


    Public AlarmsFile As String


    ''' <summary>
    ''' Shares only the language collection reference; the alarm list and slot count are not carried
    ''' over.
    ''' </summary>
    Public Sub Copy(FromSrc As ActiveAlarm)
        'no need to make copy for this structure
        LangCollection = FromSrc.LangCollection
    End Sub

    Public Sub New()
        m_intTableCommandID = 7
        _ShowColumnsHeader = False
        enable_send_to = True
        ' Makes the TableSize setter derive MaxActiveAlarms from the size the controller reports.
        m_boolReadTableSizeFromController = True
        AlarmsFile = DalnoMex.modConsts.LanguageFolder + "Alarm.csv"
    End Sub

    Public Overrides Property TableSize() As Integer
        Get
            Return MyBase.TableSize
        End Get
        Set(ByVal value As Integer)
            m_intTotalTableDataSize = value
            'the receive capacity from the controller is the measure for how many active alarms it can handle
            If m_boolReadTableSizeFromController And m_intRecordSize > 0 Then
                ' CInt rounds to even, so 80 bytes of 8-byte records gives 10 slots and 84 bytes
                ' (10.5) also gives 10. If m_intRecordSize is still 0, the slot count keeps its
                ' old value.
                m_intMaxActiveAlarmsParameter = CInt(m_intTotalTableDataSize / m_intRecordSize)
            End If
        End Set
    End Property

    Public ReadOnly Property MaxActiveAlarms() As Integer
        Get
            Return m_intMaxActiveAlarmsParameter
        End Get
    End Property

    ''' <summary>
    ''' Property of Structure in which are the alarms that are active
    ''' </summary>
    ''' <value></value>
    ''' <returns>ListStructActiveAlarm - a list of active alarms that are active</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ListStructActiveAlarm() As List(Of ActiveAlarm_Struct)
        Get
            Return m_listStructActiveAlarm
        End Get
    End Property


    Public ReadOnly Property Global_Alarm_Status() As Alarm_Status
        Get
            ' The state read comes from m_objActiveAlarm, which holds the last slot read in
            ' CopyDataForReceive, even when that slot's code was 0. Only the low five bits count:
            ' a state of &H20 masks to 0 and reports no active alarms.
            Select Case MaxActiveAlarms
                Case 0 'no active alarm handlers
                    Return Alarm_Status.NoResponse
                Case Else
                    Select Case m_objActiveAlarm.State And &H1F
                        Case 0 'no active alarms
                            Return Alarm_Status.NoActiveAlarmsForAlarmCode
                        Case Else 'active alarms
                            Return Alarm_Status.ActiveAlarmsForAlarmCode
                    End Select
            End Select

        End Get
    End Property

    Public ReadOnly Property AlarmStatus(ByVal index As Integer) As Alarm_Status
        Get
            ' The index is only compared with the slot count. With 10 slots, index 10 checks the
            ' state and index 11 returns NoResponse, and the state checked is the same last-read
            ' record as in Global_Alarm_Status.
            Select Case MaxActiveAlarms
                Case Is >= index
                    Select Case m_objActiveAlarm.State And &H1F
                        Case 0 'no active alarms
                            Return Alarm_Status.NoActiveAlarmsForAlarmCode
                        Case Else
                            Return Alarm_Status.ActiveAlarmsForAlarmCode
                    End Select
                Case Else
                    Return Alarm_Status.NoResponse
            End Select

        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        'set structure and table retated constants
        m_objActiveAlarm = New ActiveAlarm_Struct
        ' Must come before the controller's size reaches TableSize, because the setter divides by
        ' this record size.
        m_intRecordSize = sizeof(m_objActiveAlarm)
        Table_Version = 0

        SetRowsAndColsNum()

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intTableTotalRows = 0
        ' Counts one row per kept alarm, so the row count equals the list count and is 0 when the
        ' controller reports none.
        For lngNumRow As Integer = 0 To m_listStructActiveAlarm.Count - 1
            m_intTableTotalRows += 1
        Next
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Whatever the direction, this only receives; nothing is ever written to the controller
        ' from this table.
        CopyDataForReceive()
    End Sub

    ''' <summary>
    ''' One record per alarm slot (MaxActiveAlarms): code, state, day and time; a slot whose code
    ''' is 0 holds no alarm.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        ' Every field read gets this index, starting at 1. Slots with code 0 are dropped, so a
        ' list position need not match its slot number.
        Dim index As Integer = 1
        m_listStructActiveAlarm.Clear()
        For intSlot As Integer = 0 To MaxActiveAlarms - 1
            ElementConverterA(conv_buf, m_objActiveAlarm.Code, DataDirection.DATA_TO_PC, index)
            ElementConverterA(conv_buf, m_objActiveAlarm.State, DataDirection.DATA_TO_PC, index)
            ElementConverterA(conv_buf, m_objActiveAlarm.Day, DataDirection.DATA_TO_PC, index)
            ElementConverterA(conv_buf, m_objActiveAlarm.Time, DataDirection.DATA_TO_PC, index)
            If m_objActiveAlarm.Code <> 0 Then m_listStructActiveAlarm.Add(m_objActiveAlarm)
        Next
    End Sub

    Public Function CheckActiveAlarm() As Byte
        'Check if active alarm is active (state = 1)
        For intAlarm As Integer = 0 To m_listStructActiveAlarm.Count - 1
            If m_listStructActiveAlarm(intAlarm).State = AlarmState.Active Then
                Return Screen_Msg_Code.Active 'screen.Active menas active
            End If
        Next
        Return Screen_Msg_Code.No_Msg
    End Function

    Public Function CheckResetAlarm() As Byte
        'Check if active alarm is reset (state = 2)
        For intAlarm As Integer = 0 To m_listStructActiveAlarm.Count - 1
            If m_listStructActiveAlarm(intAlarm).State = AlarmState.Reset Then
                Return Screen_Msg_Code.Reset 'screen.reset means Reset
            End If
        Next
        Return Screen_Msg_Code.No_Msg
    End Function

    Public Function GetAlaramMessage(ByVal AlarmCode As Integer, ByVal SelectedLanguage As Lang) As String
        Dim bAlarmMessage As String
        Dim ResultMessage As String
        Dim j As Integer

        ' Reloads the language file on every call and replaces LangCollection, so the language of
        ' the last call is kept.
        AlarmsFile = DalnoMex.modConsts.LanguageFolder + "Alarm.csv"


        LangCollection = Utilities.Load_International_Msg(SelectedLanguage, AlarmsFile, Nothing)


        If AlarmCode = 0 Then
            bAlarmMessage = "....."
        Else
            'get the appropriate alarm message
            bAlarmMessage = LangCollection.Item("Alarm_List_" & Trim(Str(AlarmCode And &HFFS)))
        End If


        ' Only the first '#' is replaced, by the high part of the code. For 773, Fix(773/256) = 3
        ' turns "Sensor # fail" into "Sensor 3 fail". For code 5 the high part is 0, so the '#' is
        ' dropped and nothing goes in its place.
        j = InStr(bAlarmMessage, "#")
        If j Then
            ResultMessage = Left(bAlarmMessage, j - 1)
            If Fix(AlarmCode / 256) Then ResultMessage &= Fix(AlarmCode / 256)
            ResultMessage &= Right(bAlarmMessage, Len(bAlarmMessage) - j)
            bAlarmMessage = ResultMessage
        End If

        Return bAlarmMessage

    End Function

End Class
