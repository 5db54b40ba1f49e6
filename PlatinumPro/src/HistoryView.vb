' Turns blocks of controller history records into rows of a history table for display.
' LoadRelatedTableData sizes each record from the selected items and builds a table of a
' "RecordIndex" column plus one column per item. CopyData reads each record in a block into a
' HistoryViewRecordData and queues it, and AddReceivedRecordToDB later takes one queued record at
' a time and adds it as a row. InitializeTable must supply a HistoryViewItemsDefinition before the
' other methods run, since most of them use it without a null check.
Imports DalnoMex
Imports SolnoLio
Imports Controller_406_Tables

Public Class HistoryView
    Inherits cPlatinumProHistoryTable

#Region "parameters"
    Private m_objHistoryViewItemsDefinition As HistoryViewItemsDefinition
    Private m_objPressureConvertFunction As ValueConvertor
#End Region

    Public Delegate Function IndexValidator(ByVal index As Integer) As Boolean

    ''' <summary>
    ''' One parsed record: its index and one item value per selected item, kept in selection order
    ''' so AddReceivedRecordToDB can match them to column names by position.
    ''' </summary>
    Private Structure HistoryViewRecordData
        Public RecordIndex As UInt32
        Public ListItemsData As List(Of HistoryViewItemsDefinition_Struct)
        ''' <summary>
        ''' the following function is used to avoid warning in compilation while creating structure
        ''' </summary>
        ''' <param name="dummy"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal dummy As Integer)
            ListItemsData = New List(Of HistoryViewItemsDefinition_Struct)
        End Sub
        ''' <summary>
        ''' set the list to accept only history view items struct
        ''' </summary>
        ''' <param name="ListOfItems"></param>
        ''' <remarks></remarks>
        Public Sub SetItemsList(ByVal ListOfItems As List(Of HistoryViewItemsDefinition_Struct))
            ListItemsData = ListOfItems
        End Sub
    End Structure

    Public Sub New()
        _ShowColumnsHeader = True
        m_objHistoryRecord = 2
        select_last_row = True
        m_intTableCommandID = 151
        m_strTableName = "History View"
    End Sub

    Public Overrides ReadOnly Property SaveRelatedTableToDB As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property RelatedTableDBTableNames As List(Of String)
        Get
            Return New List(Of String) From {"History Setup"}
        End Get
    End Property
    Public Property PressureConvertFunction As ValueConvertor
        Get
            Return m_objPressureConvertFunction
        End Get
        Set(value As ValueConvertor)
            m_objPressureConvertFunction = value
        End Set
    End Property
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Keeps the related object whose runtime type name matches; if several match, the last one
        ' wins.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "HistoryViewItemsDefinition"
                    m_objHistoryViewItemsDefinition = _RelatedObjects(i)
            End Select
        Next
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim j As Integer
        Dim dw_val As UInt16
        Dim item_struct As HistoryViewItemsDefinition_Struct

        With m_objHistoryViewItemsDefinition
            ' The converters are attached again on every call, so a PressureConvertFunction
            ' assigned after initialization still reaches the definition before any values are
            ' read.
            .TempConvertor = Function(v) TempToView(v)
            .FeedConvertor = Function(v) WeightToView(v)
            .TimeConvertor = Function(v) FromDosTimeFormatToTime(v)
            .WODConvertor = m_objPressureConvertFunction
        End With
        ' Static keeps the last nonzero index between calls, so the error below can report where
        ' the good data stopped, even across blocks.
        Static previous_recordIndex As UInt64 = 0
        j = 0
        For index = 0 To m_intNofRecordsInBlock - 1
            Try
                m_objHistoryRecord = New HistoryViewRecordData(0)
                ' The same offset variable j, starting at 0 for the block, is passed to every
                ' read: first the 4-byte index, then one 16-bit value per selected item.
                ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, j)
                If previous_recordIndex <> m_objHistoryRecord.RecordIndex And m_objHistoryRecord.RecordIndex <> 0 Then
                    previous_recordIndex = m_objHistoryRecord.RecordIndex
                End If
                ' An index of 0 is treated as an invalid record; the Catch below disposes the
                ' partial record and rethrows, which ends the rest of the block.
                If m_objHistoryRecord.RecordIndex = 0 Then
                    Throw New Exception("HistoryView -CopyData - record index=0,Last Valid Index=" & previous_recordIndex.ToString)
                End If

                For i As Integer = 0 To m_objHistoryViewItemsDefinition.SelectedItemsDefinitionList.Count - 1
                    ElementConverterA(conv_buf, dw_val, data_direction, j)
                    item_struct = m_objHistoryViewItemsDefinition(i)
                    item_struct.Value = UnSign_to_Unsign_Int(dw_val)
                    m_objHistoryRecord.ListItemsData.Add(item_struct)
                Next
                ' After the loop this holds the index of the last record in the block.
                m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
                WriteLoggerFile("HistoryView", "CopyDate", m_intControllerID, 0, "m_intCurrentPCIndex = " & m_intCurrentPCIndex.ToString, 0, True)
                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
                DisposeObject(m_objHistoryRecord)
            Catch ex As Exception
                DisposeObject(m_objHistoryRecord)
                Throw New Exception(ex.ToString)
            End Try
        Next
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
        ' Minus one because the "RecordIndex" column is never shown.
        m_intTableTotalColumns = m_dtObjTableDB.Columns.Count - 1
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        For j As Integer = 0 To m_strListLanguageColumnsNames.Count - 1
            dg_display.ColumnAlignment(j) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(j).HeaderText = m_strListLanguageColumnsNames(j)
        Next
        ' The loop needs as many grid columns as language names, and these lines need at least two
        ' columns; the first two stay in view when scrolling, with a thicker divider after the
        ' second.
        dg_display.TheDataGrid.Columns(0).Frozen = True
        dg_display.TheDataGrid.Columns(1).Frozen = True

        dg_display.TheDataGrid.Columns(1).DividerWidth = 3
        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function

    Protected Overrides Sub SetLanguageColumns()
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()
        If m_objHistoryViewItemsDefinition Is Nothing Then Exit Sub

        ' Stops one short of the table's column count because "RecordIndex" has no display name.
        ' If no definition is set, both lists stay empty.
        For i As Integer = 0 To m_strListDBTableColumnsNames.Count - 2
            m_strListLanguageColumnsNames.Add(m_objHistoryViewItemsDefinition.SelectedItemsNamseList(True)(i))
        Next
        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim temp_dt As DataTable

        ' Removes the index from a copy only, so the stored table keeps "RecordIndex" for later
        ' rows.
        temp_dt = m_dtObjTableDB.Copy
        temp_dt.Columns.Remove("RecordIndex")
        dg_table.Copy(temp_dt.Copy)
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        Dim i As Integer
        Dim col_names() As String

        Try
            WriteLoggerFile("HistoryView", "AddReceivedRecordToDB", m_intControllerID, 0, "m_objRecordsQueue.Count = " & m_objRecordsQueue.Count.ToString, 0, True)
            m_objQueueRecord = m_objRecordsQueue.Dequeue
            WriteLoggerFile("HistoryView", "AddReceivedRecordToDB", m_intControllerID, 0, "Save record number = " & m_objQueueRecord.RecordIndex.ToString, 0, True)
            col_names = m_objHistoryViewItemsDefinition.SelectedItemsNamseList(False).ToArray
            m_objTableRecordToAdd = m_dtObjTableDB.NewRow
            ' If the first selected name is not a column, the columns after "RecordIndex" are
            ' renamed in order to the current selected names. This keeps the existing data but
            ' gives it the new labels.
            If m_dtObjTableDB.Columns.Contains(col_names(0)) = False Then
                For i = 1 To m_dtObjTableDB.Columns.Count - 1
                    m_dtObjTableDB.Columns(i).ColumnName = col_names(i - 1)
                Next
            End If

            m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
            m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
            ' A value that cannot be assigned is skipped silently. For example, a record with 3
            ' values against 4 names leaves the 4th cell at its default.
            For i = 0 To col_names.Length - 1
                Try
                    m_objTableRecordToAdd(col_names(i)) = m_objQueueRecord.ListItemsData(i).Value
                Catch ex As Exception

                End Try
            Next
            m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
            DisposeObject(m_objQueueRecord)
            DisposeObject(m_objTableRecordToAdd)

        Catch ex As Exception
            DisposeObject(m_objQueueRecord)
            DisposeObject(m_objTableRecordToAdd)
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    Public Overrides Sub LoadRelatedTableData()
        m_strListDBTableColumnsNames.Clear()
        m_strListDBTableColumnsNames.Add("RecordIndex") '  its the record index
        m_strListDBTableColumnsNames.AddRange(m_objHistoryViewItemsDefinition.SelectedItemsNamseList(False))

        CreateHistoryDBTable()
        m_dtObjTableDB.TableName = m_strTableName
        ' 4 bytes for the UInt32 index plus 2 bytes for each UInt16 item. With 5 selected items
        ' that is 5*2+4 = 14 bytes per record.
        struct_size = m_objHistoryViewItemsDefinition.SelectedItemsDefinitionList.Count * 2 + 4
        m_intRecordSize = struct_size
        SetLanguageColumns()
    End Sub

    Public Overrides Function VerifyRelatedTableData(ByVal HistorySetupSavedData As Object, Optional ByVal HistorySetupLastColectData As DataTable = Nothing) As Boolean
        Dim y As Boolean
        Dim item_checked_count As Integer = 0
        ' Counts only "YES" cells in row 0, case-insensitive; it checks how many items are
        ' selected, not which ones.
        For j = 0 To HistorySetupSavedData.Columns.Count - 1
            If HistorySetupSavedData.Rows(0)(j).ToString.ToUpper = "YES" Then item_checked_count += 1
        Next
        ' True only if both the saved setup and the last collected setup have as many "YES" cells
        ' as there are selected items. With 3 selected items and 3 "YES" cells in each, the result
        ' is True; if the last collected data is Nothing, it is False.
        If item_checked_count = m_objHistoryViewItemsDefinition.SelectedItemsNamseList(False).Count Then
            If HistorySetupLastColectData Is Nothing Then
                y = False
            Else
                item_checked_count = 0
                For j = 0 To HistorySetupLastColectData.Columns.Count - 1
                    If HistorySetupLastColectData.Rows(0)(j).ToString.ToUpper = "YES" Then item_checked_count += 1
                Next
                If item_checked_count = m_objHistoryViewItemsDefinition.SelectedItemsNamseList(False).Count Then y = True Else y = False
            End If
        Else
            y = False
        End If
        Return y
    End Function

End Class
