' Keeps the list of history-log items a controller can record, each with a yes/no selection, and
' moves that selection between the controller's byte buffer, a one-row DataTable and an editable
' grid. ReadData fills conv_buf from the controller. CopyData_ForReceive then decodes it into the
' sorted definition list and three parallel lists: selected items, their enum names and their
' translated names. AddReceivedRecordToDB then writes every selection into the single DB row,
' while setting TableDB rebuilds the lists from such a row instead. The grid has one check-box row
' per item from LEVEL up to BROWSER_ITEMS; UpdateStruct writes it back and asks for confirmation
' before transmit. The convertor properties only reach items already in the selected list, so they
' must be set after a receive or a TableDB assignment.
Option Explicit On

Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Partial Public Class HistoryViewItemsDefinition
    Inherits cPlatinumHistoryBaseClass
    ''' <summary>
    ''' Defins the possible time and temp. items for logging, with their values as well
    ''' </summary>
    ''' <remarks></remarks>
    Dim m_objHistoryViewItemsDefinition As SortedList(Of HISTORY_VIEW_ITEMS, HistoryViewItemsDefinition_Struct)
    ''' <summary>
    ''' Initializes a list of History View items selected by the user for logging in the history
    ''' log
    ''' </summary>
    ''' <remarks></remarks>
    Dim m_objHistoryViewSelectedItems As List(Of HistoryViewItemsDefinition_Struct)
    ''' <summary>
    ''' Enum names of the selected items, kept in the same order as m_objHistoryViewSelectedItems so
    ''' that an index into one list matches the other.
    ''' </summary>
    Dim m_strHistoryViewSelectedItemsNames As List(Of String)
    ''' <summary>
    ''' Translated names of the selected items in the same order; SelectedItemsNamseList(True)
    ''' returns this list, and CopyData_ForReceive fills it.
    ''' </summary>
    Dim m_strHistoryViewSelectedItemsLanguageNames As List(Of String)
    ''' <summary>
    ''' Set to true when the user made changes in the table
    ''' </summary>
    ''' <remarks></remarks>
    Dim m_boolSettingChanged As Boolean = False
    Dim m_enumHistoryViewVersion As TableVersion = TableVersion.INITIAL_VERSION
    ''' <summary>
    ''' Taken from the related objects given to InitializeTable; stays Nothing when none of them has
    ''' the type name HistoryViewIndex.
    ''' </summary>
    Dim m_objHistoryViewIndex As HistoryViewIndex

    ''' <summary>
    ''' Every enum name except BROWSER_ITEMS becomes a column; BROWSER_ITEMS is used elsewhere only
    ''' as the upper bound of the item range and as the basis of the buffer size.
    ''' </summary>
    Public Sub New()
        m_objHistoryViewItemsDefinition = New SortedList(Of HISTORY_VIEW_ITEMS, HistoryViewItemsDefinition_Struct)
        m_objHistoryViewSelectedItems = New List(Of HistoryViewItemsDefinition_Struct)
        m_strHistoryViewSelectedItemsNames = New List(Of String)
        m_strHistoryViewSelectedItemsLanguageNames = New List(Of String)
        _ShowColumnsHeader = True
        m_strTableName = "History Setup"

        '   set the names of the table comuns/columns
        '---------------------------------------------vs 1.80------------------------------------------------
        m_strListDBTableColumnsNames.Clear()
        ' Enum.GetNames returns names in order of their values, so a column's position equals its
        ' item's enum value; AddReceivedRecordToDB and ConvertDataFromStructureToDataTable index
        ' columns by CInt of the item and depend on this.
        m_strListDBTableColumnsNames.AddRange([Enum].GetNames(GetType(HISTORY_VIEW_ITEMS)))
        m_strListDBTableColumnsNames.Remove(HISTORY_VIEW_ITEMS.BROWSER_ITEMS.ToString())

        ' The table is built only after the column list is set, so its columns are exactly the
        ' names above.
        CreateHistoryDBTable()

        select_last_row = True
        ' Command ID passed to ReadMessage when this table is read from the controller.
        m_intTableCommandID = 55
        m_boolUseGraph = False
    End Sub

    ''' <summary>
    ''' Rebuilds the column list from scratch on each set, so setting it twice never removes a
    ''' column twice. For INITIAL_VERSION the three CO2 columns are also dropped: with N enum names
    ''' that leaves N-4 columns, against N-1 for any other version.
    ''' </summary>
    Public WriteOnly Property HistoryViewTableVersion() As TableVersion
        Set(ByVal Cur_Version As TableVersion)

            m_strListDBTableColumnsNames.Clear()
            m_strListDBTableColumnsNames.AddRange([Enum].GetNames(GetType(HISTORY_VIEW_ITEMS)))
            m_strListDBTableColumnsNames.Remove(HISTORY_VIEW_ITEMS.BROWSER_ITEMS.ToString())


            With Cur_Version
                Select Case Cur_Version
                    Case TableVersion.INITIAL_VERSION
                        m_strListDBTableColumnsNames.Remove(HISTORY_VIEW_ITEMS.CO2_AVG.ToString())
                        m_strListDBTableColumnsNames.Remove(HISTORY_VIEW_ITEMS.CO2_MAX.ToString())
                        m_strListDBTableColumnsNames.Remove(HISTORY_VIEW_ITEMS.CO2_MIN.ToString())

                End Select
                ' The table is recreated so that its columns match the list for this version.
                CreateHistoryDBTable()
            End With

        End Set
    End Property
    ''' <summary>
    ''' Item in the structure list
    ''' </summary>
    ''' <param name="index"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Overloads Property Item(ByVal index As Integer) As HistoryViewItemsDefinition_Struct
        Get
            ' Indexes the selected items only, not the full definition list; index 0 is the first
            ' selected item in enum order, and an index past the selected count throws.
            Return m_objHistoryViewSelectedItems(index)
        End Get
        Set(ByVal Value As HistoryViewItemsDefinition_Struct)

        End Set
    End Property

    Public Overrides Property TableDB As DataTable
        Get

            Return MyBase.TableDB
        End Get
        Set(ByVal value As DataTable)
            MyBase.TableDB = value
            ' Rebuilds the in-memory lists from row 0 of the new table, so the table must have at
            ' least one row and column names that parse as HISTORY_VIEW_ITEMS.
            ConvertDBToDataStructure()
        End Set
    End Property

    Public ReadOnly Property SelectedItemsDefinitionList() As List(Of HistoryViewItemsDefinition_Struct)
        Get
            ' Returns the list object itself, so the convertor setters' changes are seen by any
            ' caller holding it.
            Return m_objHistoryViewSelectedItems
        End Get
    End Property
    ''' <summary>
    ''' List of logged selected items Names
    ''' </summary>
    ''' <value></value>
    ''' <returns>The selected items name list in English</returns>
    ''' <remarks>The list must be in the same order as the HistoryViewSelectedItemsDefinitionList
    ''' list</remarks>
    Public ReadOnly Property SelectedItemsNamseList(Optional forDisplay As Boolean = False) As List(Of String)
        Get
            ' True gives the translated names, False the enum names; both lists follow the order
            ' of SelectedItemsDefinitionList.
            If forDisplay Then
                Return m_strHistoryViewSelectedItemsLanguageNames
            Else
                Return m_strHistoryViewSelectedItemsNames
            End If
        End Get
    End Property


    ''' <summary>
    ''' Attaches the convertor to each selected item in the TEMPERATURE group. Each item is read
    ''' out, changed and written back at the same index, so the list keeps the change even for a
    ''' value type, and its order stays aligned with the names lists.
    ''' </summary>
    Public WriteOnly Property TempConvertor() As ValueConvertor
        Set(ByVal convertor As ValueConvertor)
            Dim item As HistoryViewItemsDefinition_Struct

            ' RemoveAt followed by Insert keeps Count unchanged, so the loop bound fixed at the
            ' start stays valid.
            For index As Integer = 0 To m_objHistoryViewSelectedItems.Count - 1
                Select Case m_objHistoryViewSelectedItems(index).ItemTypeGroup
                    Case HISTORY_VIEW_ITEMS_GROUP.TEMPERATURE
                        item = m_objHistoryViewSelectedItems(index)
                        item.SetConvertor(convertor)
                        m_objHistoryViewSelectedItems.RemoveAt(index)
                        m_objHistoryViewSelectedItems.Insert(index, item)
                End Select
            Next
        End Set
    End Property

    ''' <summary>
    ''' Same read-change-write-back pattern as TempConvertor, applied to items in the FEED group.
    ''' </summary>
    Public WriteOnly Property FeedConvertor() As ValueConvertor
        Set(ByVal convertor As ValueConvertor)
            Dim item As HistoryViewItemsDefinition_Struct

            For index As Integer = 0 To m_objHistoryViewSelectedItems.Count - 1
                Select Case m_objHistoryViewSelectedItems(index).ItemTypeGroup
                    Case HISTORY_VIEW_ITEMS_GROUP.FEED
                        item = m_objHistoryViewSelectedItems(index)
                        item.SetConvertor(convertor)
                        m_objHistoryViewSelectedItems.RemoveAt(index)
                        m_objHistoryViewSelectedItems.Insert(index, item)
                End Select
            Next
        End Set
    End Property
    ''' <summary>
    ''' Same pattern again, for items in the TIME group, which GetItemGroup gives only to
    ''' HISTORY_TIME.
    ''' </summary>
    Public WriteOnly Property TimeConvertor() As ValueConvertor
        Set(ByVal convertor As ValueConvertor)
            Dim item As HistoryViewItemsDefinition_Struct

            For index As Integer = 0 To m_objHistoryViewSelectedItems.Count - 1
                Select Case m_objHistoryViewSelectedItems(index).ItemTypeGroup
                    Case HISTORY_VIEW_ITEMS_GROUP.TIME
                        item = m_objHistoryViewSelectedItems(index)
                        item.SetConvertor(convertor)
                        m_objHistoryViewSelectedItems.RemoveAt(index)
                        m_objHistoryViewSelectedItems.Insert(index, item)
                End Select
            Next
        End Set
    End Property

    ''' <summary>
    ''' The base call comes first because Table_Version and _RelatedObjects, used below, are read
    ''' after it has run.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        HistoryViewTableVersion = CType(Table_Version, TableVersion)
        ' Two bytes per item, Primary then Secondary, as CopyData_ForReceive reads them; for
        ' example, if BROWSER_ITEMS had the value 40 the buffer would be 80 bytes.
        struct_size = (HISTORY_VIEW_ITEMS.BROWSER_ITEMS) * 2
        m_intTotalTableDataSize = struct_size
        m_intRecordSize = struct_size

        Dim RelatedIndex As Integer
        Dim RelatedObjetType As String

        ' Related objects are matched by type name; if several HistoryViewIndex objects are given,
        ' the last one wins.
        For RelatedIndex = 0 To _RelatedObjects.Count - 1

            RelatedObjetType = _RelatedObjects(RelatedIndex).GetType().Name

            Select Case RelatedObjetType
                Case "HistoryViewIndex"
                    m_objHistoryViewIndex = CType(_RelatedObjects(RelatedIndex), HistoryViewIndex)
            End Select
        Next
    End Sub

    Public Overrides Function ReadData(Primary As Byte, Secondery As Byte, offset As UShort) As Boolean
        ' ReDim takes an upper bound, so conv_buf gets struct_size + 1 elements.
        ReDim conv_buf(struct_size)
        ' The whole table comes in one message from offset 0. On failure the error is logged, the
        ' reading flag is cleared and False is returned.
        If m_objCommunicationMessageAssembly.ReadMessage(conv_buf, m_intControllerID, m_intTableCommandID, struct_size, 0,
                                                         m_enumTableVersion, m_intRecordSize) = False Then
            WriteErrorToFile("HistoryViewSetup", "ReadData",
                             CType((m_intControllerID), Byte), m_intTableCommandID,
                             "FAILED TO READ NEXT BLOCK FROM CONTROLLER")
            m_boolReadingInProcess = False
            Return False
        End If
        WriteLoggerFile("HistoryViewSetup", "ReadData",
                        CType(m_intControllerID, Byte), m_intTableCommandID, "PROCCESS the received block", 0, m_boolLogReadHistory)

        ' The received buffer is also saved to XML, but only when the computer name matches this
        ' one exact name.
        Select Case My.Computer.Name.ToUpper
            Case "DEVSTATION-PC"
                SaveDBBufferToXml(conv_buf, CType(m_intCurrentPCIndex, ULong), TableCmd, TableSize, DataDirection.DATA_RECEIVE.ToString, m_strTableName, Primary)
        End Select

        Return True
    End Function

    Public Overrides Sub CopyData(data_direction As DataDirection)
        If data_direction = DataDirection.DATA_RECEIVE Then
            CopyData_ForReceive()
        Else
            CopyData_ForTransmit()
        End If

    End Sub

    ''' <summary>
    ''' Decodes conv_buf into the definition list and the selected lists, then mirrors the
    ''' selections into the DB row.
    ''' </summary>
    Private Sub CopyData_ForReceive()
        Dim Primary As Byte
        Dim Secondary As Byte
        Dim param_index As Integer = 1
        Dim item_index As HISTORY_VIEW_ITEMS

        m_boolReadingInProcess = False

        ' All four lists are cleared first: a repeated receive would otherwise duplicate the
        ' selected entries, and the sorted list's Add would throw on a key it already holds.
        m_objHistoryViewSelectedItems.Clear()
        m_objHistoryViewItemsDefinition.Clear()
        m_strHistoryViewSelectedItemsNames.Clear()
        m_strHistoryViewSelectedItemsLanguageNames.Clear()

        Try
            ' Loops over the column count, not the enum count, so INITIAL_VERSION decodes fewer
            ' items. Item i takes enum value i, so the items read are the enum values from 0 to
            ' the column count minus one.
            For item_index = 0 To CType(m_strListDBTableColumnsNames.Count - 1, HISTORY_VIEW_ITEMS)
                ' Resets the shared record so that no field carries over from the previous item.
                m_objHistoryRecord = CType(Nothing, HistoryViewItemsDefinition_Struct)
                ElementConverterA(conv_buf, Primary, DataDirection.DATA_RECEIVE, param_index)
                ElementConverterA(conv_buf, Secondary, DataDirection.DATA_RECEIVE, param_index)
                m_objHistoryRecord.ItemType = item_index
                m_objHistoryRecord.ItemLanguageName = Language("HistoryViewItem_" & item_index.ToString())
                m_objHistoryRecord.ItemName = item_index.ToString
                ' Only the Primary byte decides selection; the Secondary byte is read so that the
                ' next item starts at the right buffer position.
                m_objHistoryRecord.ItemSelected = Primary
                m_objHistoryRecord.ItemTypeGroup = GetItemGroup(item_index)
                m_objHistoryRecord.SetDivider()
                ' A selected item is appended to all three parallel lists at once, keeping them in
                ' the same order.
                If m_objHistoryRecord.ItemSelected = YES_NO.YES Then
                    m_strHistoryViewSelectedItemsNames.Add(CStr(m_objHistoryRecord.ItemName))
                    m_strHistoryViewSelectedItemsLanguageNames.Add(CStr(m_objHistoryRecord.ItemLanguageName))
                    m_objHistoryViewSelectedItems.Add(CType(m_objHistoryRecord, HistoryViewItemsDefinition_Struct))
                End If
                ' Every decoded item goes into the definition list whether selected or not, so
                ' that UpdateStruct and AddReceivedRecordToDB can look up any of them.
                m_objHistoryViewItemsDefinition.Add(item_index, CType(m_objHistoryRecord, HistoryViewItemsDefinition_Struct))
            Next

            AddReceivedRecordToDB()

        Catch ex As Exception
            ' Any error is rethrown as a plain Exception whose message has the method name in
            ' front.
            Throw New Exception("Error On CopyData_ForReceive: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Column 0 shows the read-only item name, column 1 a check box for the selection.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.TheDataGrid.Columns(0).HeaderText = CType(Language("P_DataToCollect"), String)
        dg_display.TheDataGrid.Columns(1).HeaderText = CType(Language("P_Select"), String)


        'set the width of the columns
        dg_display.TheDataGrid.Columns(0).Width = 200
        dg_display.TheDataGrid.Columns(1).Width = 60


        'sets the alignment of the columns
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' Column 1 is drawn as check boxes, which fit the True/False values that
        ' ConvertDataFromStructureToDataTable writes.
        dg_display.ColumnPresentation(1) = New DataGridViewCheckBoxCell


        Return True
    End Function
    Protected Overrides Sub SetLanguageColumnsNames()
        For index As Integer = 0 To m_strListDBTableColumnsNames.Count - 1
            ' Uses the same "HistoryViewItem_" key prefix as CopyData_ForReceive, so grid headers
            ' and item display names come from the same texts.
            m_strListLanguageColumnsNames.Add(Language("HistoryViewItem_" & m_strListDBTableColumnsNames(index)).ToString)
        Next
        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 61
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim index As HISTORY_VIEW_ITEMS
        ' Each row gets the translated item name and a Boolean that is True only when the DB cell
        ' text parses to YES_NO.YES; the cell is read at the item's enum value as its column
        ' index.
        For index = HISTORY_VIEW_ITEMS.LEVEL To HISTORY_VIEW_ITEMS.BROWSER_ITEMS - 1
            dg_table(index - 2, 0) = Language("HistoryViewItem_" & index.ToString)
            dg_table(index - 2, 1) = IIf([Enum].Parse(GetType(YES_NO), CStr(m_dtObjTableDB.Rows(0).Item(CInt(index)))) = YES_NO.YES,
                                               True, False)
        Next
    End Sub

    ''' <summary>
    ''' Copies the grid check boxes into the definition list, one row per item from LEVEL upward. If
    ''' any selection differs, it asks for confirmation: No aborts and reloads the grid from the DB
    ''' row; with no change, it aborts without asking. m_boolSettingChanged is never reset here, so
    ''' once True it stays True on later calls.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable,
                                      ByRef dg_display As DalnoMex.datagridDisplay,
                                      Optional ByRef AbortTransmit As Boolean = False)
        Dim item_struct As HistoryViewItemsDefinition_Struct
        Dim row_index As Integer = 0
        Dim FieldIndex As HISTORY_VIEW_ITEMS
        Dim last_selection As YES_NO
        ' Each comma in the message text becomes a period followed by a line break.
        Dim confirm_message As String = Language("PPE_Message6").ToString().Replace(",", "." & vbCrLf)
        Dim confirm_title As String = CType(Language("Menu_Item_61"), String)
        Try

            For FieldIndex = HISTORY_VIEW_ITEMS.LEVEL To HISTORY_VIEW_ITEMS.BROWSER_ITEMS - 1
                ' Needs every item in the range to be in the definition list, as after a receive;
                ' a missing key throws, and the Catch below ends the method without setting
                ' AbortTransmit.
                item_struct = m_objHistoryViewItemsDefinition(FieldIndex)
                last_selection = item_struct.ItemSelected
                m_objHistoryViewItemsDefinition.Remove(FieldIndex)
                ' The cell is compared by its text, so only a value whose string form is exactly
                ' "True" counts as selected.
                If dg_table(row_index, &H1S).ToString = "True" Then
                    item_struct.ItemSelected = YES_NO.YES
                Else
                    item_struct.ItemSelected = YES_NO.NO
                End If
                If last_selection <> item_struct.ItemSelected And m_boolSettingChanged = False Then
                    m_boolSettingChanged = True
                End If
                ' The entry is removed and re-added under the same key, so the sorted list keeps
                ' one entry per item.
                m_objHistoryViewItemsDefinition.Add(FieldIndex, item_struct)
                row_index += 1
            Next

            If m_boolSettingChanged Then
                If MessageBox.Show(confirm_message, confirm_title, MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                    AbortTransmit = True
                    ' The grid is rewritten from the DB row, which still holds the last received
                    ' or loaded selections.
                    ConvertDataFromStructureToDataTable(dg_table)
                    Exit Sub
                End If
            Else
                ' With no change, transmit is cancelled without prompting.
                AbortTransmit = True
                Exit Sub
            End If

        Catch ex As Exception

        End Try

    End Sub

    Public Overrides Sub ValueValidation(col_num As Integer, row_num As Integer,
                                         ByRef dg_table As DalnoMex.datagridTable)

    End Sub

    ''' <summary>
    ''' Replaces every row of the table with a single row in which each column holds its item's
    ''' YES_NO name. It needs a definition-list entry for every column index, which
    ''' CopyData_ForReceive provides because it loops over the same column count.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
        m_dtObjTableDB.Clear()
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()
        For Index As HISTORY_VIEW_ITEMS = 0 To CType(m_strListDBTableColumnsNames.Count - 1, HISTORY_VIEW_ITEMS)
            m_objTableRecordToAdd(m_strListDBTableColumnsNames(CInt(Index))) =
                        m_objHistoryViewItemsDefinition(Index).ItemSelected.ToString()
        Next
        '   add a line to the Commands Table DataBase
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
    End Sub
    ''' <summary>
    ''' Inverse of AddReceivedRecordToDB: each column name is parsed to an item and each cell in row
    ''' 0 to a YES_NO. An item counts as selected when that value is 1, and selected items are
    ''' appended in column order.
    ''' </summary>
    Private Sub ConvertDBToDataStructure()
        m_objHistoryViewItemsDefinition.Clear()
        m_objHistoryViewSelectedItems.Clear()
        m_strHistoryViewSelectedItemsNames.Clear()
        For index As Integer = 0 To m_dtObjTableDB.Columns.Count - 1
            m_objHistoryRecord = CType(Nothing, HistoryViewItemsDefinition_Struct)
            m_objHistoryRecord.ItemType =
                [Enum].Parse(GetType(HISTORY_VIEW_ITEMS), m_dtObjTableDB.Columns(index).ColumnName)
            m_objHistoryRecord.ItemSelected = Val([Enum].Parse(GetType(YES_NO),
                                                               CStr(m_dtObjTableDB.Rows(0).Item(index))))

            m_objHistoryViewItemsDefinition.Add(CType(m_objHistoryRecord.ItemType, HISTORY_VIEW_ITEMS),
                                                CType(m_objHistoryRecord, HistoryViewItemsDefinition_Struct))
            If CInt(m_objHistoryRecord.ItemSelected) = 1 Then
                m_strHistoryViewSelectedItemsNames.Add(m_objHistoryRecord.ItemType.ToString)
                m_objHistoryViewSelectedItems.Add(CType(m_objHistoryRecord, HistoryViewItemsDefinition_Struct))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Item ranges depend on the enum declaration order; for example, HISTORY_TIME maps to TIME, so
    ''' only TimeConvertor reaches it. Any item outside the listed cases falls through to NUMBER.
    ''' </summary>
    Private Function GetItemGroup(Item As HISTORY_VIEW_ITEMS) As HISTORY_VIEW_ITEMS_GROUP
        Select Case Item
            Case HISTORY_VIEW_ITEMS.HISTORY_TIME : Return HISTORY_VIEW_ITEMS_GROUP.TIME
            Case HISTORY_VIEW_ITEMS.TARGET_TEMP To HISTORY_VIEW_ITEMS.OUTSIDE_MAX : Return HISTORY_VIEW_ITEMS_GROUP.TEMPERATURE
            Case HISTORY_VIEW_ITEMS.HUMIDITY_IN_MIN To HISTORY_VIEW_ITEMS.HUMIDITY_OUT_MAX : Return HISTORY_VIEW_ITEMS_GROUP.HUMIDITY
            Case HISTORY_VIEW_ITEMS.FEED_CON : Return HISTORY_VIEW_ITEMS_GROUP.FEED
            Case HISTORY_VIEW_ITEMS.WATER_CON : Return HISTORY_VIEW_ITEMS_GROUP.WATER
            Case HISTORY_VIEW_ITEMS.WINDSPEED_AVG To HISTORY_VIEW_ITEMS.WINDDIR_AVG : Return HISTORY_VIEW_ITEMS_GROUP.WIND_SPEED
            Case HISTORY_VIEW_ITEMS.CO2_MIN To HISTORY_VIEW_ITEMS.CO2_AVG : Return HISTORY_VIEW_ITEMS_GROUP.CO2
        End Select
        Return HISTORY_VIEW_ITEMS_GROUP.NUMBER
    End Function
End Class
