' Holds the history setup: for each history item from GROWTH_DAY to 53, a selection flag and a
' group byte. ReadData pulls the 108-byte block from the controller into conv_buf with command 45.
' CopyData(Read) then parses it into m_objHistoryViewItemsDefinition, fills the selected-item
' lists, and stores one DB row. For display, the grid is filled from that DB row. UpdateStruct
' turns checkbox edits back into the definitions and, once the user confirms, rewrites and saves
' the row. CopyData(Write) packs the same two-byte-per-item layout for sending.
Imports DalnoMex
Imports System.Xml.Linq
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Public Class HistoryViewItemsDefinition
  Inherits SolnoLio.cHistoryTable




  Private m_objHistoryViewItemsDefinition As New SortedList(Of HISTORY_VIEW_ITEMS, HistoryViewItemsDefinition_Struct)
  Private m_objHistoryViewSelectedItems As New List(Of HistoryViewItemsDefinition_Struct)
  Private m_strHistoryViewSelectedItemsNames As New List(Of String)
  Private m_strHistoryViewSelectedItemsLanguageNames As New List(Of String)
  Private m_boolSettingChanged As Boolean = False
  Private m_objLanguge As LanguageCollection

  Public Sub New()
    MyBase.New()
    Me._ShowColumnsHeader = True
    ' Two Byte fields per item over 54 items gives 108, matching the 54 grid rows in
    ' SetRowsAndColsNum.
    struct_size = 108 ' length of defintion string
    m_strTableName = "History Setup"

    ' Column names come from the enum names, minus BROWSER_ITEMS. They must be in place before
    ' CreateHistoryDBTable builds the table from them.
    m_strListDBTableColumnsNames.Clear()
    m_strListDBTableColumnsNames.AddRange([Enum].GetNames(GetType(HISTORY_VIEW_ITEMS)))
    m_strListDBTableColumnsNames.Remove(HISTORY_VIEW_ITEMS.BROWSER_ITEMS.ToString)
    CreateHistoryDBTable()

    select_last_row = True
    m_intRecordSize = struct_size
    m_intTableCommandID = 45
    '   initalize with defaults
    m_boolUseGraph = False
  End Sub

  ''' <summary>
  ''' The index counts selected items in receive order, not HISTORY_VIEW_ITEMS values.
  ''' </summary>
  Default Public Overloads Property Item(ByVal index As Integer) As HistoryViewItemsDefinition_Struct
    Get
      Return m_objHistoryViewSelectedItems(index)
    End Get
    Set(ByVal value As HistoryViewItemsDefinition_Struct)

    End Set
  End Property


  Public Overrides Property TableDB() As DataTable
    Get
      Return MyBase.TableDB()
    End Get
    Set(ByVal value As DataTable)
      ' After assignment, the definitions are rebuilt from the new table, so later transmits
      ' follow the assigned data.
      MyBase.TableDB() = value
      Me.ConvertDBToDataStructure()
    End Set
  End Property
#Region "Language Selections"
  Public ReadOnly Property SelectedItemsDefinitionList() As List(Of HistoryViewItemsDefinition_Struct)
    Get
      Return m_objHistoryViewSelectedItems
    End Get
  End Property

  ''' <summary>
  ''' Both lists are filled together in CopyData_ForReceive, so index n in either one names the same
  ''' selected item as SelectedItemsDefinitionList(n).
  ''' </summary>
  Public ReadOnly Property SelectedItemsNamseList(Optional ByVal forDisplay As Boolean = False) As List(Of String)
    Get
      If forDisplay Then
        Return m_strHistoryViewSelectedItemsLanguageNames
      Else
        Return m_strHistoryViewSelectedItemsNames
      End If

    End Get
  End Property
#End Region
  Public WriteOnly Property TempConvertor() As modConsts.ValueConvertor
    Set(ByVal value As modConsts.ValueConvertor)
      ' Only selected TEMPERATURE items change. Each one is copied out, given the convertor, and
      ' written back at the same index with RemoveAt then Insert, so the list keeps its count and
      ' order during the loop.
      For i As Integer = 0 To m_objHistoryViewSelectedItems.Count - 1
        Dim objHistoryItem As HistoryViewItemsDefinition_Struct = m_objHistoryViewSelectedItems(i)
        Select Case objHistoryItem.ItemTypeGroup
          Case HISTORY_VIEW_ITEMS_GROUP.TEMPERATURE
            Dim tmpHistoryItemDef As HistoryViewItemsDefinition_Struct = m_objHistoryViewSelectedItems(i)
            tmpHistoryItemDef.SetConvertor(value)
            m_objHistoryViewSelectedItems.RemoveAt(i)
            m_objHistoryViewSelectedItems.Insert(i, tmpHistoryItemDef)

        End Select
      Next
    End Set
  End Property

  Public WriteOnly Property FeedConvertor() As modConsts.ValueConvertor
    Set(ByVal value As modConsts.ValueConvertor)
      ' Same write-back pattern as TempConvertor, applied to selected FEED items.
      For i As Integer = 0 To m_objHistoryViewSelectedItems.Count - 1
        Dim objHistoryItem As HistoryViewItemsDefinition_Struct = m_objHistoryViewSelectedItems(i)
        Select Case objHistoryItem.ItemTypeGroup
          Case HISTORY_VIEW_ITEMS_GROUP.FEED
            Dim tmpHistoryItemDef As HistoryViewItemsDefinition_Struct = m_objHistoryViewSelectedItems(i)
            tmpHistoryItemDef.SetConvertor(value)
            m_objHistoryViewSelectedItems.RemoveAt(i)
            m_objHistoryViewSelectedItems.Insert(i, tmpHistoryItemDef)
        End Select
      Next
    End Set
  End Property

  Public WriteOnly Property TimeConvertor() As modConsts.ValueConvertor
    Set(ByVal value As modConsts.ValueConvertor)
      ' Same write-back pattern, applied to selected TIME items.
      For i As Integer = 0 To m_objHistoryViewSelectedItems.Count - 1
        Dim objHistoryItem As HistoryViewItemsDefinition_Struct = m_objHistoryViewSelectedItems(i)
        Select Case objHistoryItem.ItemTypeGroup
          Case HISTORY_VIEW_ITEMS_GROUP.TIME
            Dim tmpHistoryItemDef As HistoryViewItemsDefinition_Struct = m_objHistoryViewSelectedItems(i)
            tmpHistoryItemDef.SetConvertor(value)
            m_objHistoryViewSelectedItems.RemoveAt(i)
            m_objHistoryViewSelectedItems.Insert(i, tmpHistoryItemDef)
        End Select
      Next

    End Set
  End Property


#Region "I/O"
  Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
    MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    ' The stored collection's langIndex is forced to English after the base initialization.
    m_objLanguge = Language
    m_objLanguge.langIndex = Lang.English
  End Sub
  ''' <summary>
  ''' The whole block is requested from offset 0 whatever arguments are passed. Primary is used only
  ''' when the buffer is dumped to XML on one named machine.
  ''' </summary>
  Public Overrides Function ReadData(ByVal Primary As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean

    '1 - allocate new buff
    ReDim conv_buf(struct_size) ' +1
    '2 - send request
    If m_objCommunicationMessageAssembly.ReadMessage(conv_buf, m_intControllerID, m_intTableCommandID, struct_size, 0, m_enumTableVersion, m_intRecordSize) = False Then
      ' On a failed read the in-progress flag is cleared and False is returned, leaving conv_buf
      ' freshly allocated but unfilled.
      Utilities.WriteErrorToFile("HistoryViewSetup", "ReadData", m_intControllerID, m_intTableCommandID, "FAILED TO READ NEXT BLOCK FROM CONTROLLER")
      m_boolReadingInProcess = False
      Return False
    End If
    Utilities.WriteLoggerFile("HistoryViewSetup", "ReadData", m_intControllerID, m_intTableCommandID, "PROCCESS the received block", 0, m_boolLogReadHistory)
    If My.Computer.Name.ToUpper = "DEVSTATION01" Then SaveDBBufferToXml(conv_buf, m_intCurrentPCIndex, TableCmd, TableSize, DataDirection.read.ToString, m_strTableName, Primary)
    Return True
  End Function

  Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
    ' Only Read parses the buffer; any other direction packs it for sending.
    If data_direction = DalnoMex.DataDirection.Read Then
      Me.CopyData_ForReceive()
    Else
      Me.CopyData_ForTransmit()
    End If
  End Sub

  Private Sub CopyData_ForTransmit()
    ' The same layout as CopyData_ForReceive: per item its selection byte, then its group byte.
    Dim offset As Integer = 1
    ' ReDim with struct_size gives elements 0 to 108. Since offset starts at 1, the 108 data bytes
    ' fit.
    ReDim conv_buf(struct_size)
    For objHistoryItem As HISTORY_VIEW_ITEMS = HISTORY_VIEW_ITEMS.GROWTH_DAY To 53
      ' Every item from GROWTH_DAY to 53 must be present in the definitions, or the SortedList
      ' indexer throws.
      Dim YesNoSellection As Byte = m_objHistoryViewItemsDefinition(objHistoryItem).ItemSelected
      Dim ItemTypeGroup As Byte = m_objHistoryViewItemsDefinition(objHistoryItem).ItemTypeGroup
      Utilities.ElementConverterA(conv_buf, YesNoSellection, DataDirection.Write, offset)
      Utilities.ElementConverterA(conv_buf, ItemTypeGroup, DataDirection.Write, offset)
    Next
  End Sub

  Private Sub CopyData_ForReceive()
    Dim offset As Integer = 1
    m_boolReadingInProcess = False
    ' All four collections are cleared first. Otherwise a second receive would duplicate list
    ' entries, and SortedList.Add would throw on keys already present.
    m_objHistoryViewSelectedItems.Clear()
    m_strHistoryViewSelectedItemsNames.Clear()
    m_strHistoryViewSelectedItemsLanguageNames.Clear()
    m_objHistoryViewItemsDefinition.Clear()
    Try
      Dim YesNoSellection As Byte
      Dim ItemTypeGroup As Byte
      For objHistoryItem As HISTORY_VIEW_ITEMS = HISTORY_VIEW_ITEMS.GROWTH_DAY To 53
        m_objHistoryRecord = New HistoryViewItemsDefinition_Struct


        ' Each item takes its selection then its group. With one byte per field, the third item
        ' counted from GROWTH_DAY reads its selection at 5 and its group at 6.
        Utilities.ElementConverterA(conv_buf, YesNoSellection, DataDirection.Read, offset)
        Utilities.ElementConverterA(conv_buf, ItemTypeGroup, DataDirection.Read, offset)
        m_objHistoryRecord.ItemType = objHistoryItem
        m_objHistoryRecord.ItemLanguageName = Language("HistoryViewItem_" & objHistoryItem.ToString)
        m_objHistoryRecord.ItemName = objHistoryItem.ToString
        m_objHistoryRecord.ItemSelected = YesNoSellection
        m_objHistoryRecord.ItemTypeGroup = ItemTypeGroup
        m_objHistoryRecord.SetDivider()
        ' Only YES items go into the three selected-item lists, always together, so their indices
        ' stay aligned.
        If m_objHistoryRecord.ItemSelected = YES_NO.YES Then
          m_strHistoryViewSelectedItemsNames.Add(m_objHistoryRecord.ItemName)
          m_strHistoryViewSelectedItemsLanguageNames.Add(m_objHistoryRecord.ItemLanguageName)
          m_objHistoryViewSelectedItems.Add(m_objHistoryRecord)
        End If
        ' Every item, selected or not, is kept here keyed by its enum value, which is what
        ' transmit and UpdateStruct look up.
        m_objHistoryViewItemsDefinition.Add(objHistoryItem, m_objHistoryRecord)
      Next
      ' The DB row is written only after all items are parsed.
      AddReceivedRecordToDB()
      Exit Sub
    Catch EX As Exception
      ' If an exception occurs, the collections are left holding the items parsed so far.
      Throw New Exception("Error On CopyData_ForReceive: " & EX.Message)
    End Try
  End Sub
#End Region
#Region "Display"
  Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
    ' Column 0 shows the translated item name and is read-only. Column 1 is a checkbox for the
    ' selection.
    dg_display.TheDataGrid.Columns(0).HeaderText = language("PP_DataToCollect")
    dg_display.TheDataGrid.Columns(1).HeaderText = language("PP_Select")
    dg_display.TheDataGrid.Columns(0).Width = 200
    dg_display.TheDataGrid.Columns(1).Width = 60
    dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
    dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
    dg_display.TheDataGrid.Columns(0).ReadOnly = True
    dg_display.ColumnPresentation(1) = New DataGridViewCheckBoxCell()
    Return True
  End Function


  Protected Overrides Sub SetLanguageColumns()
    ' Both lists are cleared first, so the single Add under m_strTableName does not meet an
    ' existing entry when this runs again.
    m_strListLanguageColumnsNames.Clear()
    m_strKeyListLanguageColumnsNames.Clear()
    For i As Integer = 0 To m_strListDBTableColumnsNames.Count - 1
      m_strListLanguageColumnsNames.Add(Language("HistoryViewItem_" & m_strListDBTableColumnsNames.Item(i)))
    Next
    m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
  End Sub
  Public Overrides Sub SetRowsAndColsNum()
    m_intTableTotalRows = 54
    m_intTableTotalColumns = 2
  End Sub
  Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
    For i As HISTORY_VIEW_ITEMS = HISTORY_VIEW_ITEMS.GROWTH_DAY To 53
      dg_table(i, 0, -1) = language("HistoryViewItem_" & i.ToString)
      ' Values come from DB row 0, not the definitions. A stored value that parses to YES shows as
      ' a checked box, so the table must already hold that row.
      dg_table(i, 1, -1) = IIf([Enum].Parse(GetType(YES_NO), m_dtObjTableDB.Rows(0).Item(i)) = YES_NO.YES, True, False)
    Next
  End Sub
  Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    Dim msg As String = language("PP_History_Setup_Msg0") + ControlChars.NewLine + language("PP_History_Setup_Msg1")
    Dim caption As String = language("Menu_Item_57")
    Dim response As DialogResult
    m_boolSettingChanged = False
    Try
      Dim objHistoryItem As HISTORY_VIEW_ITEMS = HISTORY_VIEW_ITEMS.GROWTH_DAY
      ' Each entry is removed and re-added because SortedList.Add throws on an existing key. Once
      ' any selection differs from its old value, m_boolSettingChanged stays True.
      While objHistoryItem <= 53
        Dim tmpHistoryViewDefinition As HistoryViewItemsDefinition_Struct = m_objHistoryViewItemsDefinition(objHistoryItem)
        Dim tmpYesNo As YES_NO = tmpHistoryViewDefinition.ItemSelected
        m_objHistoryViewItemsDefinition.Remove(objHistoryItem)
        ' The checkbox value is compared by its text, so only a cell whose ToString is "True"
        ' counts as selected.
        If dg_table(objHistoryItem, 1, -1).ToString = "True" Then
          tmpHistoryViewDefinition.ItemSelected = YES_NO.YES
        Else
          tmpHistoryViewDefinition.ItemSelected = YES_NO.NO
        End If
        If Not tmpYesNo = tmpHistoryViewDefinition.ItemSelected And m_boolSettingChanged = False Then
          m_boolSettingChanged = True
        End If
        m_objHistoryViewItemsDefinition.Add(objHistoryItem, tmpHistoryViewDefinition)
        objHistoryItem += 1
      End While


      If m_boolSettingChanged Then
        response = MessageBox.Show(msg, caption, MessageBoxButtons.YesNo)
        ' On No, the grid is refilled from the DB row, which still holds the previous selections
        ' because UpdateDBChanges has not run.
        If response = DialogResult.No Then
          AbortTransmit = True
          Me.ConvertDataFromStructureToDataTable(dg_table)
        Else
          UpdateDBChanges()
          SaveHistoryTableDatabase()
        End If
      Else
        ' With no change, or after any exception, AbortTransmit is set so nothing is sent.
        AbortTransmit = True
      End If

    Catch ex As Exception
      AbortTransmit = True
    End Try

  End Sub
  Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As datagridTable)

  End Sub
#End Region
#Region "DB MGMT"
  Private Sub UpdateDBChanges()
    Dim dtObjTableRecordToAdd As DataRow = Nothing
    Dim tmpHistoryViewDefinition As HistoryViewItemsDefinition_Struct
    ' The new row is created before row 0 is removed, so the table ends with one row holding the
    ' edited selections. Row 0 must already exist.
    dtObjTableRecordToAdd = m_dtObjTableDB.NewRow
    m_dtObjTableDB.Rows.RemoveAt(0)
    For objHistoryItem As HISTORY_VIEW_ITEMS = HISTORY_VIEW_ITEMS.GROWTH_DAY To 53
      tmpHistoryViewDefinition = m_objHistoryViewItemsDefinition(objHistoryItem)
      dtObjTableRecordToAdd(objHistoryItem.ToString) = tmpHistoryViewDefinition.ItemSelected.ToString

    Next
    m_dtObjTableDB.Rows.Add(dtObjTableRecordToAdd)
  End Sub

  Protected Overrides Sub AddReceivedRecordToDB()

    m_dtObjTableDB.Clear()
    m_objTableRecordToAdd = m_dtObjTableDB.NewRow
    For i As HISTORY_VIEW_ITEMS = 0 To m_strListDBTableColumnsNames.Count - 1
      ' The i-th column name is paired with the definition stored under enum value i.
      m_objTableRecordToAdd(m_strListDBTableColumnsNames(i)) = m_objHistoryViewItemsDefinition(i).ItemSelected.ToString
    Next
    m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
  End Sub
  ''' <summary>
  ''' Records built here carry only the item type, from the column name, and the selection, from row
  ''' 0. Group, names and divider keep their defaults, and the selected-item lists are not touched.
  ''' </summary>
  Private Sub ConvertDBToDataStructure()
    m_objHistoryViewItemsDefinition.Clear()
    For i As Integer = 0 To m_dtObjTableDB.Columns.Count - 1
      m_objHistoryRecord = New HistoryViewItemsDefinition_Struct
      m_objHistoryRecord.ItemType = [Enum].Parse(GetType(HISTORY_VIEW_ITEMS), m_dtObjTableDB.Columns(i).ColumnName)
      m_objHistoryRecord.ItemSelected = Val([Enum].Parse(GetType(YES_NO), CStr(m_dtObjTableDB.Rows(0).Item(i))))
      m_objHistoryViewItemsDefinition.Add(m_objHistoryRecord.ItemType, m_objHistoryRecord)
    Next
  End Sub

#End Region

End Class
