' Builds a read-only three-column checklist of the controller's hardware, with a name, then an
' existence mark or card count, then a channel total. InitializeTable caches the localized
' existence captions, the channel counts per relay and RLED card, and whether the controller type
' is one of the listed PRO models, so it must run before the other methods. SetRowsAndColsNum
' sizes the table to match the rows ConvertDataFromStructureToDataTable writes: one block per
' input card kind, then fixed relay, current-sense and drive rows. PrepareGridForDisplay sets the
' headers, alignment and checkbox cells.
#Region " Imports "

Imports System.Windows.Forms
Imports DalnoMex
Imports ControllerConfiguration
#End Region

Public Class HardwareCheckList
    Inherits cPlatinumProIOBaseTable

#Region "Constants"

    ''' <summary>
    ''' Fixed row positions; PrepareGridForDisplay uses the first six to give column 1 a checkbox
    ''' cell.
    ''' </summary>
    Private Const ANALOG_INPUT1_ROW_INDEX As Byte = 0
    Private Const DIGITAL_INPUT_ROW_INDEX As Byte = 1
    Private Const ANALOG_OUTPUT_ROW_INDEX As Byte = 2
    Private Const SCALES_ROW_INDEX As Byte = 3
    Private Const STATIC_PRESSURE_ROW_INDEX As Byte = 4
    Private Const ALARM_ROW_INDEX As Byte = 5
    Private Const NC_EMERGENCY_CARD_ROW_INDEX As Byte = 6
    Private Const NO_SWITCH_CARD_ROW_INDEX As Byte = 7
    Private Const NC_SWITCH_CARD_ROW_INDEX As Byte = 8
    Private Const VENT_BOARD_CURTAIN_CARD_ROW_INDEX As Byte = 9
    Private Const CURRENT_SENSE_CARD_ROW_INDEX As Byte = 10
    Private Const JALBERA_DRIVE_ROW_INDEX As Byte = 11
    Private Const JALBERA_RLED_ROW_INDEX As Byte = 12

#End Region

    ''' <summary>
    ''' Localized captions returned by CradExistString; they are set only in InitializeTable and
    ''' stay Nothing until it runs.
    ''' </summary>
    Private CARD_EXIST_STRING As String
    Private CARD_NOT_EXIST_STRING As String
    ''' <summary>
    ''' Channels per REL card, used to turn each relay card count into a channel total; for example
    ''' 3 cards at 8 channels each show 24.
    ''' </summary>
    Private m_intNumberOfSwitchesInRelayCard As Short
    Private m_intNumberOfChannelInRled As Short
    ''' <summary>
    ''' True only for the controller types listed in InitializeTable, and read only when labelling
    ''' scale cards under memory version 23 or later.
    ''' </summary>
    Private PRO_Controllers As Boolean
    ''' <summary>
    ''' Holds the current scale card's subtype and is overwritten on each pass of the scales loop.
    ''' </summary>
    Private SubType As Byte

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 99
    End Sub

    ''' <summary>
    ''' Calls the base initialization before reading m_objConfigurator and m_enumPlatinumType, then
    ''' caches the captions and per-card channel counts that the conversion uses.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        CARD_NOT_EXIST_STRING = Language("CARD_STATUS_NOT_EXIST")
        CARD_EXIST_STRING = Language("CARD_STATUS_EXIST")

        ' Read once here and reused for every relay row in ConvertDataFromStructureToDataTable.
        m_intNumberOfSwitchesInRelayCard = m_objConfigurator.NumberOfChannelsPerCard(CARD_KIND.REL)
        m_intNumberOfChannelInRled = m_objConfigurator.NumberOfChannelsPerCard(CARD_KIND.RLED)

        ' Every controller type outside this list numbers its scale cards by position alone.
        Select Case m_enumPlatinumType
            Case ControllerType.PP12_AM04, ControllerType.PP30, ControllerType.PP36_AM04, ControllerType.PP30_AM04, ControllerType.PP_30M, ControllerType.PP12, ControllerType.PP_30MA
                PRO_Controllers = True
            Case Else
                PRO_Controllers = False
        End Select
    End Sub

    ''' <summary>
    ''' Header captions come from keys PP_HardwareChecklistTableHeader0 to 2, one for each of the
    ''' three columns set by SetRowsAndColsNum.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        For i As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("PP_HardwareChecklistTableHeader" & i)
        Next

        dg_display.TheDataGrid.ReadOnly = True
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter

        ' Column 1 of rows 0 to 5 is presented as a checkbox cell.
        dg_display.CellPresentation(ANALOG_INPUT1_ROW_INDEX, 1) = New DataGridViewCheckBoxCell()
        dg_display.CellPresentation(DIGITAL_INPUT_ROW_INDEX, 1) = New DataGridViewCheckBoxCell()
        dg_display.CellPresentation(ANALOG_OUTPUT_ROW_INDEX, 1) = New DataGridViewCheckBoxCell()
        dg_display.CellPresentation(SCALES_ROW_INDEX, 1) = New DataGridViewCheckBoxCell()
        dg_display.CellPresentation(STATIC_PRESSURE_ROW_INDEX, 1) = New DataGridViewCheckBoxCell()
        dg_display.CellPresentation(ALARM_ROW_INDEX, 1) = New DataGridViewCheckBoxCell()

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Six fixed rows plus one row per card of each listed kind, or one for a kind with none, as
        ' ConvertDataFromStructureToDataTable writes them. For example, 2 IN1 cards, 1 DIN card and
        ' none of the rest gives 6 + 2 + 1 + 4 = 13.
        m_intTableTotalRows = 6 + {CARD_KIND.IN1, CARD_KIND.DIN, CARD_KIND.OUT, CARD_KIND.SCL, CARD_KIND.PRF, CARD_KIND.ALRM}.Sum(Function(k) Math.Max(1, m_objConfigurator.TotalCards(k)))
        ' Column 0 holds the name, column 1 the existence caption or card count, and column 2 the
        ' channel total.
        m_intTableTotalColumns = 3
    End Sub

    ''' <summary>
    ''' Writes rows top to bottom with CurrentRowIndex as the running position, so the row count of
    ''' each block shifts every block after it. An input kind with no cards still gets one
    ''' unnumbered row. Otherwise rows are numbered from 1 by appending " - " and i + 1; because +
    ''' binds tighter than &amp;, the sum is taken before joining, giving "- 1", "- 2". Column 1 of
    ''' every row of a kind shows the same kind-wide existence flag, not one flag per card.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim CurrentRowIndex As Integer = 0
        Dim i As Integer

        If m_objConfigurator.TotalCards(CARD_KIND.IN1) = 0 Then
            dg_table.AddData(Language("PP_AnalogInput"), CurrentRowIndex, 0)
            dg_table.AddData(CradExistString(m_objConfigurator.CardExist(CARD_KIND.IN1)), CurrentRowIndex, 1)
            CurrentRowIndex += 1
        Else
            For i = 0 To m_objConfigurator.TotalCards(CARD_KIND.IN1) - 1
                dg_table.AddData(Language("PP_AnalogInput") & " - " & i + 1, CurrentRowIndex, 0)
                dg_table.AddData(CradExistString(m_objConfigurator.CardExist(CARD_KIND.IN1)), CurrentRowIndex, 1)
                CurrentRowIndex += 1
            Next
        End If

        If m_objConfigurator.TotalCards(CARD_KIND.DIN) = 0 Then
            dg_table.AddData(Language("PP_DigitalInput"), CurrentRowIndex, 0)
            dg_table.AddData(CradExistString(m_objConfigurator.CardExist(CARD_KIND.DIN)), CurrentRowIndex, 1)
            CurrentRowIndex += 1
        Else
            For i = 0 To m_objConfigurator.TotalCards(CARD_KIND.DIN) - 1
                dg_table.AddData(Language("PP_DigitalInput") & " - " & i + 1, CurrentRowIndex, 0)
                dg_table.AddData(CradExistString(m_objConfigurator.CardExist(CARD_KIND.DIN)), CurrentRowIndex, 1)
                CurrentRowIndex += 1
            Next
        End If

        If m_objConfigurator.TotalCards(CARD_KIND.OUT) = 0 Then
            dg_table.AddData(Language("PP_AnalogOutput"), CurrentRowIndex, 0)
            dg_table.AddData(CradExistString(m_objConfigurator.CardExist(CARD_KIND.OUT)), CurrentRowIndex, 1)
            CurrentRowIndex += 1
        Else
            For i = 0 To m_objConfigurator.TotalCards(CARD_KIND.OUT) - 1
                dg_table.AddData(Language("PP_AnalogOutput") & " - " & i + 1, CurrentRowIndex, 0)
                dg_table.AddData(CradExistString(m_objConfigurator.CardExist(CARD_KIND.OUT)), CurrentRowIndex, 1)
                CurrentRowIndex += 1
            Next
        End If

        If m_objConfigurator.TotalCards(CARD_KIND.SCL) = 0 Then
            dg_table.AddData(Language("PP_Scales"), CurrentRowIndex, 0)
            dg_table.AddData(CradExistString(m_objConfigurator.CardExist(CARD_KIND.SCL)), CurrentRowIndex, 1)
            CurrentRowIndex += 1
        Else
            ' From memory version 23 on PRO controllers, each label depends on the card's subtype.
            ' Subtype 1 keeps the overall position, while 104 and 105 use their own counters.
            ' Subtypes 104, 105, 104 give RSU - 1, Scales - 1, RSU - 2. Any other subtype leaves
            ' column 0 of that row blank, though column 1 is still filled.
            If m_intMemoryVersion >= 23 Then
                If PRO_Controllers = True Then
                    ' Both counters start at 1 and advance only on their own subtype.
                    Dim rs_ctr As Byte = 1
                    Dim s_ctr As Byte = 1

                    For i = 0 To m_objConfigurator.TotalCards(CARD_KIND.SCL) - 1
                        SubType = m_objConfigurator.CardSubType(CARD_KIND.SCL, i)
                        If SubType = 1 Then
                            dg_table.AddData(Language("PP_Scales") & " - " & i + 1, CurrentRowIndex, 0)
                        ElseIf SubType = 104 Then
                            dg_table.AddData(Language("PP_RSU") & " - " & rs_ctr, CurrentRowIndex, 0)
                            rs_ctr += 1
                        ElseIf SubType = 105 Then
                            dg_table.AddData(Language("PP_Scales") & " - " & s_ctr, CurrentRowIndex, 0)
                            s_ctr += 1
                        End If

                        dg_table.AddData(CradExistString(m_objConfigurator.CardExist(CARD_KIND.SCL)), CurrentRowIndex, 1)
                        CurrentRowIndex += 1
                    Next
                Else
                    For i = 0 To m_objConfigurator.TotalCards(CARD_KIND.SCL) - 1
                        dg_table.AddData(Language("PP_Scales") & " - " & i + 1, CurrentRowIndex, 0)
                        dg_table.AddData(CradExistString(m_objConfigurator.CardExist(CARD_KIND.SCL)), CurrentRowIndex, 1)
                        CurrentRowIndex += 1
                    Next
                End If
            Else
                For i = 0 To m_objConfigurator.TotalCards(CARD_KIND.SCL) - 1
                    dg_table.AddData(Language("PP_Scales") & " - " & i + 1, CurrentRowIndex, 0)
                    dg_table.AddData(CradExistString(m_objConfigurator.CardExist(CARD_KIND.SCL)), CurrentRowIndex, 1)
                    CurrentRowIndex += 1
                Next
            End If
        End If

        If m_objConfigurator.TotalCards(CARD_KIND.PRF) = 0 Then
            dg_table.AddData(Language("PP_StaticPressure"), CurrentRowIndex, 0)
            dg_table.AddData(CradExistString(m_objConfigurator.CardExist(CARD_KIND.PRF)), CurrentRowIndex, 1)
            CurrentRowIndex += 1
        Else
            For i = 0 To m_objConfigurator.TotalCards(CARD_KIND.PRF) - 1
                dg_table.AddData(Language("PP_StaticPressure") & " - " & i + 1, CurrentRowIndex, 0)
                dg_table.AddData(CradExistString(m_objConfigurator.CardExist(CARD_KIND.PRF)), CurrentRowIndex, 1)
                CurrentRowIndex += 1
            Next
        End If

        If m_objConfigurator.TotalCards(CARD_KIND.ALRM) = 0 Then
            dg_table.AddData(Language("PP_Alarm"), CurrentRowIndex, 0)
            dg_table.AddData(CradExistString(m_objConfigurator.CardExist(CARD_KIND.ALRM)), CurrentRowIndex, 1)
            CurrentRowIndex += 1
        Else
            For i = 0 To m_objConfigurator.TotalCards(CARD_KIND.ALRM) - 1
                dg_table.AddData(Language("PP_Alarm") & " - " & i + 1, CurrentRowIndex, 0)
                dg_table.AddData(CradExistString(m_objConfigurator.CardExist(CARD_KIND.ALRM)), CurrentRowIndex, 1)
                CurrentRowIndex += 1
            Next
        End If


        ' Each of the five relay rows shows a card count in column 1 and that count times the REL
        ' channels per card in column 2.
        dg_table.AddData(Language("PP_NC_EmergencyCard"), CurrentRowIndex, 0)
        dg_table.AddData(m_objConfigurator.TotalEmergencyCard, CurrentRowIndex, 1)
        dg_table.AddData(m_objConfigurator.TotalEmergencyCard * m_intNumberOfSwitchesInRelayCard, CurrentRowIndex, 2)
        CurrentRowIndex += 1

        dg_table.AddData(Language("PP_NO_SwitchCard"), CurrentRowIndex, 0)
        dg_table.AddData(m_objConfigurator.TotalNormalyOpenRelaysCard, CurrentRowIndex, 1)
        dg_table.AddData(m_objConfigurator.TotalNormalyOpenRelaysCard * m_intNumberOfSwitchesInRelayCard, CurrentRowIndex, 2)
        CurrentRowIndex += 1

        dg_table.AddData(Language("PP_NC_SwitchCard"), CurrentRowIndex, 0)
        dg_table.AddData(m_objConfigurator.TotalNormalyCloseRelaysCard, CurrentRowIndex, 1)
        dg_table.AddData(m_objConfigurator.TotalNormalyCloseRelaysCard * m_intNumberOfSwitchesInRelayCard, CurrentRowIndex, 2)
        CurrentRowIndex += 1

        dg_table.AddData(Language("PP_VentBoard_CurtainCard"), CurrentRowIndex, 0)
        dg_table.AddData(m_objConfigurator.TotalWintchRelaysCard, CurrentRowIndex, 1)
        dg_table.AddData(m_objConfigurator.TotalWintchRelaysCard * m_intNumberOfSwitchesInRelayCard, CurrentRowIndex, 2)
        CurrentRowIndex += 1

        dg_table.AddData(Language("PP_CurrentSenseCard"), CurrentRowIndex, 0)
        ' TotalCurrentSenseRelaysCard and TotalWintchRelaysCurrentCard are summed, and each is
        ' multiplied by the REL channel count, so 1 and 2 cards at 8 channels give 3 and 24.
        dg_table.AddData(m_objConfigurator.TotalCurrentSenseRelaysCard + m_objConfigurator.TotalWintchRelaysCurrentCard, CurrentRowIndex, 1)
        dg_table.AddData(m_objConfigurator.TotalCurrentSenseRelaysCard * m_intNumberOfSwitchesInRelayCard + m_objConfigurator.TotalWintchRelaysCurrentCard * m_intNumberOfSwitchesInRelayCard, CurrentRowIndex, 2)
        CurrentRowIndex += 1

        ' CurrentRowIndex is not advanced here. From memory version 22 the RLED row writes to the
        ' same row and replaces all three Jalbera cells.
        dg_table.AddData(Language("PP_JalberaDrive"), CurrentRowIndex, 0)
        dg_table.AddData(CradExistString(m_objConfigurator.CardExist(CARD_KIND.ANLG)), CurrentRowIndex, 1)
        ' Column 2 here is the drive channel total as reported, not a card count scaled by
        ' channels.
        dg_table.AddData(m_objConfigurator.TotalJalberaDriveChannels, CurrentRowIndex, 2)

        If m_intMemoryVersion >= 22 Then
            dg_table.AddData("RLED", CurrentRowIndex, 0)
            dg_table.AddData(CradExistString(m_objConfigurator.CardExist(CARD_KIND.RLED)), CurrentRowIndex, 1)
            ' Column 2 shows the channel count followed by " CH", for example "12 CH".
            dg_table.AddData("" & m_objConfigurator.TotalRledInChannels & " CH", CurrentRowIndex, 2)
        End If
    End Sub

    ''' <summary>
    ''' Maps a kind's existence flag to the cached caption; IIf evaluates both branches and returns
    ''' Object, which is converted to String on return.
    ''' </summary>
    Private Function CradExistString(ByVal ExistStatus As Boolean) As String
        Return IIf(ExistStatus = True, CARD_EXIST_STRING, CARD_NOT_EXIST_STRING)
    End Function
End Class
