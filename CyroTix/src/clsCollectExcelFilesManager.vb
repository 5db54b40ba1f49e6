Imports System.IO
Imports System.Reflection
Imports DalnoMex.Utilities
Imports SpreadsheetLight
Imports DalnoMex
''' <summary>
''' Saves each collect result into its Excel file on a background task, keeping the file's earlier
''' sheets and replacing those named again in the new data.
''' </summary>
Public Class clsCollectExcelFilesManager
    ' NOTE: when Excel file is saved using the ClosedXml DLL it's creating exception when uploading the file to the server 
    '       there can be a reason for this but this issue is not related to this cod so skipping for now 
    '       so the file is saved using the SpreadsheetLight dll functions where adding styles are supported 
    Private Class cEXCELCollectResult
        ' This class holds a complete information including the collect results and it's assosiated data 
        ' that needs to be updated and saved 
        Public CollectTargetEXCELFile As String ' Full path   
        Public CollectedData As DataSet ' the DataSet is assosiated with cEXCELfile - the columns of the collected data 
        Public DataForSaving As DataSet ' this will contain the previios data if previios data exist in the selected house for the selected data range
        ' this table will be updated with the collect results table 
        ' this also will be used for saving the data to Excel files without using the Excel
        Public ErrorMsg As String
        Public Sub New()
            ErrorMsg = String.Empty
        End Sub
        Public Sub SetError(ByVal FuncName As String, ByVal ErrMsg As String)
            ' The first error writes a header with the function and file; every call, including
            ' the first, then adds its message on a new line.
            If ErrorMsg = "" Then
                ErrorMsg = $"[ERROR],[{Now.ToString}],[CollectExcelManager],[Function: {FuncName}],[File:{CollectTargetEXCELFile}],[{ErrMsg}] "
            End If
            ErrorMsg &= $"{vbNewLine},[{ErrMsg}]"
        End Sub
    End Class
    Private m_intTotalRows As Integer          ' total rows saved 
    Private m_listIntTasksIDs As New List(Of Integer)
    Private m_objQueue As New Queue(Of cEXCELCollectResult)
    Private m_objLock As New Object  ' for lock OOperations on DataSet 
    Public Event SavingEXCELComplete(ComplitionStatus As String)  ' if the status contains "OK" then all is OK
    Private m_ListStrErrors As New Dictionary(Of Integer, String)
    Private m_intCurrentHouseNumber As Integer
    Public Sub New(ByVal CurrentHouseNumber As Integer)
        m_intCurrentHouseNumber = CurrentHouseNumber

    End Sub
    Public ReadOnly Property IsRunning As Boolean
        Get
            ' Counts only queued results. A result leaves the queue as soon as its task starts
            ' saving, so this turns False before that file is written.
            Return m_objQueue.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' A collect of one house: the records of its history tables chosen in HouseSet (the controller
    ''' reads them into each table's TableDB) go to its Excel file. With no table chosen nothing is saved.
    ''' </summary>
    Public Sub CollectHouse(ByVal Controller As cController, ByVal HouseSet As HouseCollectSet, ByVal EXCELFileFullName As String)
        Dim dsCollect As New DataSet
        For Each objTable As Object In Controller.GetCollectHistoryTablesList()
            Dim strTableName As String = CStr(objTable.TableName)
            If HouseSet.SelectedTables.Exists(Function(t) t.SelectedForCollect AndAlso t.TableName = strTableName) Then
                If Not Controller.ReadHistoryTable(objTable) Then WriteErrorToFile("clsCollectExcelFilesManager", "CollectHouse", CByte(Controller.ControlNumber), , "Failed to read " & strTableName)
                ' A table that keeps its records in no data table (Feed, Mortality, History View) has none to
                ' save, but a day table (Mortality) gives them as it shows them.
                If objTable.TableDB Is Nothing AndAlso Not TypeOf objTable Is Ralsator.cHisTable Then Continue For
                Dim dtRecords As DataTable
                If objTable.TableDB Is Nothing Then
                    dtRecords = New DataTable
                    Dim objGrid As New datagridTable
                    objGrid.Initialize(dtRecords)
                    objTable.SetRowsAndColsNum()
                    objTable.AddRowsAndColumnsToDatatable(objGrid)
                    objTable.ConvertDataFromStructureToDataTable(objGrid)
                    ' Saved in the house's history database as the other tables are, which lists its sheet among those a collect replaces.
                    dtRecords.TableName = strTableName
                    Controller.HistoryDBManager.SaveHistoryDB(dtRecords)
                Else
                    dtRecords = CType(objTable.TableDB, DataTable).Copy
                End If
                dtRecords.TableName = strTableName
                dsCollect.Tables.Add(dtRecords)
            End If
        Next
        If dsCollect.Tables.Count > 0 Then AddCollectResultForSaving(EXCELFileFullName, dsCollect)
    End Sub

    Public Sub AddCollectResultForSaving(ByVal EXCELFileFullName As String, ByVal CollectResultData As DataSet)
        SyncLock m_objLock ' lock operations on the DataSet

            ' allways add collect result 
            Dim objTask As Task

            Dim objResult As New cEXCELCollectResult

            objResult.CollectTargetEXCELFile = EXCELFileFullName
            ' The copy keeps later changes by the caller to its DataSet out of the queued data.
            objResult.CollectedData = CollectResultData.Copy
            m_objQueue.Enqueue(objResult)


            ' we can process results and save it in a single task and skip the queue saving
            objTask = Task(Of Boolean).Factory.StartNew(
                Function()
                    Dim objLocalResult = SaveCollectToExcel()
                    If String.IsNullOrEmpty(objLocalResult.ErrorMsg) Then
                        ' Raised on the worker thread, so a Windows Forms handler must marshal to
                        ' the UI thread before it touches controls.
                        RaiseEvent SavingEXCELComplete("OK")
                    Else
                        RaiseEvent SavingEXCELComplete(objLocalResult.ErrorMsg)
                    End If
                End Function)
            m_listIntTasksIDs.Add(objTask.Id)

        End SyncLock
    End Sub
    Private Function SaveCollectToExcel() As cEXCELCollectResult

        Dim objResult As cEXCELCollectResult = Nothing
        Try


            WriteLoggerFile("HistoryCollectManager", "SaveCollectToExcel", m_intCurrentHouseNumber, 0, " Save Collect To EXCEL files", 0, True, False, "", False, True)

            SyncLock m_objLock
                objResult = m_objQueue.Dequeue()  ' get unique info 
            End SyncLock
            LoadDataFromExcel(objResult)
            If objResult.ErrorMsg = "" Then
                UpdateExcelDataset(objResult)
                SaveExcelDatasetToExcelFile(objResult)
            End If

            If objResult.ErrorMsg = "" Then     ' task ended without errors 
            End If
            Return objResult
        Catch ex As Exception
            objResult.SetError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex.ToString)

        End Try
        Return objResult
    End Function
    ''' <summary>
    ''' Every sheet of an existing file is read with row 1 as column names and all cells as strings.
    ''' A sheet whose statistics report 11 rows gives 10 data rows.
    ''' </summary>
    Private Sub LoadDataFromExcel(ByRef CollectResult As cEXCELCollectResult)
        ' if previios EXCEL file found then the previios file needs to be opened and combined with current collect result 
        CollectResult.DataForSaving = New System.Data.DataSet ' new empty dataset 
        WriteLoggerFile("HistoryCollectManager", "LoadDataFromExcel", m_intCurrentHouseNumber, 0, $"Check if previous EXCEL file exist in {CollectResult.CollectTargetEXCELFile}", 0, True, False, "", False, False)

        If IO.File.Exists(CollectResult.CollectTargetEXCELFile) Then
            ' the file already exist load its content to the DataTable    
            Dim objCurrentDocument As SLDocument
            Try
                objCurrentDocument = New SpreadsheetLight.SLDocument(CollectResult.CollectTargetEXCELFile)
                WriteLoggerFile("HistoryCollectManager", "LoadDataFromExcel", m_intCurrentHouseNumber, 0, "EXCEL file exist Load its content", 0, True, False, "", False, False)

                For Each strSheetName In objCurrentDocument.GetSheetNames
                    Dim dtCurrent As New System.Data.DataTable
                    Dim objCurrentWorksheet As SLDocument

                    dtCurrent.TableName = strSheetName
                    ' The file is opened again with the sheet name to read that sheet's cells.
                    objCurrentWorksheet = New SpreadsheetLight.SLDocument(CollectResult.CollectTargetEXCELFile, strSheetName)
                    Dim objSheetStatistics As SLWorksheetStatistics = objCurrentWorksheet.GetWorksheetStatistics   ' get the DataTable column and rows from the worksheet 


                    For iColumn = 1 To objSheetStatistics.NumberOfColumns
                        ' the first row holds the column names 
                        dtCurrent.Columns.Add(New System.Data.DataColumn(objCurrentWorksheet.GetCellValueAsString(1, iColumn)))
                    Next
                    Dim drNew As DataRow = Nothing
                    For iRows = 1 To objSheetStatistics.NumberOfRows - 1
                        drNew = dtCurrent.NewRow
                        For iColumn = 1 To objSheetStatistics.NumberOfColumns
                            ' Cells are stored by header name. A duplicate header makes the column
                            ' add throw, which stops loading at that sheet.
                            drNew.Item(objCurrentWorksheet.GetCellValueAsString(1, iColumn)) = objCurrentWorksheet.GetCellValueAsString(iRows + 1, iColumn)
                        Next
                        dtCurrent.Rows.Add(drNew)
                    Next

                    CollectResult.DataForSaving.Tables.Add(dtCurrent)   ' add the new table to the source data
                    objCurrentWorksheet.Dispose()
                Next  ' next worksheet 
                objCurrentDocument.Dispose()


            Catch ex As Exception
                WriteErrorToFile("HistoryCollectManager", "LoadDataFromExcel", m_intCurrentHouseNumber, 0, $"OPPSSSS..... something went wrong loading data: {ex.ToString}", 0, False, "", False)
                ' The sheets read before the failure stay in DataForSaving, and the update and
                ' save steps are skipped so the existing file is left as it is.
                CollectResult.ErrorMsg = $"[ERROR],[{Now.ToString}],[CollectExcelManager],[Function: {System.Reflection.MethodBase.GetCurrentMethod()}],[File:{CollectResult.CollectTargetEXCELFile}],[{ex.ToString}] "
            End Try
        End If
    End Sub
    Private Sub UpdateExcelDataset(ByRef CollectResult As cEXCELCollectResult)

        WriteLoggerFile("HistoryCollectManager", "UpdateExcelDataset", m_intCurrentHouseNumber, 0, " Update the EXCEL  with the new collect result", 0, True, False, "", False, False)

        Dim dtCollect As System.Data.DataTable  ' create datatable  of current sheet 
        ' The RDB database sits in the parent of the "EXCEL_Files" folder, so
        ' C:\H1\EXCEL_Files\a.xlsx gives C:\H1. With several *.RDB files, the last one listed is
        ' used.
        Dim strFolder = Replace(IO.Path.GetDirectoryName(CollectResult.CollectTargetEXCELFile), IO.Path.DirectorySeparatorChar & "EXCEL_Files", "")
        Dim strRDBFileName As String = Nothing
        Dim objFolderInfo As New IO.DirectoryInfo(strFolder)
        For Each objRDBFile As IO.FileInfo In objFolderInfo.GetFiles("*.RDB")
            strRDBFileName = objRDBFile.Name
        Next
        Dim objCGM As cVelvonoDB = New cVelvonoDB(strFolder, strRDBFileName)   ' open database with the table 
        Dim dtLanguages As DataTable = objCGM.GetTable("TabelsColumnsLanguages")
        Dim dtHouseGEneralInfo As DataTable = objCGM.GetTable("HouseGeneralInfo")
        ' Column 13 of the first HouseGeneralInfo row holds the comma-separated sheet names that
        ' the new data may replace.
        Dim strSheetNames = dtHouseGEneralInfo.Rows(0).ItemArray(13).Split(",")
        Dim strDateTimeAsEXCELFormatList = dtHouseGEneralInfo.Rows(0).ItemArray(12).Split(",")
        For iTableCounter = 0 To CollectResult.CollectedData.Tables.Count - 1


            Try
                dtCollect = CollectResult.CollectedData.Tables(iTableCounter).Copy
                ' remove the table from the original source
                For i As Integer = 0 To strSheetNames.Length - 1
                    If strSheetNames(i) = dtCollect.TableName Then
                        If CollectResult.DataForSaving.Tables.Contains(strSheetNames(i)) Then
                            CollectResult.DataForSaving.Tables.Remove(strSheetNames(i))
                        End If

                    End If
                Next


                ' A loaded table that has the same name but is not in that list is still present,
                ' so this Add throws and only that table is skipped.
                CollectResult.DataForSaving.Tables.Add(dtCollect)
                ' Only tables that were added are counted.
                System.Threading.Interlocked.Add(m_intTotalRows, dtCollect.Rows.Count)
            Catch ex As Exception
                WriteErrorToFile("HistoryCollectManager", "UpdateExcelDataset", m_intCurrentHouseNumber, 0, $"OPPSSSS..... something went wrong updating data: {ex.ToString}", 0, False, "", False)
                CollectResult.SetError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex.ToString)
            End Try
        Next

    End Sub
    Private Sub SaveExcelDatasetToExcelFile(ByRef CollectResult As cEXCELCollectResult)

        Try
            Dim objSL As New SLDocument
            Dim iExcelSheetIndex As Integer = 1
            ' The data is imported at row 1, column 1 of the sheet just added, with the headers in
            ' row 1.
            Dim objExcelRowIndex As Integer = 1
            WriteLoggerFile("HistoryCollectManager", "SaveExcelDatasetToExcelFile", m_intCurrentHouseNumber, 0, $"Creating the EXCEL files In {CollectResult.CollectTargetEXCELFile}", 0, True, False, "", False, False)
            For Each dtCurrent As DataTable In CollectResult.DataForSaving.Tables
                ' create a new work sheet 
                objSL.AddWorksheet(dtCurrent.TableName)
                ' remove the id_record column 
                If dtCurrent.Columns.Contains("RecordIndex") Then
                    dtCurrent.Columns.Remove("RecordIndex")
                End If
                Dim iColumnCounter = 1
                For Each itm As DataColumn In dtCurrent.Columns
                    ' if the column is DateTime type then a file style needs to be applied
                    If itm.DataType Is GetType(System.DateTime) Then
                        Dim objAppliedStyle = objSL.CreateStyle()
                        objAppliedStyle.FormatCode = "hh:mm:ss"
                        objSL.SetColumnStyle(iColumnCounter, objAppliedStyle)
                    End If
                    iColumnCounter += 1
                Next

                objSL.ImportDataTable(iExcelSheetIndex, objExcelRowIndex, dtCurrent, True)                    ' import the current tb_display
                ' A new SLDocument starts with a default "Sheet1". It can only be removed once
                ' another sheet exists, which is why this runs after AddWorksheet.
                objSL.DeleteWorksheet("Sheet1")


            Next
            ' SaveAs rewrites the whole file, so only the sheets in DataForSaving remain in it.
            objSL.SaveAs(CollectResult.CollectTargetEXCELFile)


        Catch ex As Exception
            WriteErrorToFile("HistoryCollectManager", "SaveExcelDatasetToExcelFile", m_intCurrentHouseNumber, 0, $"OPPSSSS..... something went wrong creating EXCEL files: {ex.ToString}", 0, False, "", False)
            CollectResult.SetError(System.Reflection.MethodBase.GetCurrentMethod.Name, ex.ToString)
        End Try
        ' This runs whether or not the save failed, which frees both DataSets of this result.
        DisposeObject(CollectResult.CollectedData)
        DisposeObject(CollectResult.DataForSaving)

    End Sub


End Class
