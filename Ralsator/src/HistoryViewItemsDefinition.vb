' Keeps the history setup table, which stores one YES/NO selection per history view item, in three
' matching forms. The first is a byte buffer exchanged with the controller, the second is a
' one-row DataTable whose columns are item names, and the third is a map of all items plus lists
' of the selected ones. HistoryViewTableVersion fixes the column list and the record size, and
' every loop walks item values 0 to column count - 1, so that list decides which items exist. A
' received buffer goes through CopyData_ForReceive into the map, the selected lists and the
' DataTable, while a DataTable assigned through TableDB is parsed back by
' ConvertDBToDataStructure. The grid is filled from the DataTable, UpdateStruct writes edits into
' the map and asks before sending, and CopyData_ForTransmit packs the map back into bytes.
Imports System.Collections.Generic
Imports SolnoLio


Public Class HistoryViewItemsDefinition
    Inherits cPlatinumHistoryBaseClass

    ''' <summary>
    ''' Holds every item of the current column list, keyed by enum value; CopyData_ForTransmit,
    ''' AddReceivedRecordToDB and UpdateStruct look items up here, and a missing key throws.
    ''' </summary>
    Private m_objHistoryViewItemsDefinition As SortedList(Of HISTORY_VIEW_ITEMS, HistoryViewItemsDefinition_Struct) = New SortedList(Of HISTORY_VIEW_ITEMS, HistoryViewItemsDefinition_Struct)
    ''' <summary>
    ''' Holds only the selected items, in ascending item order; the default Item property indexes
    ''' this list, not the enum.
    ''' </summary>
    Private m_objHistoryViewSelectedItems As List(Of HistoryViewItemsDefinition_Struct) = New List(Of HistoryViewItemsDefinition_Struct)
    ''' <summary>
    ''' Names of the selected items, kept parallel to m_objHistoryViewSelectedItems; the next list
    ''' holds the translated names in the same order.
    ''' </summary>
    Private m_strHistoryViewSelectedItemsNames As List(Of String) = New List(Of String)
    Private m_strHistoryViewSelectedItemsLanguageNames As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Set by UpdateStruct when at least one checkbox differs from the stored selection.
    ''' </summary>
    Private m_boolSettingChanged As Boolean = False
    ''' <summary>
    ''' Filled by InitializeTable from the related objects; it stays Nothing when none of them is a
    ''' HistoryViewIndex.
    ''' </summary>
    Private m_objHistoryViewIndex As HistoryViewIndex
    Private m_enumHistoryViewVersion As DalnoMex.TableVersion = DalnoMex.TableVersion.VERSION_1
        '------------------------------------------------------------------------

        Sub New()
            Me._ShowColumnsHeader = True
            m_strTableName = "History Setup"
            m_strListDBTableColumnsNames.Clear()
            ' This is the same starting list that HistoryViewTableVersion builds before trimming
            ' it by version.
            m_strListDBTableColumnsNames.AddRange([Enum].GetNames(GetType(HISTORY_VIEW_ITEMS)))
            m_strListDBTableColumnsNames.Remove(HISTORY_VIEW_ITEMS.BROWSER_ITEMS.ToString)
        CreateHistoryDBTable()
        ' 96 is only a starting size; HistoryViewTableVersion replaces it with the column count,
        ' one byte per item.
        struct_size = 96

        m_intRecordSize = struct_size
        Me.select_last_row = True
        m_intTableCommandID = &H2D
        m_boolUseGraph = False
    End Sub

    ''' <summary>
    ''' Rebuilds the column list for a table version: VERSION_1 drops the three ATTIC_ columns and
    ''' LEVEL, VERSION_2 drops only LEVEL, and VERSION_3 keeps all of them. For example, with N
    ''' names left after BROWSER_ITEMS, VERSION_1 gives N - 4 columns and a record of N - 4 bytes,
    ''' and CreateHistoryDBTable is called again with that list.
    ''' </summary>
    Public WriteOnly Property HistoryViewTableVersion As DalnoMex.TableVersion
        Set(value As DalnoMex.TableVersion)
            m_strListDBTableColumnsNames.Clear()
            m_strListDBTableColumnsNames.AddRange([Enum].GetNames(GetType(HISTORY_VIEW_ITEMS)))
            m_strListDBTableColumnsNames.Remove(HISTORY_VIEW_ITEMS.BROWSER_ITEMS.ToString)
            Select Case value
                Case DalnoMex.TableVersion.VERSION_1
                    m_strListDBTableColumnsNames.Remove(HISTORY_VIEW_ITEMS.ATTIC_AVG.ToString)
                    m_strListDBTableColumnsNames.Remove(HISTORY_VIEW_ITEMS.ATTIC_MAX.ToString)
                    m_strListDBTableColumnsNames.Remove(HISTORY_VIEW_ITEMS.ATTIC_MIN.ToString)
                    m_strListDBTableColumnsNames.Remove(HISTORY_VIEW_ITEMS.LEVEL.ToString)

                Case DalnoMex.TableVersion.VERSION_2
                    m_strListDBTableColumnsNames.Remove(HISTORY_VIEW_ITEMS.LEVEL.ToString)

                Case DalnoMex.TableVersion.VERSION_3

            End Select
            ' Each column carries one selection byte, so the column count is also the record size.
            struct_size = m_strListDBTableColumnsNames.Count

            m_strTableName = "History Setup"
            CreateHistoryDBTable()

            m_intRecordSize = struct_size
        End Set
    End Property

    ''' <summary>
    ''' Index is a position among the selected items only; e.g. with items 0, 3 and 5 selected,
    ''' Item(1) returns item 3.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As HistoryViewItemsDefinition_Struct
        Get
            Return m_objHistoryViewSelectedItems.Item(index)
        End Get

        Set(ByVal value As HistoryViewItemsDefinition_Struct)

        End Set
    End Property

    Public Overrides Property TableDB() As System.Data.DataTable
        Get
            Return MyBase.TableDB

        End Get
        Set(ByVal value As System.Data.DataTable)
            ' Assigning a table also rebuilds the item map and selected lists from its first row.
            MyBase.TableDB = value
            ConvertDBToDataStructure()
        End Set
    End Property

    Public ReadOnly Property SelectedItemsDefinitionList() As List(Of HistoryViewItemsDefinition_Struct)
        Get
            Return m_objHistoryViewSelectedItems
        End Get
    End Property

    ''' <summary>
    ''' forDisplay picks the translated names; both lists are filled in the same loop, so a position
    ''' means the same item in either.
    ''' </summary>
    Public ReadOnly Property SelectedItemsNamseList(Optional ByVal forDisplay As Boolean = False) As List(Of String)
        Get
            If forDisplay = True Then
                Return m_strHistoryViewSelectedItemsLanguageNames
            Else
                Return m_strHistoryViewSelectedItemsNames
            End If
        End Get
    End Property

    ''' <summary>
    ''' Applies a convertor to each selected TEMPERATURE item: the entry is copied out, changed and
    ''' put back at the same index so the list holds the changed value. The full item map is not
    ''' touched, and entries made by a later rebuild of the selected list are new records this
    ''' setter has not reached.
    ''' </summary>
    Public WriteOnly Property TempConvertor As ValueConvertor
        Set(value As ValueConvertor)
            Dim HVValue As HistoryViewItemsDefinition_Struct
            For i = 0 To m_objHistoryViewSelectedItems.Count - 1
                Select Case m_objHistoryViewSelectedItems(i).ItemTypeGroup
                    Case HISTORY_VIEW_ITEMS_GROUP.TEMPERATURE
                        HVValue = m_objHistoryViewSelectedItems(i)
                        HVValue.SetConvertor(value)
                        m_objHistoryViewSelectedItems.RemoveAt(i)
                        m_objHistoryViewSelectedItems.Insert(i, HVValue)
                End Select

            Next

        End Set
    End Property

    ''' <summary>
    ''' Does the same copy, change and replace pass as TempConvertor, for FEED items.
    ''' </summary>
    Public WriteOnly Property FeedConvertor As ValueConvertor
        Set(value As ValueConvertor)
            Dim HVValue As HistoryViewItemsDefinition_Struct
            For i = 0 To m_objHistoryViewSelectedItems.Count - 1
                Select Case m_objHistoryViewSelectedItems(i).ItemTypeGroup
                    Case HISTORY_VIEW_ITEMS_GROUP.FEED
                        HVValue = m_objHistoryViewSelectedItems(i)
                        HVValue.SetConvertor(value)
                        m_objHistoryViewSelectedItems.RemoveAt(i)
                        m_objHistoryViewSelectedItems.Insert(i, HVValue)
                End Select

            Next

        End Set
    End Property
    ''' <summary>
    ''' Does the same copy, change and replace pass as TempConvertor, for TIME items.
    ''' </summary>
    Public WriteOnly Property TimeConvertor As ValueConvertor
        Set(value As ValueConvertor)
            Dim HVValue As HistoryViewItemsDefinition_Struct
            For i = 0 To m_objHistoryViewSelectedItems.Count - 1
                Select Case m_objHistoryViewSelectedItems(i).ItemTypeGroup
                    Case HISTORY_VIEW_ITEMS_GROUP.TIME
                        HVValue = m_objHistoryViewSelectedItems(i)
                        HVValue.SetConvertor(value)
                        m_objHistoryViewSelectedItems.RemoveAt(i)
                        m_objHistoryViewSelectedItems.Insert(i, HVValue)
                End Select

            Next

        End Set
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Table_Version is applied after the base initialization, so the column list and record
        ' size follow it.
        HistoryViewTableVersion = Table_Version
        ' Matches by type name; if several related objects are a HistoryViewIndex, the last one is
        ' kept.
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects.Item(i).GetType.Name
                Case "HistoryViewIndex"
                    m_objHistoryViewIndex = _RelatedObjects.Item(i)
            End Select
        Next
    End Sub

    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean

        ' ReDim takes an upper bound, so the buffer holds struct_size + 1 bytes, and item bytes
        ' are taken from offset 1 on.
        ReDim conv_buf(struct_size)
        ' On a failed read the reading-in-process flag is cleared and False is returned.
        If m_objCommunicationMessageAssembly.ReadMessage(conv_buf, m_intControllerID, m_intTableCommandID, struct_size, 0, m_enumTableVersion, m_intRecordSize) = False Then
            DalnoMex.Utilities.WriteErrorToFile("HistoryViewSetup", "ReadData", m_intControllerID, m_intTableCommandID, "FAILED TO READ NEXT BLOCK FROM CONTROLLER")
            m_boolReadingInProcess = False
            Return False
        Else
            DalnoMex.Utilities.WriteLoggerFile("HistoryViewSetup", "ReadData", CByte(m_intControllerID), m_intTableCommandID, "PROCCESS the received block", 0, m_boolLogReadHistory, False)
            ' The received buffer is also saved to XML, but only on a machine with one specific
            ' name.
            If My.Computer.Name.ToUpper = "DEVSTATION-PC" Then DalnoMex.Utilities.SaveDBBufferToXml(conv_buf, m_intCurrentPCIndex, TableCmd, Me.TableSize, DalnoMex.DataDirection.ToDataStructure.ToString, m_strTableName, Primary)
            Return True
        End If
    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If data_direction = DalnoMex.DataDirection.ToDataStructure Then
            CopyData_ForReceive()
        Else
            CopyData_ForTransmit()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds all in-memory state from conv_buf after clearing the four collections, so an error
    ''' partway leaves only the items handled before it and is rethrown with this method's name in
    ''' front. For example, with bytes meaning NO, YES, YES, item 0 stays unselected and items 1 and
    ''' 2 join the selected lists in that order.
    ''' </summary>
    Private Sub CopyData_ForReceive()
        Dim j As Byte
        Dim offset As Integer = 1
        m_boolReadingInProcess = False
        m_objHistoryViewSelectedItems.Clear()
        m_strHistoryViewSelectedItemsNames.Clear()
        m_strHistoryViewSelectedItemsLanguageNames.Clear()
        m_objHistoryViewItemsDefinition.Clear()
        Try

            ' Item values are paired with the column list by position, so this relies on the
            ' columns matching enum values 0 upward.
            For i As HISTORY_VIEW_ITEMS = 0 To m_strListDBTableColumnsNames.Count - 1
                m_objHistoryRecord = New HistoryViewItemsDefinition_Struct()

                DalnoMex.Utilities.ElementConverterA(conv_buf, j, DalnoMex.DataDirection.ToDataStructure, offset)
                m_objHistoryRecord.ItemType = i
                m_objHistoryRecord.ItemLanguageName = Language("HistoryViewItem_" & i.ToString)
                m_objHistoryRecord.ItemName = i.ToString
                m_objHistoryRecord.ItemSelected = j
                m_objHistoryRecord.ItemTypeGroup = GetItemGroup(i)
                m_objHistoryRecord.SetDivider()
                If m_objHistoryRecord.ItemSelected = DalnoMex.YES_NO.YES Then
                    m_strHistoryViewSelectedItemsNames.Add(m_objHistoryRecord.ItemName)
                    m_strHistoryViewSelectedItemsLanguageNames.Add(m_objHistoryRecord.ItemLanguageName)
                    m_objHistoryViewSelectedItems.Add(CType(m_objHistoryRecord, HistoryViewItemsDefinition_Struct))
                End If
                ' Every item goes into the map, selected or not; Add throws on a duplicate key,
                ' which the Clear above rules out.
                m_objHistoryViewItemsDefinition.Add(i, CType(m_objHistoryRecord, HistoryViewItemsDefinition_Struct))
            Next
            ' The DataTable is refreshed last, from the completed map.
            AddReceivedRecordToDB()
        Catch ex As Exception
            Throw New Exception("Error On CopyData_ForReceive: " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Writes one YES/NO byte per column in column order from the item map, the reverse of
    ''' CopyData_ForReceive.
    ''' </summary>
    Private Sub CopyData_ForTransmit()
        Dim j As Byte
        Dim offset As Integer = 1
        For i As HISTORY_VIEW_ITEMS = 0 To m_strListDBTableColumnsNames.Count - 1
            ' A key missing from the map throws here, so a receive or a TableDB load must have
            ' filled the map first.
            j = CByte(m_objHistoryViewItemsDefinition(i).ItemSelected)
            DalnoMex.Utilities.ElementConverterA(conv_buf, j, DalnoMex.DataDirection.ToByteArray, offset)
        Next
    End Sub
    ''' <summary>
    ''' Builds a two-column grid, with a read-only item name column and a checkbox column for the
    ''' selection.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_DataToCollect")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Select")
        dg_display.TheDataGrid.Columns(0).Width = 200
        dg_display.TheDataGrid.Columns(1).Width = 60

        dg_display.ColumnAlignment(HISTORY_COLUMNS.HISTORY_COL) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(HISTORY_COLUMNS.SELECT_COL) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnPresentation(1) = New DataGridViewCheckBoxCell
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Uses a fixed 48 rows and 2 columns, whatever the version's column count.
        m_intTableTotalRows = 48
        m_intTableTotalColumns = 2


    End Sub


    ''' <summary>
    ''' Fills the grid from the DataTable, not from the item map. Row i gets the translated name of
    ''' item i and a checkbox parsed from the YES/NO name that AddReceivedRecordToDB stored in
    ''' column i of row 0.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        For i = HISTORY_VIEW_ITEMS.GROWTH_DAY To CType(m_strListDBTableColumnsNames.Count - 1, HISTORY_VIEW_ITEMS)
            dg_table((CType(i, Integer)), HISTORY_COLUMNS.HISTORY_COL) = Language("HistoryViewItem_" & i.ToString)
            dg_table(i, HISTORY_COLUMNS.SELECT_COL) = IIf(System.Enum.Parse(GetType(DalnoMex.YES_NO), m_dtObjTableDB.Rows(0)(i)) = DalnoMex.YES_NO.YES, True, False)
        Next

    End Sub


    ''' <summary>
    ''' Copies the checkbox states into the item map and decides whether to send. For example, an
    ''' item stored as NO whose cell reads "True" becomes YES, marks the setting changed and brings
    ''' up a Yes/No question. Answering No sets AbortTransmit and redraws the grid from the
    ''' DataTable, which this method leaves untouched, while the map keeps the edits. With no
    ''' change, or on any exception, AbortTransmit is set as well.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim mess As String
        Dim msg_caption As String
        Dim answer As DialogResult

        Dim old_value As DalnoMex.YES_NO
        Dim _Struct As HistoryViewItemsDefinition_Struct
        mess = Language("PP_History_Setup_Msg0") + vbCrLf + Language("PP_History_Setup_Msg1")
        msg_caption = Language("Menu_Item_57")

        Try
            m_boolSettingChanged = False
            For i = HISTORY_VIEW_ITEMS.GROWTH_DAY To CType(m_strListDBTableColumnsNames.Count - 1, HISTORY_VIEW_ITEMS)
                _Struct = m_objHistoryViewItemsDefinition.Item(i)
                old_value = _Struct.ItemSelected
                ' The cell is compared as text, so only a value whose ToString is exactly "True"
                ' counts as selected.
                If dg_table(CType(i, Integer), HISTORY_COLUMNS.SELECT_COL).ToString = "True" Then
                    _Struct.ItemSelected = DalnoMex.YES_NO.YES
                Else
                    _Struct.ItemSelected = DalnoMex.YES_NO.NO
                End If
                If old_value <> _Struct.ItemSelected And m_boolSettingChanged = False Then
                    m_boolSettingChanged = True
                End If
                ' Remove then Add replaces the stored value under this key.
                m_objHistoryViewItemsDefinition.Remove(i)
                m_objHistoryViewItemsDefinition.Add(i, _Struct)
            Next


            If m_boolSettingChanged Then
                answer = MessageBox.Show(mess, msg_caption, MessageBoxButtons.YesNo)
                If answer = System.Windows.Forms.DialogResult.No Then
                    AbortTransmit = True
                    ConvertDataFromStructureToDataTable(dg_table)
                End If
            Else
                AbortTransmit = True
            End If
        Catch ex As Exception
            AbortTransmit = True
        End Try

    End Sub

    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub

    ''' <summary>
    ''' Clears the table and writes a single row in which each column gets the enum name of its
    ''' item's selection, e.g. "YES". ConvertDataFromStructureToDataTable and
    ''' ConvertDBToDataStructure parse that name back.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
        Dim i As HISTORY_VIEW_ITEMS
        m_dtObjTableDB.Clear()
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        For i = 0 To m_strListDBTableColumnsNames.Count - 1
            m_objTableRecordToAdd(m_strListDBTableColumnsNames(i)) = m_objHistoryViewItemsDefinition(i).ItemSelected.ToString
        Next

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
    End Sub

    ''' <summary>
    ''' Rebuilds the map and selected lists from row 0 of the DataTable, taking each item from its
    ''' column name rather than its position. Only ItemType and ItemSelected are set here, and an
    ''' item whose selection converts to 1 joins the selected lists.
    ''' </summary>
    Private Sub ConvertDBToDataStructure()
        m_objHistoryViewItemsDefinition.Clear()
        m_objHistoryViewSelectedItems.Clear()
        m_strHistoryViewSelectedItemsNames.Clear()
        m_strHistoryViewSelectedItemsLanguageNames.Clear()
        For i = 0 To m_dtObjTableDB.Columns.Count - 1
            m_objHistoryRecord = New HistoryViewItemsDefinition_Struct
            m_objHistoryRecord.ItemType = System.Enum.Parse(GetType(HISTORY_VIEW_ITEMS), m_dtObjTableDB.Columns(i).ColumnName)
            m_objHistoryRecord.ItemSelected = Val(System.Enum.Parse(GetType(DalnoMex.YES_NO), m_dtObjTableDB.Rows(0)(i)))

            m_objHistoryViewItemsDefinition.Add(m_objHistoryRecord.ItemType, CType(m_objHistoryRecord, HistoryViewItemsDefinition_Struct))
            If CInt(m_objHistoryRecord.ItemSelected) = 1 Then
                m_strHistoryViewSelectedItemsNames.Add(m_objHistoryRecord.ItemType.ToString)
                m_strHistoryViewSelectedItemsLanguageNames.Add(Language("HistoryViewItem_" & m_objHistoryRecord.ItemType.ToString))
                m_objHistoryViewSelectedItems.Add(CType(m_objHistoryRecord, HistoryViewItemsDefinition_Struct))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Ranges go by enum value, so TARGET_TEMP..OUTSIDE_MAX and the humidity items must stay contiguous; anything
    ''' unlisted falls to NUMBER.
    ''' </summary>
    Private Function GetItemGroup(ByVal Item As HISTORY_VIEW_ITEMS) As HISTORY_VIEW_ITEMS_GROUP
        Select Case Item
            Case HISTORY_VIEW_ITEMS.TARGET_TEMP To HISTORY_VIEW_ITEMS.OUTSIDE_MAX
                Return HISTORY_VIEW_ITEMS_GROUP.TEMPERATURE
            Case HISTORY_VIEW_ITEMS.HUMIDITY_IN_MIN To HISTORY_VIEW_ITEMS.HUMIDITY_OUT_MAX
                Return HISTORY_VIEW_ITEMS_GROUP.HUMIDITY
            Case HISTORY_VIEW_ITEMS.FEED_CON
                Return HISTORY_VIEW_ITEMS_GROUP.FEED
            Case HISTORY_VIEW_ITEMS.GROWTH_DAY
                Return HISTORY_VIEW_ITEMS_GROUP.TIME
            Case HISTORY_VIEW_ITEMS.WATER_CON
                Return HISTORY_VIEW_ITEMS_GROUP.WATER
            Case HISTORY_VIEW_ITEMS.LEVEL
                Return HISTORY_VIEW_ITEMS_GROUP.LEVEL
            Case Else
                Return HISTORY_VIEW_ITEMS_GROUP.NUMBER
        End Select
    End Function

    Protected Overrides Sub SetLanguageColumnsNames()

    End Sub


End Class
