' Turns the controller's history records into a table for display and charting. CopyData reads
' each record from the receive buffer as a 4-byte record index followed by one 2-byte raw value
' per selected item, wraps them in a HistoryViewRecordData and queues it; AddReceivedRecordToDB
' later dequeues one record per call and adds it as a row. The selected-items definition found by
' InitializeTable sets the layout: LoadRelatedTableData builds the column list (RecordIndex
' first), the record size and the language headers from it, so it must run before records are
' copied. Before display the RecordIndex column is dropped, and the grid gets translated, centred,
' read-only columns.
Imports System.Windows.Forms

Imports ZalviNo
Imports SolnoLio
Imports DalnoMex

Public Class HistoryView
    Inherits cHistoryTable


#Region "Table Properties"
    '========================================================================================================
    Public Delegate Function XAxisDaysSelector(ByVal current_row_lower_index As Integer) As Boolean

    ''' <summary>
    ''' Holds one decoded record: its controller index and one item per selected history item, in
    ''' selection order.
    ''' </summary>
    Private Structure HistoryViewRecordData

        Public RecordIndex As UInt32
        Public ListItemsData As List(Of HistoryViewItemsDefinition_Struct)

        ''' <summary>
        ''' A structure cannot declare a parameterless constructor, so the unused argument gives a
        ''' constructor that creates the empty item list; a default instance leaves ListItemsData as
        ''' Nothing.
        ''' </summary>
        Public Sub New(dummy As Integer)
            ListItemsData = New List(Of HistoryViewItemsDefinition_Struct)
        End Sub

        ''' <summary>
        ''' Replaces the list reference, so the passed list itself is stored, not a copy.
        ''' </summary>
        Public Sub SetItemsList(ByVal ListOfItems As List(Of HistoryViewItemsDefinition_Struct))
            ListItemsData = ListOfItems
        End Sub

    End Structure

    '=========================================================================================================
#End Region

#Region "ctor and Init variabkes"
    '=========================================================================================================
    Public Sub New()
        MyBase.new()
        _ShowColumnsHeader = True
        m_objHistoryRecord = 2
        Me.select_last_row = True

        Me.m_intTableCommandID = TableCommandID.HISTORY_VIEW
        Me.m_strTableName = "History View"

    End Sub
    '=========================================================================================================
#End Region

    ''' <summary>
    ''' Selected-items definition taken from the related objects in InitializeTable; CopyData,
    ''' AddReceivedRecordToDB and LoadRelatedTableData use it without a Nothing check, so it must be
    ''' set before they run.
    ''' </summary>
    Private m_objHistoryViewItemsDefinition As HistoryViewItemsDefinition

#Region "Commom To All tables"
    '=========================================================================================================
    Public Overrides ReadOnly Property SaveRelatedTableToDB() As Boolean
        Get
            Return True
        End Get
    End Property

    '=========================================================================================================
    Public Overrides ReadOnly Property RelatedTableDBTableNames() As List(Of String)
        Get
            ' Names the single related table, History Setup, that is saved along with this one.
            Return New List(Of String)(New String() {"History Setup"})
        End Get
    End Property

    '=========================================================================================================
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Dim I As Integer

        ' Matches on the runtime type's short name; if several related objects match, the last one
        ' wins, and if none does the definition stays Nothing.
        For I = 0 To Me._RelatedObjects.Count - 1
            Select Case Me._RelatedObjects(I).GetType.Name
                Case "HistoryViewItemsDefinition"
                    m_objHistoryViewItemsDefinition = CType(Me._RelatedObjects(I), HistoryViewItemsDefinition)
            End Select

        Next

    End Sub

    '=========================================================================================================
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        '=========================================================================================================
        Dim NofItems As UShort
        ' Kept between calls so the error below can report the last non-zero index seen, even one
        ' from an earlier block.
        Static LastValidIndex As ULong = 0

        Dim objItem As HistoryViewItemsDefinition_Struct

        Const mBYTE_INDEX As Integer = 0
        ' Starts at 0 and is passed to every ElementConverterA call for the whole block rather
        ' than reset per record, so records are read back to back from conv_buf.
        Dim mintByteIndex As Integer = mBYTE_INDEX


        ' The converters are reassigned on every call, before any item value is decoded.
        m_objHistoryViewItemsDefinition.TempConvertor = AddressOf TempToView
        m_objHistoryViewItemsDefinition.FeedConvertor = AddressOf WeightToView
        m_objHistoryViewItemsDefinition.TimeConvertor = AddressOf Utilities.FromDosTimeFormatToTime

        For I As Integer = 0 To Me.m_intNofRecordsInBlock - 1
            Try

                Me.m_objHistoryRecord = New HistoryViewRecordData(0)

                Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.RecordIndex, data_direction, mintByteIndex)
                ' Example: indexes 17, 18, 0 in one block set LastValidIndex to 17, then 18, and
                ' the third record throws with Last Valid Index=18.
                If LastValidIndex <> Me.m_objHistoryRecord.RecordIndex And Me.m_objHistoryRecord.RecordIndex <> 0 Then
                    LastValidIndex = Me.m_objHistoryRecord.RecordIndex
                End If

                ' Index 0 aborts the rest of the block; records already enqueued from this block
                ' stay queued.
                If Me.m_objHistoryRecord.RecordIndex = 0 Then
                    Throw New Exception("HistoryView -CopyData - record index=0,Last Valid Index=" & LastValidIndex.ToString)
                End If

                ' One 2-byte raw value per selected item, in selection order; NofItems holds that
                ' raw value, not a count.
                For j As Integer = 0 To m_objHistoryViewItemsDefinition.SelectedItemsDefinitionList.Count - 1
                    Utilities.ElementConverterA(Me.conv_buf, NofItems, data_direction, mintByteIndex)
                    ' The item is a structure, so this takes a copy; setting Value below runs its
                    ' conversion on that copy and leaves the definition's own item unchanged.
                    objItem = m_objHistoryViewItemsDefinition(j)
                    objItem.Value = NofItems
                    Me.m_objHistoryRecord.ListItemsData.Add(objItem)

                Next

                ' After the loop this holds the index of the last record in the block.
                Me.m_intCurrentPCIndex = Me.m_objHistoryRecord.RecordIndex
                Utilities.WriteLoggerFile("HistoryView", "CopyDate", Me.m_intControllerID, 0, "m_intCurrentPCIndex = " & Me.m_intCurrentPCIndex.ToString, 0, True, False, "", False, False)
                Me.m_objRecordsQueue.Enqueue(Me.m_objHistoryRecord)
            Catch ex As Exception
                ' Rewraps using the full text of the original exception, stack trace included, as
                ' the new message.
                Throw New Exception(ex.ToString)
            End Try

        Next

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalRows = Me.m_dtObjTableDB.Rows.Count
        ' Counts one column fewer than the table holds, which matches the item columns while
        ' RecordIndex is still present.
        Me.m_intTableTotalColumns = Me.m_dtObjTableDB.Columns.Count - 1

    End Sub


    '=========================================================================================================
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        '=========================================================================================================

        For j As Integer = 0 To Me.m_strListLanguageColumnsNames.Count - 1
            ' Headers come from the language names, so the grid needs at least as many columns as
            ' there are names.
            dg_display.ColumnAlignment(j) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(j).HeaderText = Me.m_strListLanguageColumnsNames(j)
        Next

        ' The first two columns stay in view when scrolling sideways, with a thicker divider after
        ' the second, so the grid must have at least two columns.
        dg_display.TheDataGrid.Columns(0).Frozen = True
        dg_display.TheDataGrid.Columns(1).Frozen = True
        dg_display.TheDataGrid.Columns(1).DividerWidth = 3



        dg_display.TheDataGrid.ReadOnly = True

        Return True
    End Function

    '=========================================================================================================
    Protected Overrides Sub SetLanguageColumns()
        '=========================================================================================================

        Me.m_strListLanguageColumnsNames.Clear()
        Me.m_strKeyListLanguageColumnsNames.Clear()
        ' The lists are cleared first, so a missing definition leaves them empty rather than
        ' stale.
        If Me.m_objHistoryViewItemsDefinition Is Nothing Then Exit Sub

        For I As Integer = 0 To Me.m_strListDBTableColumnsNames.Count - 2
            Me.m_strListLanguageColumnsNames.Add(Me.m_objHistoryViewItemsDefinition.SelectedItemsNamseList(True)(I))
        Next

        Me.m_strKeyListLanguageColumnsNames.Add(Me.m_strTableName, Me.m_strListLanguageColumnsNames)

    End Sub
    '=========================================================================================================
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        '=========================================================================================================
        Me.m_dtObjTableDB.Columns.Remove("RecordIndex")  'The Record index is currently necessary only for the purpose of insuring that the iteration has started from the same point in time of the last displayed iteration 

        ' The Remove above acts on the stored table itself and throws if RecordIndex is already
        ' gone; the grid then receives a copy without that column.
        dg_table.Copy(Me.m_dtObjTableDB.Copy)

    End Sub


    ''=========================================================================================================
    Protected Overrides Sub AddReceivedRecordToDB()
        '=========================================================================================================
        Dim listColNames As String()
        Dim x As Integer

        Try
            Utilities.WriteLoggerFile("HistoryView", "AddReceivedRecordToDB", Me.m_intControllerID, 4, "m_objRecordsQueue.Count = " & Me.m_objRecordsQueue.Count.ToString)
            ' Takes exactly one queued record per call; an empty queue makes Dequeue throw, and
            ' that is rewrapped below.
            Me.m_objQueueRecord = Me.m_objRecordsQueue.Dequeue
            Utilities.WriteLoggerFile("HistoryView", "AddReceivedRecordToDB", Me.m_intControllerID, 4, "Save record number = " & Me.m_objQueueRecord.RecordIndex.ToString)

            ' Untranslated names of the selected items, used as the DB column names.
            listColNames = Me.m_objHistoryViewItemsDefinition.SelectedItemsNamseList(False).ToArray

            Me.m_objTableRecordToAdd = Me.m_dtObjTableDB.NewRow

            '
            '=========>>> mAdd the Record index to the table only for programimng purposes between the PC and the controller
            '
            If Not Me.m_dtObjTableDB.Columns.Contains(listColNames(0)) Then
                ' Renames only when the first selected name is not a column; column 0 is
                ' RecordIndex, so column x takes name x - 1. Example: columns RecordIndex, A, B
                ' with names Water, Feed become RecordIndex, Water, Feed.
                For x = 1 To m_dtObjTableDB.Columns.Count - 1
                    Me.m_dtObjTableDB.Columns(x).ColumnName = listColNames(x - 1)
                Next
            End If

            Me.m_objTableRecordToAdd("RecordIndex") = Me.m_objQueueRecord.RecordIndex
            ' Val turns the stored index back into a number, recording which controller indexes
            ' were added.
            Me.m_intListAddedIndexes.Add(Val(Me.m_objTableRecordToAdd("RecordIndex")))

            For I As Integer = 0 To listColNames.Length - 1
                Try
                    ' Items map to columns by position; a failure here is ignored and leaves that
                    ' cell unset, so one bad item doesn't drop the whole row.
                    Me.m_objTableRecordToAdd(listColNames(I)) = Me.m_objQueueRecord.ListItemsData(I).Value
                Catch ex As Exception

                End Try
            Next


            Me.m_dtObjTableDB.Rows.Add(Me.m_objTableRecordToAdd)

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try


    End Sub

    Public Overrides Sub LoadRelatedTableData()

        ' Builds the column names with RecordIndex first; SetLanguageColumns below relies on this
        ' list and skips that one entry.
        Me.m_strListDBTableColumnsNames.Clear()
        Me.m_strListDBTableColumnsNames.Add("RecordIndex")
        Me.m_strListDBTableColumnsNames.AddRange(Me.m_objHistoryViewItemsDefinition.SelectedItemsNamseList(False))
        Me.CreateHistoryDBTable()
        Me.m_dtObjTableDB.TableName = Me.m_strTableName
        ' Example: 5 selected items give 5 * 2 + 4 = 14 bytes per record, matching what CopyData
        ' reads.
        struct_size = Me.m_objHistoryViewItemsDefinition.SelectedItemsDefinitionList.Count * 2 + 4 '2 bytes for each compact integer value of each selected items +   RecordIndex 4 bytes dozon't take part of these items. 
        Me.m_intRecordSize = struct_size
        SetLanguageColumns()

    End Sub
#End Region


#Region "Optional overriden functions - if pased template is from  Multi CDT type table"


    ''' <summary>
    ''' Passes only when the saved History Setup row and the last collected row each have as many
    ''' YES cells as there are selected items, and fails when there is no last collected table.
    ''' Example: 4 selected items need exactly 4 YES cells in row 0 of both.
    ''' </summary>
    Public Overrides Function VerifyRelatedTableData(ByVal HistorySetupSavedData As Object, Optional ByVal HistorySetupLastColectData As DataTable = Nothing) As Boolean
        Dim CountYes As Integer = 0
        ' HistorySetupSavedData is late-bound, so it must expose Columns and Rows at run time;
        ' both tables need a row 0, and ToUpper makes the compare ignore case.
        For I As Integer = 0 To CInt(HistorySetupSavedData.Columns.Count - 1)
            If HistorySetupSavedData.Rows(0)(I).ToString.ToUpper = "YES" Then CountYes += 1
        Next
        If CountYes = Me.m_objHistoryViewItemsDefinition.SelectedItemsNamseList(False).Count Then
            If HistorySetupLastColectData Is Nothing Then
                Return False
            End If
            CountYes = 0
            For I As Integer = 0 To HistorySetupLastColectData.Columns.Count - 1
                If HistorySetupLastColectData.Rows(0)(I).ToString.ToUpper = "YES" Then CountYes += 1
            Next
            If CountYes = Me.m_objHistoryViewItemsDefinition.SelectedItemsNamseList(False).Count Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean


        Dim strArray As String() = {"Water", "Feed", "Level"}
        Dim dt_for_chart As New DataTable

        Dim print_triangle As Boolean = False

        ' The chart works on a copy, so it cannot change the grid's own table.
        dt_for_chart = dg_table.GetDataTable.Copy

        m_objChart = New Chart(dt_for_chart, form_title, file_path, Me.TableCaption, 16, 0)
        m_objChart.Language = Me.LangCollection
        m_objChart.ColsForAxisX = ChartColsForAxisX.LINEAR
        m_objChart.AxisYInterval = 0
        m_objChart.AllowUpdateChart = False
        m_objChart.InitializeChart()
        ' Puts the Water, Feed and Level names on the secondary Y axis type.
        m_objChart.SetYAxisType(Dundas.Charting.WinControl.AxisType.Secondary, strArray)



        m_objChart.ShowChart()

        Return True
    End Function

#End Region


End Class
