''' <summary>
''' Stand-in for SpreadsheetLight's SLDocument (the library is not served): only the members the
''' program calls. A workbook is held in memory as sheets of cells and is read and written as .xlsx
''' with DocumentFormat.OpenXml. AddWorksheet selects the new sheet; the other calls work on the
''' selected sheet, as in the library.
''' </summary>
Public Class SLDocument

    Private Class cSheet
        Public Name As String
        Public Cells As New SortedDictionary(Of Integer, SortedDictionary(Of Integer, Object))
        Public ColumnStyles As New SortedDictionary(Of Integer, SLStyle)
    End Class

    Private m_listSheets As New List(Of cSheet)
    Private m_objCurrentSheet As cSheet

    Public Sub New()
        AddWorksheet("Sheet1")
    End Sub

    Public Sub New(ByVal FileName As String)
        Load(FileName)
        m_objCurrentSheet = m_listSheets(0)
    End Sub

    Public Sub New(ByVal FileName As String, ByVal SheetNameOnOpen As String)
        Load(FileName)
        m_objCurrentSheet = m_listSheets.Find(Function(s) s.Name = SheetNameOnOpen)
        If m_objCurrentSheet Is Nothing Then m_objCurrentSheet = m_listSheets(0)
    End Sub

    Public Function GetSheetNames() As List(Of String)
        Return m_listSheets.Select(Function(s) s.Name).ToList
    End Function

    Public Function GetWorksheetStatistics() As SLWorksheetStatistics
        Dim objStatistics As New SLWorksheetStatistics
        Dim listRows = m_objCurrentSheet.Cells.Where(Function(r) r.Value.Count > 0).Select(Function(r) r.Key).ToList
        If listRows.Count > 0 Then
            Dim listColumns = m_objCurrentSheet.Cells.Values.SelectMany(Function(r) r.Keys).ToList
            objStatistics.NumberOfRows = listRows.Max - listRows.Min + 1
            objStatistics.NumberOfColumns = listColumns.Max - listColumns.Min + 1
        End If
        Return objStatistics
    End Function

    Public Function GetCellValueAsString(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As String
        Dim objRow As SortedDictionary(Of Integer, Object) = Nothing
        If m_objCurrentSheet.Cells.TryGetValue(RowIndex, objRow) AndAlso objRow.ContainsKey(ColumnIndex) Then
            Return Convert.ToString(objRow(ColumnIndex), Globalization.CultureInfo.InvariantCulture)
        End If
        Return ""
    End Function

    Public Function AddWorksheet(ByVal WorksheetName As String) As Boolean
        If m_listSheets.Exists(Function(s) s.Name = WorksheetName) Then Return False
        m_objCurrentSheet = New cSheet With {.Name = WorksheetName}
        m_listSheets.Add(m_objCurrentSheet)
        Return True
    End Function

    ''' <summary>
    ''' The selected sheet and the only sheet cannot be deleted.
    ''' </summary>
    Public Function DeleteWorksheet(ByVal WorksheetName As String) As Boolean
        Dim objSheet As cSheet = m_listSheets.Find(Function(s) s.Name = WorksheetName)
        If objSheet Is Nothing OrElse objSheet Is m_objCurrentSheet OrElse m_listSheets.Count = 1 Then Return False
        m_listSheets.Remove(objSheet)
        Return True
    End Function

    Public Function CreateStyle() As SLStyle
        Return New SLStyle
    End Function

    Public Function SetColumnStyle(ByVal ColumnIndex As Integer, ByVal Style As SLStyle) As Boolean
        If ColumnIndex < 1 Then Return False
        m_objCurrentSheet.ColumnStyles(ColumnIndex) = Style
        Return True
    End Function

    Public Sub ImportDataTable(ByVal StartRowIndex As Integer, ByVal StartColumnIndex As Integer, ByVal Data As DataTable, ByVal IncludeHeader As Boolean)
        Dim intRow As Integer = StartRowIndex
        If IncludeHeader Then
            For iColumn = 0 To Data.Columns.Count - 1
                SetCell(intRow, StartColumnIndex + iColumn, Data.Columns(iColumn).ColumnName)
            Next
            intRow += 1
        End If
        For Each drRow As DataRow In Data.Rows
            For iColumn = 0 To Data.Columns.Count - 1
                If Not IsDBNull(drRow(iColumn)) Then SetCell(intRow, StartColumnIndex + iColumn, drRow(iColumn))
            Next
            intRow += 1
        Next
    End Sub

    Public Sub Dispose()
        m_listSheets.Clear()
        m_objCurrentSheet = Nothing
    End Sub

    Public Sub SaveAs(ByVal FileName As String)
        Dim listStyles As New List(Of SLStyle)
        Using objDocument As SpreadsheetDocument = SpreadsheetDocument.Create(FileName, SpreadsheetDocumentType.Workbook)
            Dim objWorkbookPart As WorkbookPart = objDocument.AddWorkbookPart
            objWorkbookPart.Workbook = New Workbook(New Sheets)
            Dim intSheetId As UInteger = 1
            For Each objSheet As cSheet In m_listSheets
                Dim objWorksheetPart As WorksheetPart = objWorkbookPart.AddNewPart(Of WorksheetPart)()
                Dim objWorksheet As New Worksheet
                If objSheet.ColumnStyles.Count > 0 Then
                    Dim objColumns As New Columns
                    For Each kvStyle In objSheet.ColumnStyles
                        If Not listStyles.Contains(kvStyle.Value) Then listStyles.Add(kvStyle.Value)
                        objColumns.Append(New Column With {.Min = CUInt(kvStyle.Key), .Max = CUInt(kvStyle.Key), .Width = 12, .Style = CUInt(listStyles.IndexOf(kvStyle.Value) + 1), .CustomWidth = True})
                    Next
                    objWorksheet.Append(objColumns)
                End If
                Dim objSheetData As New SheetData
                For Each kvRow In objSheet.Cells
                    Dim objRow As New Row With {.RowIndex = CUInt(kvRow.Key)}
                    For Each kvCell In kvRow.Value
                        Dim objCell As Cell = NewCell(kvCell.Value)
                        objCell.CellReference = ColumnName(kvCell.Key) & kvRow.Key
                        If objSheet.ColumnStyles.ContainsKey(kvCell.Key) Then objCell.StyleIndex = CUInt(listStyles.IndexOf(objSheet.ColumnStyles(kvCell.Key)) + 1)
                        objRow.Append(objCell)
                    Next
                    objSheetData.Append(objRow)
                Next
                objWorksheet.Append(objSheetData)
                objWorksheetPart.Worksheet = objWorksheet
                objWorkbookPart.Workbook.Sheets.Append(New Sheet With {.Id = objWorkbookPart.GetIdOfPart(objWorksheetPart), .SheetId = intSheetId, .Name = objSheet.Name})
                intSheetId += 1UI
            Next
            objWorkbookPart.AddNewPart(Of WorkbookStylesPart)().Stylesheet = NewStylesheet(listStyles)
            objWorkbookPart.Workbook.Save()
        End Using
    End Sub

#Region "OpenXml"

    Private Sub SetCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, ByVal Value As Object)
        If Not m_objCurrentSheet.Cells.ContainsKey(RowIndex) Then m_objCurrentSheet.Cells(RowIndex) = New SortedDictionary(Of Integer, Object)
        m_objCurrentSheet.Cells(RowIndex)(ColumnIndex) = Value
    End Sub

    Private Sub Load(ByVal FileName As String)
        Using objDocument As SpreadsheetDocument = SpreadsheetDocument.Open(FileName, False)
            Dim objWorkbookPart As WorkbookPart = objDocument.WorkbookPart
            Dim objSharedStrings As SharedStringTable = Nothing
            If objWorkbookPart.SharedStringTablePart IsNot Nothing Then objSharedStrings = objWorkbookPart.SharedStringTablePart.SharedStringTable
            For Each objSheet As Sheet In objWorkbookPart.Workbook.Sheets.Elements(Of Sheet)()
                m_objCurrentSheet = New cSheet With {.Name = objSheet.Name.Value}
                m_listSheets.Add(m_objCurrentSheet)
                Dim objWorksheetPart As WorksheetPart = CType(objWorkbookPart.GetPartById(objSheet.Id.Value), WorksheetPart)
                For Each objCell As Cell In objWorksheetPart.Worksheet.Descendants(Of Cell)()
                    Dim strValue As String
                    If objCell.DataType IsNot Nothing AndAlso objCell.DataType.Value = CellValues.SharedString Then
                        strValue = objSharedStrings.ElementAt(CInt(objCell.CellValue.Text)).InnerText
                    ElseIf objCell.DataType IsNot Nothing AndAlso objCell.DataType.Value = CellValues.InlineString Then
                        strValue = objCell.InlineString.InnerText
                    ElseIf objCell.CellValue IsNot Nothing Then
                        strValue = objCell.CellValue.Text
                    Else
                        Continue For
                    End If
                    Dim strReference As String = objCell.CellReference.Value
                    Dim strLetters As String = New String(strReference.TakeWhile(Function(c) Char.IsLetter(c)).ToArray)
                    SetCell(CInt(strReference.Substring(strLetters.Length)), ColumnIndex(strLetters), strValue)
                Next
            Next
        End Using
    End Sub

    Private Shared Function NewCell(ByVal Value As Object) As Cell
        Select Case Type.GetTypeCode(Value.GetType)
            Case TypeCode.String, TypeCode.Char, TypeCode.Object
                Return New Cell(New InlineString(New Text(Value.ToString))) With {.DataType = CellValues.InlineString}
            Case TypeCode.Boolean
                Return New Cell(New CellValue(If(CBool(Value), "1", "0"))) With {.DataType = CellValues.Boolean}
            Case TypeCode.DateTime
                Return New Cell(New CellValue(CDate(Value).ToOADate.ToString(Globalization.CultureInfo.InvariantCulture)))
            Case Else
                Return New Cell(New CellValue(Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture))) With {.DataType = CellValues.Number}
        End Select
    End Function

    ''' <summary>
    ''' Cell format 0 is the default; format i+1 carries the number format of style i.
    ''' </summary>
    Private Shared Function NewStylesheet(ByVal Styles As List(Of SLStyle)) As Stylesheet
        Dim objFormats As New NumberingFormats
        Dim objCellFormats As New CellFormats(New CellFormat)
        For i = 0 To Styles.Count - 1
            objFormats.Append(New NumberingFormat With {.NumberFormatId = CUInt(164 + i), .FormatCode = Styles(i).FormatCode})
            objCellFormats.Append(New CellFormat With {.NumberFormatId = CUInt(164 + i), .ApplyNumberFormat = True})
        Next
        Dim objStylesheet As New Stylesheet
        If Styles.Count > 0 Then objStylesheet.Append(objFormats)
        objStylesheet.Append(New Fonts(New Font))
        objStylesheet.Append(New Fills(New Fill(New PatternFill With {.PatternType = PatternValues.None}), New Fill(New PatternFill With {.PatternType = PatternValues.Gray125})))
        objStylesheet.Append(New Borders(New Border))
        objStylesheet.Append(objCellFormats)
        Return objStylesheet
    End Function

    Private Shared Function ColumnName(ByVal ColumnIndex As Integer) As String
        Dim strName As String = ""
        While ColumnIndex > 0
            strName = ChrW(AscW("A"c) + (ColumnIndex - 1) Mod 26) & strName
            ColumnIndex = (ColumnIndex - 1) \ 26
        End While
        Return strName
    End Function

    Private Shared Function ColumnIndex(ByVal ColumnLetters As String) As Integer
        Dim intIndex As Integer = 0
        For Each c As Char In ColumnLetters.ToUpperInvariant
            intIndex = intIndex * 26 + (AscW(c) - AscW("A"c) + 1)
        Next
        Return intIndex
    End Function

#End Region

End Class

''' <summary>
''' Stand-in for SpreadsheetLight's SLStyle: only the number format is used.
''' </summary>
Public Class SLStyle
    Public Property FormatCode As String
End Class

''' <summary>
''' Stand-in for SpreadsheetLight's SLWorksheetStatistics: the used rows and columns of a sheet.
''' </summary>
Public Class SLWorksheetStatistics
    Public Property NumberOfRows As Integer
    Public Property NumberOfColumns As Integer
End Class
