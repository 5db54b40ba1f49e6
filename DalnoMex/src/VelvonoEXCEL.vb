Option Compare Text

Imports System.IO
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

''' <summary>
''' Writes data sets to workbooks with the Open XML SDK and reads workbooks back into data sets, one
''' table per sheet.
''' </summary>
Public Class VelvonoExcel


    ''' <summary>
    ''' Shared, so every export in the process raises the event to the same handlers.
    ''' </summary>
    Public Shared Event SaveRow()


    ''' <summary>
    ''' Creates an EXCEL workbook from a dataset
    ''' </summary>
    ''' <param name="fileName">The workbook file path</param>
    ''' <param name="InputDataset">The source data set</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CreateWorkbookFromDataSet(fileName As String, InputDataset As DataSet) As Boolean
        Dim spreadsheet As DocumentFormat.OpenXml.Packaging.SpreadsheetDocument
        Dim worksheet As Spreadsheet.Worksheet
        Dim sDBName As String
        ' The workbook folder is expected to lie below the folder that holds the .RDB database;
        ' removing that segment gives the database folder.
        Dim lcDirectory As String = Replace(Path.GetDirectoryName(fileName), Path.DirectorySeparatorChar & "EXCEL_Files", "")
        Dim DirLocal As New DirectoryInfo(lcDirectory)
        Dim FiLocal As FileInfo() = DirLocal.GetFiles("*.RDB")
        Dim sFi As FileInfo
        ' If several .RDB files exist, the last one enumerated is used.
        For Each sFi In FiLocal
            sDBName = sFi.Name
        Next
        Dim VelvonoDB As New cVelvonoDB(lcDirectory, sDBName)
        Dim dtColLanguage As DataTable = VelvonoDB.GetTable("TabelsColumnsLanguages")
        Dim TabelsHeader As Object
        ' The sheet names come from field 12 of the first HouseGeneralInfo row, comma-separated
        ' and matched to the data set tables by position.
        TabelsHeader = VelvonoDB.GetTable("HouseGeneralInfo").Rows(0).ItemArray(12).Split(",")

        Dim SameDataTable As DataTable

        If CreateWorkbook(fileName, spreadsheet) Then
            Try
                ' This places a fixed entry at shared-string index 0 before any header or data
                ' text is added.
                AddSharedString(spreadsheet, "Shared string", True)
            Catch ex As Exception
                Utilities.WriteErrorToFile("VelvonoEXCEL", "CreateWorkbookFromDataSet", 0, 0, "Failed on AddSharedString:" & vbNewLine & ex.ToString(), 0, False, "", False)
                Return False
            End Try
            Try
            For iTableIndex As Integer = 0 To InputDataset.Tables.Count - 1
                ' The table is copied so that removing RecordIndex leaves the caller's data set
                ' unchanged.
                SameDataTable = InputDataset.Tables(iTableIndex).Copy
                'Remove manual DB index property, if exists
                If SameDataTable.Columns.Contains("RecordIndex") Then
                    SameDataTable.Columns.Remove("RecordIndex")
                End If
                Dim TableHeader As Object
                ' Row iTableIndex of TabelsColumnsLanguages holds this table's column headers,
                ' comma-separated, in column order after RecordIndex is removed.
                TableHeader = dtColLanguage.Rows(iTableIndex).ItemArray(1).ToString.Split(",")
                ' Empty tables produce no sheet.
                If (SameDataTable.Rows.Count > 0) Then
                    If AddWorksheet(spreadsheet, TabelsHeader(iTableIndex)) Then
                        worksheet = CType(spreadsheet.WorkbookPart.GetPartById(spreadsheet.WorkbookPart.Workbook.Sheets.Elements(Of Sheet)().Last().Id.Value), WorksheetPart).Worksheet
                        If Not worksheet Is Nothing Then
                            For iColumnIndex As Integer = 0 To SameDataTable.Columns.Count - 1
                                Try
                                    ' Row 1 holds the headers; a failed cell is logged and the
                                    ' rest of the sheet is still written.
                                    SetStringCellValue(spreadSheet:=spreadsheet, worksheet:=worksheet, columnIndex:=iColumnIndex + 1, rowIndex:=1, stringValue:=TableHeader(iColumnIndex), useSharedString:=True)
                                Catch ex As Exception
                                    Utilities.WriteErrorToFile("VelvonoEXCEL", "CreateWorkbookFromDataSet", 0, 0, "Failed on SetStringCellValue (Set the column header):" & vbNewLine & ex.ToString(), 0, False, "", False)
                                End Try
                            Next
                            For iRowIndex As Integer = 0 To SameDataTable.Rows.Count - 1
                                For iColumnIndex As Integer = 0 To SameDataTable.Columns.Count - 1
                                    Try
                                        ' Data starts at row 2, below the header row.
                                        SetStringCellValue(spreadsheet, worksheet, columnIndex:=iColumnIndex + 1, rowIndex:=iRowIndex + 2, stringValue:=SameDataTable.Rows(iRowIndex).Item(iColumnIndex), useSharedString:=True)
                                    Catch ex As Exception
                                        Utilities.WriteErrorToFile("VelvonoEXCEL", "CreateWorkbookFromDataSet", 0, 0, "Failed on SetStringCellValue (Set the cell value):" & vbNewLine & ex.ToString(), 0, False, "", False)
                                    End Try
                                Next
                                ' Raised once per data row after all its cells have been tried,
                                ' including rows where some cells failed.
                                RaiseEvent SaveRow()
                            Next iRowIndex
                            worksheet.Save()
                        End If
                    End If
                End If
            Next
            ' Close writes the package to disk; the result is True even when single cells were
            ' logged as failures.
            spreadsheet.Close()
            Return True
            Finally
                spreadsheet.Dispose()
            End Try
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Creates an empty Workbook
    ''' </summary>
    ''' <param name="fileName">The name (and path) of the new workbook</param>
    ''' <param name="spreadsheet">The DocumentFormat.OpenXml.Packaging.SpreadSheetDocument returned.
    ''' Should remain "nothing" if failed.</param>
    ''' <returns>Success status</returns>
    ''' <remarks></remarks>
    Public Shared Function CreateWorkbook(ByVal fileName As String, ByRef spreadsheet As DocumentFormat.OpenXml.Packaging.SpreadsheetDocument) As Boolean

        Try
            ' Create a spreadsheet document by supplying the filepath.
            Try
                ' Autosave is off, so every part below has to be saved explicitly before the
                ' package is closed.
                spreadsheet = Packaging.SpreadsheetDocument.Create(fileName, SpreadsheetDocumentType.Workbook, False)
            Catch ex As Exception
                Utilities.WriteErrorToFile("VelvonoEXCEL", "CreateWorkbook", 0, 0, "DocumentFormat.OpenXml.Packaging.SpreadsheetDocument.Create Failed to create spreadSheet:" & vbNewLine & ex.ToString(), 0, False, "", False)
                Return False
            End Try

            ' Add a WorkbookPart to the document.
            Try
                spreadsheet.AddWorkbookPart()
                spreadsheet.WorkbookPart.Workbook = New Spreadsheet.Workbook()
                spreadsheet.WorkbookPart.Workbook.Save()
            Catch ex As Exception
                Utilities.WriteErrorToFile("VelvonoEXCEL", "CreateWorkbook", 0, 0, "Failed to create Workbook:" & vbNewLine & ex.ToString(), 0, False, "", False)
                Return False
            End Try

            Try
                ' The shared string table is created here because IndexOfSharedString and
                ' AddSharedString use SharedStringTablePart without checking that it exists.
                Dim sharedStringPart As SharedStringTablePart = spreadsheet.WorkbookPart.AddNewPart(Of SharedStringTablePart)()
                sharedStringPart.SharedStringTable = New SharedStringTable()
                sharedStringPart.SharedStringTable.Save()
            Catch ex As Exception
                Utilities.WriteErrorToFile("VelvonoEXCEL", "CreateWorkbook", 0, 0, "Failed to create Shared string table:" & vbNewLine & ex.ToString(), 0, False, "", False)
                Return False
            End Try

            ' Add Sheets to the Workbook.
            Try
                ' AddWorksheet looks up this Sheets element with GetFirstChild and appends to it,
                ' so it must exist before any worksheet is added.
                spreadsheet.WorkbookPart.Workbook.Sheets = New Sheets()
                spreadsheet.WorkbookPart.Workbook.Save()
            Catch ex As Exception
                Utilities.WriteErrorToFile("VelvonoEXCEL", "CreateWorkbook", 0, 0, "Failed to create  Sheets collection:" & vbNewLine & ex.ToString(), 0, False, "", False)
                Return False
            End Try

            Try
                ' Add a WorkbookStylesPart to the document. 
                Dim stylePart As WorkbookStylesPart = spreadsheet.WorkbookPart.AddNewPart(Of WorkbookStylesPart)()
                stylePart.Stylesheet = New Spreadsheet.Stylesheet()
                stylePart.Stylesheet.Save()
            Catch ex As Exception
                Utilities.WriteErrorToFile("VelvonoEXCEL", "CreateWorkbook", 0, 0, "Failed to create  Sheets Style:" & vbNewLine & ex.ToString(), 0, False, "", False)
                Return False
            End Try

        Catch ex As Exception
            Utilities.WriteErrorToFile("VelvonoEXCEL", "CreateWorkbook", 0, 0, "General failure:" & vbNewLine & ex.ToString(), 0, False, "", False)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Creates an empty new worksheet
    ''' </summary>
    ''' <param name="spreadsheet">An opened SpreadSheetDocument returned from a prior CreateWorkbook call.</param>
    ''' <param name="name">The name of the new Worksheet to be added to the spreadsheet</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddWorksheet(spreadsheet As SpreadsheetDocument, name As String) As Boolean
        Dim sheets As Spreadsheet.Sheets
        Try
            ' Get a reference to the sheets collection of the Workbook
            sheets = spreadsheet.WorkbookPart.Workbook.GetFirstChild(Of Spreadsheet.Sheets)()
        Catch ex As Exception
            Utilities.WriteErrorToFile("VelvonoEXCEL", "AddWorksheet", 0, 0, "Failed getting sheet:" & vbNewLine & ex.ToString(), 0, False, "", False)
            Return False
        End Try
        Dim worksheetPart As Packaging.WorksheetPart
        Try
            ' Add a WorksheetPart to the WorkbookPart.
            worksheetPart = spreadsheet.WorkbookPart.AddNewPart(Of WorksheetPart)()
            worksheetPart.Worksheet = New Worksheet(New SheetData())
            worksheetPart.Worksheet.Save()
        Catch ex As Exception
            Utilities.WriteErrorToFile("VelvonoEXCEL", "AddWorksheet", 0, 0, "Failed to create Worksheet:" & vbNewLine & ex.ToString(), 0, False, "", False)
            Return False
        End Try
        Try
            ' Create a new sheet and append it to the sheets collection
            Dim sheet As New Spreadsheet.Sheet() With {
                    .Id = spreadsheet.WorkbookPart.GetIdOfPart(worksheetPart),
                    .SheetId = CType(sheets.Count(), UInteger) + 1UI, ' create unique id
                    .Name = name
                }
            sheets.Append(sheet)

            ' Save the workbook.
            spreadsheet.WorkbookPart.Workbook.Save()
        Catch ex As Exception
            Utilities.WriteErrorToFile("VelvonoEXCEL", "AddWorksheet", 0, 0, "Failed to create sheet:" & vbNewLine & ex.ToString(), 0, False, "", False)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Sets a cell to contain a string value, and optionally use the "shared string pool" 
    ''' for the data represeneted. Using the "shared string pool" is more frugal in file size
    ''' </summary>
    ''' <param name="spreadSheet">The spreadsheet to insert the value to</param>
    ''' <param name="worksheet">The worksheet to insert the value into</param>
    ''' <param name="columnIndex">The cell column index (starting from 1)</param>
    ''' <param name="rowIndex">The cell row index (starting from 1)</param>
    ''' <param name="stringValue">The string value to set the cell to</param>
    ''' <param name="useSharedString">if True, the string will be stored in the shared string table</param>
    ''' <param name="save">If False, the worksheet will not be saved (to remain in memory). This is for performance purposes, and should be left
    ''' as "True" except in special circumstances (i.e. multiple changes). Used in parent call loops only.</param>
    ''' <returns>Success or failure</returns>
    ''' <remarks></remarks>
    Public Shared Function SetStringCellValue(spreadsheet As SpreadsheetDocument, worksheet As Worksheet, columnIndex As UInteger, rowIndex As UInteger,
                                           stringValue As String, useSharedString As Boolean, Optional save As Boolean = True) As Boolean
        Dim Value As String = stringValue
        Dim CellValue As DocumentFormat.OpenXml.Spreadsheet.CellValues
        If useSharedString Then
            ' Both lookups scan the whole table, so each cell costs time in proportion to the
            ' number of distinct strings already stored.
            If IndexOfSharedString(spreadsheet, stringValue) = -1 Then
                AddSharedString(spreadsheet, stringValue)
            End If
            ' The cell holds the string's position as text; for example, the fourth table entry is
            ' written as "3".
            Value = IndexOfSharedString(spreadsheet, stringValue).ToString
            CellValue = CellValues.SharedString
        Else
            CellValue = CellValues.String
        End If
        Return SetCellValue(spreadsheet, worksheet, columnIndex, rowIndex, CellValue, Value, Nothing, save)
    End Function

    ''' <summary>
    ''' find the index of an existing string in the shared string table, can be used to replace a string item
    ''' </summary>
    ''' <param name="spreadsheet">The spreadsheet to perform the extraction from.</param>
    ''' <param name="stringItem">The string item to find.</param>
    ''' <returns>the index of the shared string item if found, or -1 if the item does not exist.</returns>
    ''' <remarks></remarks>
    Public Shared Function IndexOfSharedString(spreadsheet As SpreadsheetDocument, stringItem As String) As Integer
        Dim shareStringPart As SharedStringTable = spreadsheet.WorkbookPart.SharedStringTablePart.SharedStringTable
        Dim found As Boolean = False
        Dim cc As Integer = 0
        ' An ordinal comparison is used, so strings that differ only in case keep separate
        ' shared entries.
        For Each item As SharedStringItem In shareStringPart.Elements(Of SharedStringItem)()
            If String.Equals(item.InnerText, stringItem, StringComparison.Ordinal) Then
                found = True
                Exit For
            End If
            cc = cc + 1
        Next
        ' cc counts only SharedStringItem children, which is the zero-based index a cell stores to
        ' reference the string.
        If found Then Return cc Else Return -1
    End Function

    ''' <summary>
    ''' Adds several shared strings at once. Lso saves the spreadsheet only once, when done.
    ''' </summary>
    ''' <param name="spreadsheet">The workbook document to write the data to</param>
    ''' <param name="stringList">List of strings to write to the workbook.</param>
    ''' <returns>Operation success or failure</returns>
    ''' <remarks></remarks>
    Public Shared Function AddSharedStrings(spreadsheet As SpreadsheetDocument, stringList As List(Of String)) As Boolean
        For Each s As String In stringList
            AddSharedString(spreadsheet, s, False)
        Next
        spreadsheet.WorkbookPart.SharedStringTablePart.SharedStringTable.Save()
        Return True
    End Function

    ''' <summary>
    ''' Adds text to the shared string table, which can then be used by other cells.
    ''' </summary>
    ''' <param name="spreadsheet">The spreadsheet given to write to</param>
    ''' <param name="stringItem">Teh string to write to the table</param>
    ''' <param name="save">If we currenly save file on per-call basis, or save manually in a loop that will call many times</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddSharedString(spreadsheet As SpreadsheetDocument, stringItem As String, Optional save As Boolean = True) As Boolean
        Dim shareStringPart As SharedStringTable = spreadsheet.WorkbookPart.SharedStringTablePart.SharedStringTable
        ' The same ordinal match as IndexOfSharedString, so this never adds a second
        ' identical entry.
        If shareStringPart.Where(Function(item) String.Equals(item.InnerText, stringItem, StringComparison.Ordinal)).Select(Function(item) item).Count = 0 Then
            shareStringPart.AppendChild(New SharedStringItem(New Spreadsheet.Text(stringItem)))
            ' Passing save = False lets a caller add many strings and save the table once, as
            ' AddSharedStrings does.
            If save Then shareStringPart.Save()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Workhorse for setting a cell value. This function handles all the underlying problems of setting the cell references and values in all places.
    ''' It is pretty well annoted in order to show how cells, rows and columns are built and saved compliant to the schema, and can also be used in your code
    ''' to analyze and understand the underlying format.
    ''' </summary>
    ''' <param name="spreadsheet">The spreadsheet to insert the value to</param>
    ''' <param name="worksheet">The worksheet to insert the value into</param>
    ''' <param name="columnIndex">The cell column index (starting from 1)</param>
    ''' <param name="rowIndex">The cell row index (starting from 1)</param>
    ''' <param name="valueType">The type of the value as enummerated in the Spreadsheet.CellValues enumeration</param>
    ''' <param name="value">The calue as string</param>
    ''' <param name="styleIndex">The index of the style as set by the Styles catalog in the worksheet</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function SetCellValue(spreadsheet As SpreadsheetDocument, worksheet As Worksheet, columnIndex As UInteger, rowIndex As UInteger, valueType As CellValues, value As String, styleIndex As UInteger?, Optional save As Boolean = True) As Boolean
        Dim SheetData As DocumentFormat.OpenXml.Spreadsheet.SheetData = worksheet.GetFirstChild(Of SheetData)()
        Dim rowTarget As Row
        Dim currentRow As Row = Nothing
        Dim refTarget As Cell
        Dim currentCell As Cell = Nothing
        Dim i As Integer

        ' If the cell you need already exists, we work with the existing cell
        ' which automatically preserves all existing formatting.
        ' If the cell does not exist, we add it and Excel applies the default formatting to it.
        ' If your code already ensures that the cell exists and has the right format,
        ' all this code is not needed.

        ' First the Cell and Rowe must be identified. If they aren't found, they need to be created and put in the right place in the document in order
        ' Ro remain compliant with the schema definitions.
        '
        Dim cellReference As String = ColumnNameFromIndex(columnIndex) & rowIndex

        ' TargetRow: In this section, we check if the row exists in the Sheet's Rows collection. If the row does not exist, we create it. The row is named by its index.
        Dim rowmatches As IEnumerable(Of Row) = SheetData.Elements(Of Row)().Where(Function(item) item.RowIndex.Value = rowIndex).Select(Function(item) item)

        ' If the row exists (and if there is only 1), then we are done
        If rowmatches.Count() <> 0 Then
            rowTarget = rowmatches.First()
        Else
            ' if the row is not found, create a new row
            rowTarget = New Row() With {.RowIndex = rowIndex}

            ' Scan the rows currently in the Rows collection, starting from RowIndex - 1 (the row prior to the location of the new Row).
            ' Look for the first non-empty row until rowIndex = 1.
            ' If the preceding row is found (i.e. if its not empty), insert the new row after it into the Sheet's Rows collection.
            ' Note that the next line is using Link to XML pattern to locate the row

            Dim rowmatches2 As IEnumerable(Of Row) = SheetData.Elements(Of Row)().Where(Function(item) item.RowIndex.Value = i).Select(Function(item) item)
            For i = CInt(rowIndex - 1) To 1 Step -1
                currentRow = rowmatches2.FirstOrDefault()
                If currentRow IsNot Nothing Then
                    Exit For
                End If
            Next
            ' With no earlier row, currentRow is Nothing and the Open XML SDK inserts the new row
            ' at the start of SheetData, so rows stay in ascending RowIndex order.
            SheetData.InsertAfter(rowTarget, currentRow)
        End If

        ' targetRef: This section is similar to creating the targetRow, only operating on the Cell level instead of the Row level. 

        Dim refmatches As IEnumerable(Of Cell) = rowTarget.Elements(Of Cell).Where(Function(item) item.CellReference.Value = cellReference).Select(Function(item) item)

        ' Does the cell exist in the row? If so, use it. 
        If refmatches.Count > 0 Then
            refTarget = refmatches.First()
        Else
            ' Look for the previous cell, and if found insert the current reference after it. Otherwise insert it after the columnIndex-th-column in the row.
            ' If necessary, the row needs to be created after the current row.

            Dim cellmatches As IEnumerable(Of Cell) = rowTarget.Elements(Of Cell)().Where(Function(item) item.CellReference.Value = ColumnNameFromIndex(CUInt(i)) & rowIndex)
            For i = CInt(columnIndex - 1) To 1 Step -1
                currentCell = cellmatches.FirstOrDefault()

                If currentCell IsNot Nothing Then
                    Exit For
                End If
            Next

            Dim newCell As New Cell With {.CellReference = cellReference}
            refTarget = newCell

            ' If the cell you need already exists, we work with the existing cell
            ' which automatically preserves all existing formatting.
            ' If the cell does not exist, we add it and Excel applies the default formatting to it.
            ' If your code already ensures that the cell exists and has the right format,
            ' all this code is not needed.
            rowTarget.InsertAfter(refTarget, currentCell)
        End If

        '**************************************************************************************************
        ' TargetColumns: When setting the width, the column has to be created inside the Columns collection,
        ' which varies from most other cases in that the value is a reference to a child collection
        Dim columnChild As Column = Nothing

        ' We need to add a child colums collection in the case of the very first time
        Dim columns As Columns = worksheet.Elements(Of Columns)().FirstOrDefault()
        If columns Is Nothing Then ' Here we add it in the first right place if it isn't found
            ' Columns goes in at position 0 so it precedes SheetData, as the worksheet schema
            ' requires.
            columns = worksheet.InsertAt(Of Columns)(New Columns(), 0)
        End If

        ' One Column element per index, with Min = Max, is kept in ascending order by the same
        ' walk back to the nearest lower index.
        If columns.Elements(Of Column)().Where(Function(item) item.Min.Value = columnIndex).Select(Function(item) item).Count = 0 Then ' Column child is not found, we add it right after current column
            Dim columnmatches As IEnumerable(Of Column) = columns.Elements(Of Column)().Where(Function(item) item.Min.Value = i).Select(Function(item) item)

            For i = CInt(columnIndex - 1) To 1 Step -1
                columnChild = columnmatches.FirstOrDefault()

                If columnChild IsNot Nothing Then
                    Exit For
                End If
            Next
            ' Every new column gets the same fixed custom width of 9.
            columns.InsertAfter(New Column With {.Min = columnIndex, .Max = columnIndex, .CustomWidth = True, .Width = 9.0}, CType(columnChild, Column))
        End If

        ' ****************************************************7***************************************************************************
        ' The columns can be immediatly set, also when they already exist. 
        '*****************************************************************************************************************************

        refTarget.CellValue = New CellValue(value) ' Set the value in the target Cell
        If styleIndex.HasValue Then refTarget.StyleIndex = styleIndex.Value
        ' For dates no DataType is written, so the stored text is read as a plain number.
        If valueType <> CellValues.Date Then refTarget.DataType = New EnumValue(Of CellValues)(valueType) ' Set the type unless it is a date
        ' CreateWorkbookFromDataSet relies on the default, so the worksheet is saved after every
        ' cell.
        If save Then worksheet.Save()
        Return True
    End Function

    ''' <summary>
    ''' Given Index of a specific column (setring from 1!), return the column name as string
    ''' </summary>
    ''' <param name="columnIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ColumnNameFromIndex(columnIndex As UInteger) As String
        Dim remainder As UInteger
        Dim columnName As String = ""

        While columnIndex > 0
            ' Worked example for 28: (28 - 1) Mod 26 = 1 gives "B"; (28 - 1) / 26 rounds to 1,
            ' then (1 - 1) Mod 26 = 0 gives "A", so the result is "AB". Likewise 26 gives "Z", 52
            ' gives "AZ", and 0 gives "".
            remainder = (columnIndex - 1) Mod 26
            columnName = Convert.ToChar(65 + remainder).ToString() & columnName
            ' The quotient is always a whole number plus 1/26, so CUInt rounds it down to the
            ' next, higher-order digit.
            columnIndex = CUInt((columnIndex - remainder) / 26)
        End While

        Return columnName
    End Function

    ''' <summary>
    ''' For the lack of a better way, this retrieves the entire Excel file into a dataset, which exactly matches the workbook structure
    ''' </summary>
    ''' <param name="ExcelFileName">The Excel file path</param>
    ''' <param name="dsExcelContent">The dataset read from Excel. If difined with instance but empty, it is filled. If undefined, is is assigned a new instance</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetExcelAsDataSet(ExcelFileName As String, ByRef dsExcelContent As DataSet) As Boolean
        Dim ExcelColums As Integer = 10
        Dim sExcelColArray() As String = {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"}
        If dsExcelContent Is Nothing Then
            dsExcelContent = New DataSet()
        End If

        Using document = DocumentFormat.OpenXml.Packaging.SpreadsheetDocument.Open(ExcelFileName, False)

            Dim wbPart As WorkbookPart = document.WorkbookPart

            Dim theSheet As DocumentFormat.OpenXml.Packaging.WorksheetPart
            Dim SuretyWS2List As DataTable
            Dim theValue As String
            Dim stringTable As SharedStringTablePart = wbPart.SharedStringTablePart
            Dim iSheetIndex As Integer = 0
            For iSheetIndex = 0 To wbPart.WorksheetParts.Count - 1
                theSheet = wbPart.WorksheetParts.ElementAtOrDefault(iSheetIndex)

                Dim theSheetName As String = wbPart.Workbook.Descendants(Of Sheet)().ElementAt(iSheetIndex).Name
                ' The worksheet part is looked up through the sheet's relationship id, so tables
                ' follow the sheet order listed in the workbook.
                Dim relId As String = wbPart.Workbook.Descendants(Of Sheet)().Where(Function(s) s.Name = theSheetName).SingleOrDefault().Id
                theSheet = wbPart.GetPartById(relId)

                If theSheet IsNot Nothing Then

                    Dim iRowIndex As UInteger
                    SuretyWS2List = New DataTable()
                    SuretyWS2List.TableName = theSheetName
                    Dim r As Row = theSheet.Worksheet.Descendants(Of Row)().LastOrDefault()
                    Dim f As Row = theSheet.Worksheet.Descendants(Of Row)().FirstOrDefault()
                    Dim iXoffset As Integer = 0
                    Dim iYoffset As Integer = 0
                    Dim ExcelColumsValue(ExcelColums - 1) As String
                    Dim strValueOfCell As String = ""

                    ' Columns are defined from the header cells in row 1 before any data is read.
                    Call SetTheDataTableColumn(theSheet, stringTable, SuretyWS2List, sExcelColArray)
                    If Not r Is Nothing Then
                        ' Data rows start at 2 because row 1 holds the headers; row numbers with
                        ' no Row element add no DataRow.
                        For iRowIndex = 2 To r.RowIndex
                            Dim dr As DataRow = SuretyWS2List.NewRow()

                            Dim rowMine = theSheet.Worksheet.Descendants(Of Row)().Where(Function(ir) ir.RowIndex.Value = iRowIndex).FirstOrDefault()
                            If (Not rowMine Is Nothing) Then
                                For iColumnIndex As Integer = 0 To SuretyWS2List.Columns.Count - 1
                                    strValueOfCell = ""
                                    If iColumnIndex > sExcelColArray.Count - 1 Then
                                        If iYoffset <= sExcelColArray.Count - 1 Then
                                            ' Past column Z, names are built from two letters, the
                                            ' first from iXoffset and the second from iYoffset,
                                            ' giving "AA", "AB" and so on.
                                            strValueOfCell = sExcelColArray(iXoffset).ToString & sExcelColArray(iYoffset)
                                            iYoffset = iYoffset + 1
                                        ElseIf iYoffset > sExcelColArray.Count - 1 Then
                                            If iXoffset > sExcelColArray.Count - 1 Then
                                                Return False
                                            Else
                                                iXoffset = iXoffset + 1
                                                iYoffset = 0
                                                strValueOfCell = sExcelColArray(iXoffset).ToString & sExcelColArray(iYoffset)
                                                iYoffset = iYoffset + 1
                                            End If
                                        End If
                                    Else
                                        strValueOfCell = sExcelColArray(iColumnIndex)
                                    End If
                                    Try
                                        theValue = GetCellValue(rowMine, strValueOfCell, iRowIndex, stringTable.SharedStringTable)
                                    Catch ex As Exception
                                        theValue = ""
                                    End Try
                                    dr(iColumnIndex) = theValue
                                Next
                                ' The two-letter counters are reset so that every row is read from
                                ' column A again.
                                iXoffset = 0
                                iYoffset = 0
                                SuretyWS2List.Rows.Add(dr)
                            End If
                        Next
                    End If
                    dsExcelContent.Tables.Add(SuretyWS2List)
                End If
            Next
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Defines the DataTable columns adhocally, 
    ''' </summary>
    ''' <param name="worksheetPart"></param>
    ''' <param name="stringTablePart"></param>
    ''' <param name="dt"></param>
    ''' <param name="ExcelColums"></param>
    ''' <remarks></remarks>
    Private Shared Sub SetTheDataTableColumn(worksheetPart As DocumentFormat.OpenXml.Packaging.WorksheetPart,
                                       stringTablePart As DocumentFormat.OpenXml.Packaging.SharedStringTablePart,
                                       ByRef dt As DataTable, ByVal ExcelColums() As String)
        If dt Is Nothing Then
            dt = New DataTable()
        End If
        Dim iXoffset As Integer = 0
        Dim iYoffset As Integer = 0
        Dim iColumnIndex As UInteger = 0
        Dim bLoop As Boolean = True
        Dim strValueOfCell As String = ""
        ' If the sheet has no row 1, rowMine is Nothing; the first GetCellValue call then fails,
        ' the Catch ends the loop and the table gets no columns.
        Dim rowMine = worksheetPart.Worksheet.Descendants(Of Row)().Where(Function(r) (1 = r.RowIndex.Value)).FirstOrDefault()
        While bLoop
            ' Lets the Windows Forms message loop run between header cells.
            System.Windows.Forms.Application.DoEvents()
            strValueOfCell = ""
            If iColumnIndex > ExcelColums.Count - 1 Then
                If iYoffset <= ExcelColums.Count - 1 Then
                    strValueOfCell = ExcelColums(iXoffset).ToString & ExcelColums(iYoffset)
                    iYoffset = iYoffset + 1
                ElseIf iYoffset > ExcelColums.Count - 1 Then
                    If iXoffset >= ExcelColums.Count - 1 Then
                        bLoop = False
                    Else
                        iXoffset = iXoffset + 1
                        iYoffset = 0
                        strValueOfCell = ExcelColums(iXoffset).ToString & ExcelColums(iYoffset)
                        iYoffset = iYoffset + 1
                    End If
                End If
            Else
                strValueOfCell = ExcelColums(iColumnIndex)
            End If
            Dim value As String = ""
            Try
                value = GetCellValue(rowMine, strValueOfCell, 1, stringTablePart.SharedStringTable)
            Catch ex As Exception
                bLoop = False
                value = ""
            End Try
            ' The first empty or missing header cell ends the column list.
            If value <> "" Then
                Try
                    dt.Columns.Add(value)
                Catch ex As Exception
                    dt.Columns.Add()
                End Try
                iColumnIndex = iColumnIndex + 1
            Else
                bLoop = False
            End If
        End While
    End Sub

    ''' <summary>
    ''' Given cell text address (e.g. "A2"), get textual content
    ''' </summary>
    ''' <param name="row"></param>
    ''' <param name="colName"></param>
    ''' <param name="rowIndex"></param>
    ''' <param name="sharedStringTable"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetCellValue(row As DocumentFormat.OpenXml.Spreadsheet.Row, colName As String, rowIndex As UInteger,
                                 sharedStringTable As DocumentFormat.OpenXml.Spreadsheet.SharedStringTable) As String
        ' Only cells that have a CellValue count; the reference match ignores case, for example
        ' "a2" matches "A2".
        Dim value As IEnumerable(Of String) = row.Descendants(Of Cell)().
            Where(Function(c) c.CellValue IsNot Nothing AndAlso c.CellReference.Value.Equals(colName & rowIndex.ToString(), StringComparison.OrdinalIgnoreCase)).
            Select(Of String)(Function(c) (If(c.DataType IsNot Nothing AndAlso c.DataType.HasValue AndAlso c.DataType.Value = CellValues.SharedString,
            sharedStringTable.ChildElements(Integer.Parse(c.CellValue.InnerText)).InnerText,
            c.CellValue.InnerText)))
        ' A missing cell or a cell without a value reads as an empty string.
        If value.Count = 0 Then
            Return ""
        Else
            Return value.First()
        End If
    End Function


End Class
