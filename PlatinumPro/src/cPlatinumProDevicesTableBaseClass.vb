' Base class for PlatinumPro device tables. Each table maps every I/O channel of one card kind to
' a device group and a device number in a three-column grid, and shows a one-cell bottom grid that
' describes the selected card and channel. InitializeTable must run first: it sets
' PRO_Controllers, filters the group names, builds the clsDeviceTablesUIHelper that tracks channel
' assignments and, for scale cards on PRO controllers with memory version 23 or higher, builds
' ScaleCardSublist with one entry per table row. SetRowsAndColsNum and PrepareGridForDisplay then
' size and style the grid, FillCommonData copies the helper's assignments into it, and
' SpecailDeviceValidate checks each edit against help_array, which holds the last accepted values.
' Grid selection events call UpdateRelayStatus, which resolves the card number and rebuilds the
' bottom grid text.
Imports DalnoMex
Imports ControllerConfiguration
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Subclasses supply the card kind and I/O type through the MustOverride properties. Nearly every
''' branch here depends on CardKind, together with m_intMemoryVersion and PRO_Controllers.
''' </summary>
Public MustInherit Class cPlatinumProDevicesTableBaseClass
    Inherits cPlatinumProIOBaseTable
    ''' <summary>
    ''' Holds list of devices groups for a specific card
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_listStrDevicesGroupsNames As List(Of String)
    ''' <summary>
    ''' Passed to GetGroupsNamesByCardKind when InitializeTable builds the group-name list for the
    ''' combobox.
    ''' </summary>
    Protected Property ForDisplay() As Boolean = False
    ''' <summary>
    ''' Created in InitializeTable and used afterwards for every assign, unassign and lookup of a
    ''' channel's group and device number, so nothing that uses it may run before InitializeTable.
    ''' </summary>
    Protected m_objHelper As clsDeviceTablesUIHelper
    Protected m_boolAllGroupNumbersAreOccupied As Boolean = False
    ''' <summary>
    ''' Indicate the last validation error if any
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_enumValidationError As ValidationError
    ''' <summary>
    ''' The values are negative so they cannot clash with real device numbers.
    ''' NO_FREE_NUMBER_AVAILABLE equals -2, the raw value SpecailDeviceValidate tests after
    ''' AssignChannelAndGetNextDeviceNumber, and ReplaceChannelDeviceNumber returns these members
    ''' directly.
    ''' </summary>
    Protected Enum ValidationError
        NO_ERROR = -1
        NO_FREE_NUMBER_AVAILABLE = -2
        MAX_NUMBER_OF_GROUP_VIOLATION = -3
        SELECTED_NUMBER_ALREADY_INUSE = -4
    End Enum

    ''' <summary>
    ''' Describes one table row of the PRO scale layout: the card subtype, the channel number within
    ''' that card (starting at 1 for each card) and the card title shown in the bottom grid.
    ''' </summary>
    Public Structure StructScaleList
        Dim SubType As Byte
        Dim Channel As Short
        Dim Title As String
    End Structure

    ''' <summary>
    ''' Indicate mapped card number
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_intCardNumber As Short

    ''' <summary>
    ''' Indicate mapped card channel number
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_intCardChannelNumber As Short

    ''' <summary>
    ''' Prepares the bottom grid as a DataTable with one column and one row; UpdateRelayStatus later
    ''' overwrites cell (0,0) with the card and channel text.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        m_boolShowDownGrid = True
        m_objDtForDownGrid = New DataTable
        m_objDtForDownGrid.Columns.Add()
        m_objDtForDownGrid.Rows.Add()
        ' Column 0 holds channel labels, which PrepareGridForDisplay makes read-only, so the first
        ' monitored data column is set to 1.
        m_intFirstDataColumnToMonitor = 1
    End Sub

    ''' <summary>
    ''' InitializeTable fills these from Language, except RELAY_TYPE_STRING, which
    ''' BuildDownGridString sets for relay cards only. For a PRO scale row BuildDownGridString also
    ''' replaces CARD_STRING with that card's title.
    ''' </summary>
    Protected CARD_STRING As String, NONE_STRING As String, RELAY_TYPE_STRING As String = "", CHANNEL_STRING As String, COL_STRING As String
    ''' <summary>
    ''' Holds the result of the last map lookup in LoadInstalledDevicesData.
    ''' </summary>
    Protected m_obDeviceData As DeviceConfigData
    ''' <summary>
    ''' Holds the channel number
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_intChannelNumber As Short
    ''' <summary>
    ''' Indicate the current card type
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_enumRelayCardType As RelayCardType
    ''' <summary>
    ''' String to present within bottom gird
    ''' </summary>
    ''' <remarks></remarks>
    Private m_intDownGridWidth As Short
    ''' <summary>
    ''' The text placed in the bottom grid cell, rebuilt by BuildDownGridString on each row change.
    ''' </summary>
    Private m_strDownGridString As String
    ''' <summary>
    ''' Holds bottom grod font
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_objGetStringLengthInPixelFunc As Func(Of String, Short)
    ''' <summary>
    ''' Holds bottom grid actual width  
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_objActualGridWidthFunc As Func(Of Short)
    ''' <summary>
    ''' Rows listed here get no combobox and are marked as header rows in PrepareGridForDisplay;
    ''' this class only reads the list.
    ''' </summary>
    Protected header_rows_list As New List(Of Int32)
    Protected m_intExtansionFirstChannelNumber As Short
    ''' <summary>
    ''' Total number of rows in the PRO scale layout, summed in InitializeTable; SetRowsAndColsNum
    ''' uses it as the table height.
    ''' </summary>
    Protected ScaleRowNumber As Short
    ''' <summary>
    ''' Holds one entry per PRO scale row, indexed by zero-based row. It is rebuilt from scratch in
    ''' InitializeTable, and UpdateRelayStatus, PrepareGridForDisplay, BuildDownGridString and
    ''' FillCommonData all index into it.
    ''' </summary>
    Protected ScaleCardSublist As New List(Of StructScaleList)
    ''' <summary>
    ''' A working value that is reset for each row before it is added. Because StructScaleList is a
    ''' Structure, each Add stores a copy, so later changes to ScaleList leave earlier entries
    ''' unchanged.
    ''' </summary>
    Protected ScaleList As StructScaleList
    Protected m_obScaleData As DeviceConfigData
    ''' <summary>
    ''' One-based number of the last row handled by UpdateRelayStatus. It starts at 0, so the first
    ''' selection is always processed, and BuildDownGridString reads it to index ScaleCardSublist.
    ''' </summary>
    Private Channel_Num As Short
    ''' <summary>
    ''' Set in InitializeTable from the controller type. It is combined with CARD_KIND.SCALE and
    ''' m_intMemoryVersion &gt;= 23 to switch on the per-card scale row layout.
    ''' </summary>
    Private PRO_Controllers As Boolean


    Protected MustOverride Property CardKind As CARD_KIND
    Protected MustOverride Property IOType As DeviceIOType
    Protected MustOverride Property TypeOfIO As TypeOfIO
    Protected MustOverride Property ListDeviceDataForCard As List(Of Object)
    Protected MustOverride Property TableStructData As Object

    ''' <summary>
    ''' Update the bottom grid with the selected relay status / type
    ''' </summary>
    ''' <param name="GridData">Bottom grid formating properties</param>
    ''' <remarks></remarks>
    Protected Overridable Sub UpdateRelayStatus(ByVal GridData As GridProperties)
        ' Both registered grid events call this method, often for the same row. The early exit
        ' skips rebuilding the bottom grid when the selected row has not changed.
        If Channel_Num = GridData.EditedCellRow + 1 Then Exit Sub
        Channel_Num = GridData.EditedCellRow + 1

        ' In the PRO scale layout the channel is the per-card channel of the row. For example, the
        ' third row of a second six-channel scale card gives 3.
        If CardKind = CARD_KIND.SCALE And m_intMemoryVersion >= 23 And PRO_Controllers Then
            m_intCardChannelNumber = ScaleCardSublist(GridData.EditedCellRow).Channel
        Else
            ' help_array column 0 holds the row's channel label. When the label is not numeric
            ' (for example the "E1- n" labels on extension relays), the one-based row number is
            ' used instead.
            If IsNumeric(help_array(GridData.EditedCellRow, 0)) Then
                m_intCardChannelNumber = help_array(GridData.EditedCellRow, 0)
            Else
                m_intCardChannelNumber = GridData.EditedCellRow + 1
            End If
        End If

        ' The memory version decides how the card number is resolved: versions 0 to 7 by slot
        ' number, later versions by enum number.
        Select Case m_intMemoryVersion
            Case 0 To 7

                m_intCardNumber = m_objConfigurator.CardSlotNumber(Me.CardKind, m_intCardChannelNumber)

            Case 8 To 22
                m_intCardNumber = m_objConfigurator.CardEnumNumberByChannel(CardKind, m_intCardChannelNumber)
            Case Else
                ' PRO scale channel numbers restart at 1 on each card, so the absolute row number
                ' Channel_Num is passed instead to find the right card.
                If CardKind = CARD_KIND.SCALE And PRO_Controllers Then
                    m_intCardNumber = m_objConfigurator.CardEnumNumberByChannel(CardKind, Channel_Num)
                Else
                    m_intCardNumber = m_objConfigurator.CardEnumNumberByChannel(CardKind, m_intCardChannelNumber)
                End If
        End Select


        'Get bottom grid Data
        Dim DownGridData As New GridProperties
        ' BuildDownGridString increments m_intCardNumber for versions 8 and up. Because the number
        ' is recomputed above on every call, the increment does not build up across calls.
        BuildDownGridString()
        m_objDtForDownGrid.Rows.Item(0).Item(0) = m_strDownGridString

        DownGridData.Data = m_objDtForDownGrid
        ' m_objDtForDownGrid is the same table that DownGridProperties returns, so the lower grid
        ' sees the updated cell.
        MyBase.m_objUpdateLowerGridMethod.Invoke(DownGridData)
    End Sub
    ''' <summary>
    ''' Set grid style, the Format of all cells and update the combobox items list
    ''' </summary>
    ''' <param name="dg_display">Grid to define the style to</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' Column 0 is the channel label, column 1 the device-group combobox and column 2 the
        ' device number.
        Dim j As Short = 0, i As Int32
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).HeaderText = COL_STRING
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Function")
        dg_display.TheDataGrid.Columns.Item(2).HeaderText = Language("PP_Device") & " " & Language("PP_Number")

        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True

        ' Each non-header row gets a combobox. Its first item is NONE_STRING, followed by the
        ' filtered group names from InitializeTable.
        For i = 0 To m_intTableTotalRows - 1
            If Not header_rows_list.Contains(i) Then
                dg_display.CellPresentation(i, 1) = New DataGridViewComboBoxCell
                dg_display.ComboCellList(i, 1) = NONE_STRING

                If CardKind = CARD_KIND.SCALE And m_intMemoryVersion >= 23 And PRO_Controllers Then
                    ' Rows of scale cards with subtype 105 offer only the first group name; all
                    ' other subtypes get the full list.
                    Select Case ScaleCardSublist(i).SubType
                        Case 105 'RedLion
                            dg_display.ComboCellList(i, 1) = m_listStrDevicesGroupsNames.Item(0)
                        Case Else
                            For j = 0 To m_listStrDevicesGroupsNames.Count - 1
                                dg_display.ComboCellList(i, 1) = m_listStrDevicesGroupsNames.Item(j)
                            Next
                    End Select
                Else
                    For j = 0 To m_listStrDevicesGroupsNames.Count - 1 'load the cards string list to the combobox
                        dg_display.ComboCellList(i, 1) = m_listStrDevicesGroupsNames.Item(j)
                    Next
                End If
            End If
        Next

        ' These delegates are kept for BuildDownGridString. Because invoking an unset delegate
        ' throws NullReferenceException, this method must run before the first row selection
        ' reaches UpdateRelayStatus.
        m_objGetStringLengthInPixelFunc = AddressOf dg_display.GetStringLengthInPixel
        m_objActualGridWidthFunc = AddressOf dg_display.ActualGridWidth
        For j = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list.Item(j), 0)
        Next

        Return True
    End Function
    ''' <summary>
    ''' Build a string to display in the bottom grid
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BuildDownGridString()
        Dim strCardName As String = "", strTotalPadding As String = "", intLenOfCard As Int16
        Dim intBigKPadding As Int16
        ' For relay cards this looks up the card type to produce the prefix text. For memory
        ' version 8 and higher the slot lookup adds 1 and m_intCardNumber becomes one-based for
        ' display; versions 0 to 7 leave it unchanged.
        Select Case Me.m_intMemoryVersion
            Case 0 To 7
                If Me.CardKind = DalnoMex.CARD_KIND.RELAY Then
                    Me.m_enumRelayCardType = m_objConfigurator.RelayCardTypeBySlotNumber(m_intCardNumber)
                    RELAY_TYPE_STRING = Language("RelayCardTypeNames_" + RelayCardTypeName(m_enumRelayCardType))
                End If

            Case 8 To 22
                If Me.CardKind = DalnoMex.CARD_KIND.RELAY Then
                    Me.m_enumRelayCardType = m_objConfigurator.RelayCardTypeBySlotNumber(m_intCardNumber + 1)
                    RELAY_TYPE_STRING = Language("RelayCardTypeNames_" + RelayCardTypeName(m_enumRelayCardType))
                End If
                m_intCardNumber += 1
            Case Else
                If Me.CardKind = DalnoMex.CARD_KIND.RELAY Then
                    Me.m_enumRelayCardType = m_objConfigurator.RelayCardTypeBySlotNumber(m_intCardNumber + 1)
                    RELAY_TYPE_STRING = Language("RelayCardTypeNames_" + RelayCardTypeName(m_enumRelayCardType))
                    m_intCardNumber += 1
                ElseIf CardKind = CARD_KIND.SCALE Then
                    ' Channel_Num is one-based, so subtracting 1 gives the zero-based index into
                    ' ScaleCardSublist, and the row's card title replaces the generic card word.
                    Dim subtype As Integer = ScaleCardSublist(Channel_Num - 1).SubType
                    CARD_STRING = ScaleCardSublist(Channel_Num - 1).Title
                    m_intCardNumber += 1
                Else
                    m_intCardNumber += 1
                End If
        End Select
        ' PRO scale rows are labelled with the card title (for example "Scale2: Channel:4") rather
        ' than a card number, since titles already tell the cards apart.
        If CardKind = CARD_KIND.SCALE And m_intMemoryVersion >= 23 And PRO_Controllers Then
            strCardName = CARD_STRING & ": " & CHANNEL_STRING & ":" & m_objConfigurator.ActualChannelNumber(CardKind, m_intCardChannelNumber)
        Else
            strCardName = CARD_STRING & ":" & CStr(m_intCardNumber) & " " & CHANNEL_STRING & ":" & m_objConfigurator.ActualChannelNumber(CardKind, m_intCardChannelNumber)
        End If
        intLenOfCard = m_objGetStringLengthInPixelFunc.Invoke(strCardName + RELAY_TYPE_STRING)
        m_intDownGridWidth = m_objActualGridWidthFunc.Invoke
        intBigKPadding = m_objGetStringLengthInPixelFunc.Invoke("K")
        If CardKind = CARD_KIND.RELAY Then
            ' Spaces are added only for relay cards, to push the card text toward the right edge.
            ' Each space is counted as the pixel width of "K". Example: grid width 400, text width
            ' 160 and "K" width 8 give CInt(240 / 8) = 30 spaces. The count never drops below 0.
            strTotalPadding = New String(" "c, Math.Max(0, CInt((m_intDownGridWidth - intLenOfCard) / intBigKPadding)))

        End If
        ' An alignment width of 1 pads only empty strings. The cell therefore reads relay type,
        ' then padding, then card and channel text; for cards other than relays the type text is
        ' left as it was, which starts empty.
        m_strDownGridString = String.Format("{0,-1}" + strTotalPadding + "{1,1}", RELAY_TYPE_STRING, strCardName)
    End Sub
    ''' <summary>
    ''' The name RelayCardType gives the card type first (NONE, NO, NC, WINCH, EMERGENCY), as the
    ''' RelayCardTypeNames_ language keys end: its other names for the same values (OFF_ON, ResetCard ...)
    ''' may be the one ToString gives.
    ''' </summary>
    Private Shared Function RelayCardTypeName(ByVal CardType As RelayCardType) As String
        ' Picks the first public static field of the enum whose value, converted to Byte, equals
        ' CardType. First throws InvalidOperationException when no field matches.
        Return GetType(RelayCardType).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static).First(Function(objField) CByte(objField.GetValue(Nothing)) = CardType).Name
    End Function
    ''' <summary>
    ''' Load the list of installed devices to corresponding all devices temp ds 
    ''' </summary>
    ''' <param name="FirstConnectChannel">First connected channel number</param>
    ''' <param name="LastConnectChannel">Last Connected channel number </param>
    ''' <remarks></remarks>
    Protected Sub LoadInstalledDevicesData(ByVal FirstConnectChannel As Integer, ByVal LastConnectChannel As Integer)
        ' The row counter advances for every channel, even when the map is missing or the channel
        ' has no device, so the row always equals the channel minus FirstConnectChannel. Example:
        ' channels 5 to 12 put channel 7 on row 2.
        Dim m_intChannelRowNumber As Int32 = 0
        Dim j As Int32

        For j = FirstConnectChannel To LastConnectChannel
            If Not m_objDevicesGroupsManager.IOMap Is Nothing Then

                ' Stored in the field because the lookup lambdas below read it for the AbsChannel
                ' comparison.
                m_intChannelNumber = j

                ' In/out tables search InoutDevicesMap; every other I/O type searches
                ' OutputDevicesMap. Matches must have both the same card kind and the same
                ' absolute channel.
                If Me.TypeOfIO = DalnoMex.TypeOfIO.in_out Then
                    m_obDeviceData = m_objDevicesGroupsManager.IOMap.InoutDevicesMap.FirstOrDefault(Function(x) x.CardKind = Me.CardKind And x.AbsChannel = m_intChannelNumber)

                Else
                    m_obDeviceData = m_objDevicesGroupsManager.IOMap.OutputDevicesMap.FirstOrDefault(Function(x) x.CardKind = Me.CardKind And x.AbsChannel = m_intChannelNumber)
                End If
                'Assign installed channels
                If Not IsNothing(m_obDeviceData) AndAlso m_obDeviceData.DeviceID.DeviceID > 0 Then
                    ' Only devices with a positive DeviceID are pre-assigned; the final True
                    ' argument is passed along with the row number.
                    m_objHelper.AssignChannel(m_intChannelNumber, m_objDevicesGroupsManager.GroupKeyName(m_obDeviceData.DeviceID.DeviceID), m_obDeviceData.Number, m_intChannelRowNumber, True)
                End If

            End If
            m_intChannelRowNumber += 1
        Next

    End Sub
    ''' <summary>
    ''' Initialized table : load all devices data to temp table, Load all devices names to device groups ds and Set columns for mid grid
    ''' </summary>
    ''' <param name="TablePreferncesSet">drawing object</param>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Dim intFirstCardChannelNumber, intLastCardChannelNumber As Int32

        ' The first and last existing channels of this card kind set both the range scanned for
        ' free channels and the range loaded into the helper.
        intFirstCardChannelNumber = m_objConfigurator.FirstExistChannelNumber(CardKind)
        intLastCardChannelNumber = m_objConfigurator.LastExistChannelNumber(CardKind)
        Dim listFreeChannels As New List(Of Integer)

        ' PRO_Controllers is True only for the controller type codes listed here.
        Select Case m_enumPlatinumType
            Case CType(1103, ControllerType), CType(1104, ControllerType), CType(1111, ControllerType), CType(1113, ControllerType), CType(1115, ControllerType), CType(1116, ControllerType), CType(1117, ControllerType), CType(1119, ControllerType), CType(1120, ControllerType)
                PRO_Controllers = True
            Case Else
                PRO_Controllers = False
        End Select

        For i = intFirstCardChannelNumber To intLastCardChannelNumber
            ' Channels that IsRelayActualyConnected reports as not connected go to
            ' listFreeChannels, which is passed to the helper.
            If Not m_objConfigurator.IsRelayActualyConnected(i) Then listFreeChannels.Add(i)
        Next
        m_listStrDevicesGroupsNames = m_objDevicesGroupsManager.GetGroupsNamesByCardKind(Me.TypeOfIO, DirectCast(Language, MyCol).CurrentSelectedLanguage, CardKind, ForDisplay)

        ' These filters change only the combobox name list. The helper built below gets its group
        ' data from a separate call, so the group it offers is not removed. Each loop removes just
        ' the first matching name and then exits, so RemoveAt never shifts the index of a later
        ' item that the loop still has to read.
        If Me.VentMode = eReasonStation.RS_V1 AndAlso Me.CardKind = CARD_KIND.VARIABLE_HEATER Then
            For i As Short = 0 To m_listStrDevicesGroupsNames.Count - 1
                If m_listStrDevicesGroupsNames.Item(i).Contains("Variable Heater") Then
                    m_listStrDevicesGroupsNames.RemoveAt(i)
                    Exit For
                End If
            Next
        End If
        If CardKind = CARD_KIND.INPUT AndAlso (m_enumPlatinumType = 1106 Or m_enumPlatinumType = 1117) Then
            For i As Short = 0 To m_listStrDevicesGroupsNames.Count - 1 'load the cards string list to the combobox
                If m_listStrDevicesGroupsNames.Item(i).Contains("Light Sensor") Then
                    m_listStrDevicesGroupsNames.RemoveAt(i)
                    Exit For
                End If
            Next
        End If


        If CardKind = CARD_KIND.SCALE AndAlso (m_enumPlatinumType = 1106 Or m_enumPlatinumType = 1117) Then
            For i As Short = 0 To m_listStrDevicesGroupsNames.Count - 1 'load the cards string list to the combobox
                If m_listStrDevicesGroupsNames.Item(i).Contains("Scale") Then
                    m_listStrDevicesGroupsNames.RemoveAt(i)
                    Exit For
                End If
            Next
        End If

        ' The helper receives the group data, the NONE device id, the channel range and the free
        ' channels. All later assignments go through it.
        m_objHelper = New clsDeviceTablesUIHelper(m_objDevicesGroupsManager.GetGroupsDataForDisplayByCardKind(TypeOfIO, CardKind),
                                                  IOType, DirectCast(Language, MyCol).CurrentSelectedLanguage, m_objDevicesGroupsManager.NONE_DEVICE_ID, intFirstCardChannelNumber, intLastCardChannelNumber, listFreeChannels)

        Me.CARD_STRING = Language("PP_Card")
        Select Case CardKind
            Case DalnoMex.CARD_KIND.VARIABLE_HEATER
                COL_STRING = Language("PP_Out")
            Case DalnoMex.CARD_KIND.RELAY
                COL_STRING = Language("PP_Relay")
            Case Else
                COL_STRING = Language("PP_In")
        End Select
        CHANNEL_STRING = Language("PP_Channel")
        NONE_STRING = Language("PP_NONE")

        ' Installed devices must be loaded after the helper exists, because
        ' LoadInstalledDevicesData assigns channels through m_objHelper.
        LoadInstalledDevicesData(intFirstCardChannelNumber, intLastCardChannelNumber)

        ' Builds the PRO scale layout card by card, in channel-index order. Subtype 1 adds 2 rows
        ' on controller types 1103 and 1110 and 6 rows otherwise, subtypes 104 and 105 add 2 rows
        ' each, and any other subtype adds none. Example: subtypes 1, 104, 1 on another controller
        ' type give 6 + 2 + 6 = 14 rows, titled Scale1, RSU1 and Scale2, with channels 1–6, 1–2
        ' and 1–6.
        If CardKind = CARD_KIND.SCALE And m_intMemoryVersion >= 23 And PRO_Controllers Then

            Dim subtype As Byte
            Dim count1 As Byte = 1
            Dim count2 As Byte = 1
            Dim count3 As Byte = 1

            ScaleList = New StructScaleList
            ' The list and counters are reset so that running InitializeTable again does not
            ' append a second copy of the layout.
            ScaleCardSublist.Clear()
            m_intTotalTableDataSize = 0
            ScaleRowNumber = 0

            For index3 As Byte = 0 To m_objConfigurator.TotalCardChannels(CARD_KIND.SCALE) - 1
                subtype = m_objConfigurator.CardSubType(CARD_KIND.SCALE, index3)

                If subtype = 1 Then 'Scale has 6 channels, 'same logic as in the board (scaleboard.asm) -  RGB Scale = 2
                    Select Case m_enumPlatinumType
                        Case 1103, 1110
                            m_intTotalTableDataSize += m_intRecordSize * 2
                            ScaleRowNumber += 2
                            ScaleList.SubType = subtype
                            ScaleList.Title = "Scale" & count1
                            For Channel As Byte = 0 To 1
                                ScaleList.Channel = Channel + 1
                                ScaleCardSublist.Add(ScaleList)
                            Next
                            count1 += 1
                        Case Else
                            m_intTotalTableDataSize += m_intRecordSize * 6
                            ScaleRowNumber += 6
                            ScaleList.SubType = subtype
                            ScaleList.Title = "Scale" & count1
                            For Channel As Byte = 0 To 5
                                ScaleList.Channel = Channel + 1
                                ScaleCardSublist.Add(ScaleList)
                            Next
                            count1 += 1
                    End Select

                ElseIf subtype = 104 Then 'RSU

                    m_intTotalTableDataSize += m_intRecordSize * 2
                    ScaleRowNumber += 2
                    ScaleList.SubType = subtype
                    ScaleList.Title = "RSU" & count2
                    For Channel As Byte = 0 To 1
                        ScaleList.Channel = Channel + 1
                        ScaleCardSublist.Add(ScaleList)
                    Next
                    count2 += 1

                ElseIf subtype = 105 Then 'Red Lion
                    m_intTotalTableDataSize += m_intRecordSize * 2
                    ScaleRowNumber += 2
                    ScaleList.SubType = subtype
                    ' Subtype 105 cards are counted by their own counter, so their titles start
                    ' again at Scale1, apart from the subtype 1 numbering.
                    ScaleList.Title = "Scale" & count3
                    For Channel As Byte = 0 To 1
                        ScaleList.Channel = Channel + 1
                        ScaleCardSublist.Add(ScaleList)
                    Next
                    count3 += 1
                End If
            Next
        Else
            ' Outside the PRO scale layout the data size is one record per channel of the card
            ' kind.
            m_intTotalTableDataSize = m_objConfigurator.TotalCardChannels(CardKind) * m_intRecordSize
        End If
    End Sub

    ''' <summary>
    ''' Update channels_devices_ds with the latest user changes in the grid - Update I/O Data with the latest user changes in the grid
    ''' </summary>
    ''' <param name="dg_table">Grid to copy data from</param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        ' The order matters here. The grid is filled from the helper first, then UpdateHelpArray
        ' copies it into help_array, which SpecailDeviceValidate uses as the last accepted values,
        ' and only then is change tracking updated.
        FillCommonData(dg_table)
        MyBase.UpdateHelpArray(dg_table)
        UpdateChangesMonitorTracker(dg_table)

    End Sub
    ''' <summary>
    ''' Set Record size and number of data containing rows and columns
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()
        'Set table height
        If CardKind = CARD_KIND.SCALE And m_intMemoryVersion >= 23 And PRO_Controllers Then
            ' ScaleRowNumber exists only after InitializeTable has built the scale layout, so this
            ' must run after InitializeTable.
            m_intTableTotalRows = ScaleRowNumber
        Else
            m_intTableTotalRows = m_objConfigurator.TotalCardChannels(CardKind)
        End If
        m_intTableTotalColumns = 3
    End Sub

    ''' <summary>
    ''' Validate user selected values and if valid update OLD array, VALID array with new values and if check existence channels and devices_groups ds data
    ''' </summary>
    ''' <param name="row_num">row_num to check</param>
    ''' <param name="col_num">col_num to check</param>
    ''' <param name="dg_table">Grid to copy data from and validate</param>
    ''' <remarks></remarks>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        ' The device checks run before CheckChange, so CheckChange sees any value they rolled
        ' back.
        If col_num <= 2 Then SpecailDeviceValidate(row_num, col_num, dg_table)
        CheckChange(row_num, dg_table)

    End Sub
    ''' <summary>
    ''' Load installed devices names to devices_groupsds - load installed devices to corresponding numbers ds - load installed devices data to temp table - set record size and number of rows and columns
    ''' </summary>
    ''' <param name="dg_table">Grid to copy data from</param>
    ''' <remarks></remarks>
    Protected Sub FillCommonData(ByRef dg_table As datagridTable)

        ' Each branch first writes the helper's connected channels to their rows. It then fills
        ' every row whose column 1 is still DBNull with a label, NONE_STRING and device number
        ' "0", so every row ends up populated.
        m_intChannelNumber = 0
        Dim m_chan_row_num As Int16

        'Set data from smc to data grid
        Dim card_excep_chan_num As Short = 0, j As Byte = 0, k As Byte = 0, n As Byte = 1, start_row As Short = 0, end_row As Short = 0
        Dim cc As Byte = 0

        Select Case m_intMemoryVersion
            ' Memory versions 0 to 19 use the simple layout for all card kinds, and the label of
            ' an empty row is its one-based row number.
            Case 0 To 19
                For i = 0 To m_objHelper.NumberOfConnectedChannels - 1
                    m_intChannelNumber = m_objHelper.ConnectedChannels()(i)
                    m_chan_row_num = m_objHelper.ChannelRowNumber(m_intChannelNumber)
                    dg_table.AddData(m_intChannelNumber, m_chan_row_num, 0)
                    dg_table.AddData(m_objHelper.SelectedGroupNameByChennel(m_intChannelNumber), m_chan_row_num, 1)
                    dg_table.AddData(m_objHelper.SelectedDeviceNumberByChannel(m_intChannelNumber), m_chan_row_num, 2)
                Next

                For Each item As DataRow In dg_table.GetDataTable.Rows
                    If IsDBNull(item.ItemArray(1)) Then
                        dg_table.AddData(card_excep_chan_num + 1, card_excep_chan_num, 0)
                        dg_table.AddData(NONE_STRING, card_excep_chan_num, 1)
                        dg_table.AddData("0", card_excep_chan_num, 2)
                    End If
                    card_excep_chan_num += 1
                Next

            Case Else
                Select Case CardKind
                    Case CARD_KIND.RELAY
                        ' Counts installed relay cards by box, using each card's first absolute
                        ' channel: box 0 is counted in j and box 1 in k. The cc index keeps
                        ' FirstAbsChannelsPerRelayCard in step with the card loop.
                        For Each item In m_objConfigurator.InstalledRelaysCardSlots
                            m_intChannelNumber = m_objConfigurator.FirstAbsChannelsPerRelayCard(cc)
                            Select Case m_objConfigurator.CardBoxByChannel(CARD_KIND.RELAY, m_intChannelNumber)
                                Case 0
                                    j += 1
                                Case 1
                                    k += 1
                            End Select
                            cc += 1
                        Next


                        ' Fills the main-box relays. The loop stops at the first connected channel
                        ' that is at or beyond m_intExtansionFirstChannelNumber, or that is 0.
                        ' start_row counts the entries used, so the extension loop continues from
                        ' the next connected channel.
                        For i = 0 To (j * m_objConfigurator.NumberOfChannelsPerCard(CARD_KIND.RELAY)) - 1
                            m_intChannelNumber = m_objHelper.ConnectedChannels()(i)
                            If m_intChannelNumber >= m_intExtansionFirstChannelNumber Or m_intChannelNumber = 0 Then Exit For
                            m_chan_row_num = m_objHelper.ChannelRowNumber(m_intChannelNumber)
                            dg_table.AddData(m_intChannelNumber, m_chan_row_num, 0)
                            dg_table.AddData(m_objHelper.SelectedGroupNameByChennel(m_intChannelNumber), m_chan_row_num, 1)
                            dg_table.AddData(m_objHelper.SelectedDeviceNumberByChannel(m_intChannelNumber), m_chan_row_num, 2)
                            start_row += 1
                        Next
                        If k > 0 Then
                            ' end_row is the number of main-box relay rows. Example: 2 main cards
                            ' of 8 channels give 16.
                            end_row = j * m_objConfigurator.NumberOfChannelsPerCard(CARD_KIND.RELAY)
                            For i = end_row To m_objConfigurator.TotalRelays - 1
                                m_intChannelNumber = m_objHelper.ConnectedChannels()(start_row)
                                If m_intChannelNumber > 0 Then
                                    If end_row < m_objConfigurator.TotalRelays - 1 Then
                                        m_chan_row_num = m_intChannelNumber - 1
                                        ' In VB, & binds more loosely than + and -, so the
                                        ' arithmetic runs before concatenation. Example: with the
                                        ' extension starting at channel 17, channel 19 is labelled
                                        ' "E1- 3" on row 18.
                                        dg_table.AddData("E1- " & m_intChannelNumber - m_intExtansionFirstChannelNumber + 1, m_chan_row_num, 0)
                                    Else
                                        m_chan_row_num = m_intChannelNumber - 1
                                        ' This branch numbers the extension relay from end_row
                                        ' instead. Example: end_row 16 and channel 19 give "E1-
                                        ' 3".
                                        dg_table.AddData("E1- " & m_intChannelNumber - end_row, m_chan_row_num, 0)
                                    End If

                                    dg_table.AddData(m_objHelper.SelectedGroupNameByChennel(m_intChannelNumber), m_chan_row_num, 1)
                                    dg_table.AddData(m_objHelper.SelectedDeviceNumberByChannel(m_intChannelNumber), m_chan_row_num, 2)
                                End If
                                start_row += 1
                                n += 1
                            Next
                        End If

                        If k > 0 Then
                            For Each item As DataRow In dg_table.GetDataTable.Rows
                                If IsDBNull(item.ItemArray(1)) Then
                                    ' Rows at or past end_row belong to the extension box and are
                                    ' labelled from 1. Example: with end_row 16, row 16 becomes
                                    ' "E1- 1".
                                    If card_excep_chan_num > end_row - 1 Then
                                        dg_table.AddData("E1- " & card_excep_chan_num - end_row + 1, card_excep_chan_num, 0)
                                    Else
                                        dg_table.AddData(card_excep_chan_num + 1, card_excep_chan_num, 0)

                                    End If
                                    dg_table.AddData(NONE_STRING, card_excep_chan_num, 1)
                                    dg_table.AddData("0", card_excep_chan_num, 2)
                                End If
                                card_excep_chan_num += 1
                            Next
                        Else
                            For Each item As DataRow In dg_table.GetDataTable.Rows 'fill empty cards data
                                If IsDBNull(item.ItemArray(1)) Then
                                    dg_table.AddData(card_excep_chan_num + 1, card_excep_chan_num, 0)
                                    dg_table.AddData(NONE_STRING, card_excep_chan_num, 1)
                                    dg_table.AddData("0", card_excep_chan_num, 2)
                                End If
                                card_excep_chan_num += 1
                            Next
                        End If
                    Case CARD_KIND.SCALE
                        ' In the PRO scale layout column 0 shows the channel within the card,
                        ' taken from ScaleCardSublist. For example, the first row of every card
                        ' shows 1.
                        If CardKind = CARD_KIND.SCALE And m_intMemoryVersion >= 23 And PRO_Controllers Then
                            For i = 0 To m_objHelper.NumberOfConnectedChannels - 1 'get the data from the datagrid and fill the data
                                m_intChannelNumber = m_objHelper.ConnectedChannels()(i)
                                m_chan_row_num = m_objHelper.ChannelRowNumber(m_intChannelNumber)
                                dg_table.AddData(ScaleCardSublist(m_intChannelNumber - 1).Channel, m_chan_row_num, 0)
                                dg_table.AddData(m_objHelper.SelectedGroupNameByChennel(m_intChannelNumber), m_chan_row_num, 1)
                                dg_table.AddData(m_objHelper.SelectedDeviceNumberByChannel(m_intChannelNumber), m_chan_row_num, 2)
                            Next
                            For Each item As DataRow In dg_table.GetDataTable.Rows
                                If IsDBNull(item.ItemArray(1)) Then
                                    dg_table.AddData(ScaleCardSublist(card_excep_chan_num).Channel, card_excep_chan_num, 0)
                                    dg_table.AddData(NONE_STRING, card_excep_chan_num, 1)
                                    dg_table.AddData("0", card_excep_chan_num, 2)
                                End If
                                card_excep_chan_num += 1
                            Next
                        Else
                            For i = 0 To m_objHelper.NumberOfConnectedChannels - 1 'get the data from the datagrid and fill the data
                                m_intChannelNumber = m_objHelper.ConnectedChannels()(i)
                                m_chan_row_num = m_objHelper.ChannelRowNumber(m_intChannelNumber)
                                dg_table.AddData(m_intChannelNumber, m_chan_row_num, 0)
                                dg_table.AddData(m_objHelper.SelectedGroupNameByChennel(m_intChannelNumber), m_chan_row_num, 1)
                                dg_table.AddData(m_objHelper.SelectedDeviceNumberByChannel(m_intChannelNumber), m_chan_row_num, 2)
                            Next
                            For Each item As DataRow In dg_table.GetDataTable.Rows 'fill empty cards data
                                If IsDBNull(item.ItemArray(1)) Then
                                    dg_table.AddData(card_excep_chan_num + 1, card_excep_chan_num, 0)
                                    dg_table.AddData(NONE_STRING, card_excep_chan_num, 1)
                                    dg_table.AddData("0", card_excep_chan_num, 2)
                                End If
                                card_excep_chan_num += 1
                            Next
                        End If

                    Case Else
                        For i = 0 To m_objHelper.NumberOfConnectedChannels - 1 'get the data from the datagrid and fill the data
                            m_intChannelNumber = m_objHelper.ConnectedChannels()(i)
                            m_chan_row_num = m_objHelper.ChannelRowNumber(m_intChannelNumber)
                            dg_table.AddData(m_intChannelNumber, m_chan_row_num, 0)
                            dg_table.AddData(m_objHelper.SelectedGroupNameByChennel(m_intChannelNumber), m_chan_row_num, 1)
                            dg_table.AddData(m_objHelper.SelectedDeviceNumberByChannel(m_intChannelNumber), m_chan_row_num, 2)
                        Next

                        For Each item As DataRow In dg_table.GetDataTable.Rows 'fill empty cards data
                            If IsDBNull(item.ItemArray(1)) Then
                                dg_table.AddData(card_excep_chan_num + 1, card_excep_chan_num, 0)
                                dg_table.AddData(NONE_STRING, card_excep_chan_num, 1)
                                dg_table.AddData("0", card_excep_chan_num, 2)
                            End If
                            card_excep_chan_num += 1
                        Next
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Validate speciall selections made by the user (Relays / MultiHeater / GasHeater / Acutator / PID) 
    ''' </summary>
    ''' <param name="row_num"></param>
    ''' <param name="col_num"></param>
    ''' <param name="dg_table"></param>
    ''' <remarks></remarks>
    Protected Sub SpecailDeviceValidate(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' new_val_to_assign stays 0 when column 2 is DBNull, and the column 2 case treats that 0
        ' as an invalid number.
        Dim new_val_to_assign As Short, group_name As String = ""
        ' Column 0 holds the channel label, and row+1 is used where the label is not a number.
        ' For PRO scale rows that label is per card, so it is replaced by row+1 below.
        Dim card_num As Short = If(IsNumeric(dg_table.Data(row_num, 0)), dg_table.Data(row_num, 0), row_num + 1)
        If Not IsDBNull(dg_table.Data(row_num, 2)) Then

            ' Input that is not numeric, or that does not fit in Short (CShort throws on
            ' overflow), is replaced by the last accepted value from help_array, and validation
            ' stops.
            If Not IsNumeric(dg_table.Data(row_num, 2)) Then
                dg_table.Data(row_num, 2) = help_array(row_num, 2)  '04.06.14
                Exit Sub
            Else

                Try
                    new_val_to_assign = CShort(dg_table.Data(row_num, 2))

                Catch ex As Exception
                    dg_table.Data(row_num, 2) = help_array(row_num, 2)   '08.06.14
                    Exit Sub
                End Try

            End If

        End If

        If Not IsDBNull(dg_table.Data(row_num, 1)) Then
            group_name = dg_table.Data(row_num, 1)
        End If

        ' If the group is not NONE and neither the group nor the number differs from help_array,
        ' nothing changed and the helper is not called again.
        If Not IsDBNull(dg_table.Data(row_num, 2)) AndAlso group_name <> NONE_STRING AndAlso (dg_table.Data(row_num, 2) = help_array(row_num, 2) And dg_table.Data(row_num, 1) = help_array(row_num, 1)) Then  '08.06.14 no need to validate the device number
            Exit Sub
        End If
        If CardKind = CARD_KIND.SCALE And m_intMemoryVersion >= 23 And PRO_Controllers Then
            card_num = row_num + 1
        End If

        Select Case col_num
            Case 1
                ' Selecting NONE unassigns the channel. The device number is cleared to "0" in
                ' both the grid and help_array only when UnAssignChannel returns True.
                If group_name = NONE_STRING AndAlso Me.m_objHelper.UnAssignChannel(card_num) = True Then
                    dg_table.Data(row_num, 2) = "0"
                    help_array(row_num, 2) = "0"
                    Exit Sub
                End If

                ' Assigning a group asks the helper for the next free device number. A positive
                ' result is written to both the grid and help_array. If the result is neither
                ' positive nor -2, nothing changes here.
                new_val_to_assign = m_objHelper.AssignChannelAndGetNextDeviceNumber(card_num, group_name, row_num)
                If new_val_to_assign > 0 Then
                    dg_table.Data(row_num, 2) = new_val_to_assign
                    help_array(row_num, 2) = new_val_to_assign
                    Exit Sub
                ElseIf new_val_to_assign = -2 Then
                    ' The "#" placeholder in the message is replaced by the quoted group name. The
                    ' group cell is then rolled back so the grid matches help_array again.
                    MessageBox.Show(Language("NO_FREE_NUMBER_AVAILABLE").ToString.Replace("#", "'" + group_name + "'"), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    dg_table.Data(row_num, 1) = help_array(row_num, 1)
                    Exit Sub
                End If


            Case 2 'Device Number
                ' Device number 0, including a DBNull cell, is rolled back. Under NONE the number
                ' is forced to "0", and a number typed with no group selected is rejected with a
                ' message.
                If new_val_to_assign = 0 Then
                    dg_table.Data(row_num, 2) = help_array(row_num, 2) '04.06.14
                    Exit Sub
                ElseIf group_name = NONE_STRING Then
                    dg_table.Data(row_num, 2) = "0"
                    help_array(row_num, 2) = "0"
                    Exit Sub
                ElseIf group_name = "" Then
                    MessageBox.Show(Language("NO_DEVICE_SELECTED"), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    dg_table.Data(row_num, 2) = help_array(row_num, 2) '04.06.14
                    Exit Sub
                End If

                ' The helper checks the new number for the channel. Only NO_ERROR copies it into
                ' help_array; every other result rolls the cell back.
                Dim enumReplaceResult As ValidationError = m_objHelper.ReplaceChannelDeviceNumber(card_num, CStr(new_val_to_assign))
                Select Case enumReplaceResult

                    Case ValidationError.NO_ERROR
                        help_array(row_num, 2) = dg_table.Data(row_num, 2)
                        Exit Sub
                    Case ValidationError.MAX_NUMBER_OF_GROUP_VIOLATION
                        ' The range message shows 1 up to the maximum device count of the
                        ' channel's group.
                        Utilities.ShowMinMaxMsg(Language("PB_Message5"), 1, m_objHelper.GroupMaxDevices(card_num))
                        dg_table.Data(row_num, 2) = help_array(row_num, 2) '04.06.14
                        Exit Sub
                    Case ValidationError.NO_FREE_NUMBER_AVAILABLE
                        MessageBox.Show(Language("NO_FREE_NUMBER_AVAILABLE"), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        dg_table.Data(row_num, 2) = help_array(row_num, 2) '04.06.14
                        Exit Sub
                End Select

                ''set temp grid value == ValidRelativeDeviceNumber                
                dg_table.Data(row_num, 2) = help_array(row_num, 2) '04.06.14
                ' Any other result, such as SELECTED_NUMBER_ALREADY_INUSE, uses the enum member's
                ' name as the language key for the message.
                MessageBox.Show(Language(enumReplaceResult.ToString), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)


        End Select

    End Sub

    ''' <summary>
    ''' Describes the bottom grid as one centred cell backed by m_objDtForDownGrid, the same table
    ''' that UpdateRelayStatus rewrites.
    ''' </summary>
    Public Overrides ReadOnly Property DownGridProperties() As GridProperties
        Get
            Dim GridData As New GridProperties
            With GridData
                .TotalColumns = 1
                .TotalRows = 1
                .ColumnsAlignment = New List(Of DataGridViewContentAlignment)
                .ColumnsAlignment.Add(DataGridViewContentAlignment.MiddleCenter)

                .Data = m_objDtForDownGrid

            End With
            Return GridData
        End Get
    End Property


    ''' <summary>
    ''' Default indexed property: it looks up the relay entry for an absolute channel in the output
    ''' map and returns False only when the matching entry's CardKind is 0.
    ''' </summary>
    Default Friend ReadOnly Property RelayNoneCard(ByVal ChannelNumber As Short) As Boolean
        Get
            With Me.m_objIOMap
                Dim res As DeviceConfigData = .OutputDevicesMap.FirstOrDefault(Function(x) x.CardKind = CARD_KIND.RELAY And x.AbsChannel = ChannelNumber)

                If res.CardKind = 0 Then  'or if m_intO_number = -1 = no card
                    Return False
                End If

            End With
            Return True
        End Get

    End Property

    ''' <summary>
    ''' Both selection changes and cell dirty-state changes go to UpdateRelayStatus; its row check
    ''' stops repeated calls for the same row from rebuilding the text.
    ''' </summary>
    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of TableGridEventsHandlerDefinition))
        TableGridEventListObject.Add(New TableGridEventsHandlerDefinition With {.GridEvent = DataGridViewEvents.SelectionChanged, .EventHandler = AddressOf UpdateRelayStatus})
        TableGridEventListObject.Add(New TableGridEventsHandlerDefinition With {.GridEvent = DataGridViewEvents.CurrentCellDirtyStateChanged, .EventHandler = AddressOf UpdateRelayStatus})
    End Sub

End Class
