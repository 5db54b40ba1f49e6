' Wraps a WinForms DataGridView together with an optional caption Label and a datagridFormat
' store, and exposes indexed properties that format cells, colour rows, swap cell types, fill
' combo lists and size the grid. One of the Initialize overloads must run first, because almost
' every member dereferences the stored grid. The caption-based members also need a label, which
' only the four-argument overload or TheCaption sets. ColumnPresentation and CellPresentation read
' the grid's DataSource as a DataTable, rewrite its values and replace cells. ComboCellList then
' adds combo items and keeps, per column, the widest sample text in pixels, which callers read
' through SpecialColumnsText. Many setters swallow exceptions, so a bad index or a wrong cell type
' quietly leaves the grid unchanged.
Option Explicit On

Imports System.Windows.Forms
Imports DalnoMex.excelDatasource
Imports System.ComponentModel
Imports System.Drawing

''' <summary>
''' Stores references to the caller's controls, not copies, so changes made here show at once on the
''' caller's form.
''' </summary>
Public Class datagridDisplay

    Private m_objDataGridView As DataGridView
    Private m_lableObjGridHeader As Label

    ''' <summary>
    ''' Format strings written by the CellFormat setter and read back by its getter, keyed by row
    ''' and column.
    ''' </summary>
    Private m_objDataFridFormat As datagridFormat


    ''' <summary>
    ''' Keeps the caller's grid, label and format objects. Each New on the preceding line is
    ''' replaced at once by the argument, so the stored objects are always the caller's own.
    ''' </summary>
    Public Sub Initialize(ByRef datagrid As DataGridView, ByRef caption As Label, ByRef gridformat As datagridFormat, ByVal CaptionFont As Font)
        m_objDataGridView = New DataGridView
        m_objDataGridView = datagrid

        m_lableObjGridHeader = New Label
        m_lableObjGridHeader = caption

        m_objDataFridFormat = New datagridFormat
        m_objDataFridFormat = gridformat


        ' TheCaption returns the label stored just above, so a Nothing caption makes this line
        ' throw a NullReferenceException.
        TheCaption.Font = CaptionFont

        ' Recreating both lists drops every column sample text and width registered by an earlier
        ' initialization. The other overloads keep whatever the lists already hold.
        m_strArraySpecialColumnsText = New SortedList(Of Int32, String)


        m_intMaxCellWidthInPixel = New SortedList(Of Int32, Int32)

        m_intCellValueWidthInPixel = 0


    End Sub


    'for the datagridForm that is not a Lie
    Public Sub Initialize(ByRef datagrid As DataGridView, ByRef gridformat As datagridFormat)
        ' Leaves the caption label as it was. CaptionText, both ConfigureTheGridCaption overloads
        ' and GetStringLengthInPixel all use that label, so they fail unless a label was given
        ' earlier or through TheCaption.
        m_objDataGridView = New DataGridView
        m_objDataGridView = datagrid

        m_objDataFridFormat = New datagridFormat
        m_objDataFridFormat = gridformat

    End Sub

    ''' <summary>
    ''' Only the grid reference changes here; the format store and caption keep their earlier
    ''' values.
    ''' </summary>
    Public Sub Initialize(ByRef datagrid As DataGridView)


        m_objDataGridView = New DataGridView
        m_objDataGridView = datagrid


    End Sub


    ''' <summary>
    ''' Reads and writes the label text directly, so with no caption label both accessors throw.
    ''' </summary>
    Public Property CaptionText() As String
        Get
            CaptionText = m_lableObjGridHeader.Text
        End Get
        Set(ByVal value As String)
            m_lableObjGridHeader.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Reads or sets column i's width. The setter ignores a bad
    ''' index; the getter throws.
    ''' </summary>
    Public Property ColumnWidth(ByVal colnum As Int32) As Int32
        Get
            ColumnWidth = m_objDataGridView.Columns(colnum).Width
        End Get
        Set(value As Int32)
            Try
                m_objDataGridView.Columns(colnum).Width = value
            Catch ex As Exception

            End Try

        End Set
    End Property

    ''' <summary>
    ''' Works like ColumnWidth: the getter throws on an index outside the columns, and the setter
    ''' ignores one.
    ''' </summary>
    Public Property ColumnAlignment(ByVal colnum As Int32) As DataGridViewContentAlignment
        Get
            ColumnAlignment = m_objDataGridView.Columns(colnum).DefaultCellStyle.Alignment
        End Get
        Set(value As DataGridViewContentAlignment)
            Try
                m_objDataGridView.Columns(colnum).DefaultCellStyle.Alignment = value
            Catch ex As Exception

            End Try

        End Set
    End Property

    ''' <summary>
    ''' Replacing the grid does not clear the special-column lists, so column registrations made for
    ''' the previous grid still apply to the new one.
    ''' </summary>
    Public Property TheDataGrid() As DataGridView
        Get
            TheDataGrid = m_objDataGridView
        End Get
        Set(value As DataGridView)
            m_objDataGridView = New DataGridView
            m_objDataGridView = value
        End Set
    End Property

    Public Property TheCaption() As Label
        Get
            TheCaption = m_lableObjGridHeader
        End Get
        Set(value As Label)
            m_lableObjGridHeader = New Label
            m_lableObjGridHeader = value
        End Set
    End Property

    Public Property TheDatagridFormat() As datagridFormat
        Get
            TheDatagridFormat = m_objDataFridFormat
        End Get
        Set(value As datagridFormat)
            m_objDataFridFormat = New datagridFormat
            m_objDataFridFormat = value
        End Set
    End Property

    ''' <summary>
    ''' The getter delegates to the format store. The setter records the format and then rewrites
    ''' the cell's displayed value as the formatted string.
    ''' </summary>
    Public Property CellFormat(ByVal rownum As Int32, ByVal colnum As Int32) As String
        Get

            Return m_objDataFridFormat.CellFormat(rownum, colnum)

        End Get
        Set(value As String)
            Dim newstr As String
            Dim newval As Single
            Try

                ' Checkbox cells are skipped before anything is stored, so their format entry
                ' keeps its old value.
                If m_objDataGridView.Rows(rownum).Cells(colnum).GetType().ToString() = "System.Windows.Forms.DataGridViewCheckBoxCell" Then
                    Return
                End If
                ' An empty format is stored and applied as "{0:0}", which rounds to a whole
                ' number, e.g. 3.6 shows as "4".
                If value = "" Then
                    m_objDataFridFormat.CellFormat(rownum, colnum) = "{0:0}"
                    value = "{0:0}"
                Else
                    m_objDataFridFormat.CellFormat(rownum, colnum) = value
                End If

                ' Only numeric values are rewritten, and the cell then holds a String. A later
                ' format works on that rounded text: after "{0:0}" turns 3.6 into "4", applying
                ' "{0:0.00}" gives "4.00", not "3.60". If String.Format throws, the new format is
                ' already stored but the value is unchanged.
                If IsNumeric(m_objDataGridView.Rows(rownum).Cells(colnum).Value) Then
                    newval = CSng(m_objDataGridView.Rows(rownum).Cells(colnum).Value)
                    newstr = String.Format(value.ToString(), newval)
                    m_objDataGridView.Rows(rownum).Cells(colnum).Value = newstr
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' The getter reports row 0's format as the column's format. The setter applies the same format
    ''' cell by cell down every row.
    ''' </summary>
    Public Property ColumnFormat(ByVal colnum As Int32) As String
        Get
            Return CellFormat(0, colnum)
        End Get
        Set(value As String)
            Try
                For i As Int32 = 0 To m_objDataGridView.Rows.Count - 1

                    CellFormat(i, colnum) = value
                Next
            Catch ex As Exception

            End Try
        End Set
    End Property
    ''' <summary>
    ''' The getter treats the first cell's back colour as the row colour. The setter paints each
    ''' column's cell and moves on to the next column when one fails.
    ''' </summary>
    Public Property RowColor(ByVal rownum As Int32) As Color
        Get
            RowColor = m_objDataGridView.Rows(rownum).Cells(0).Style.BackColor
        End Get
        Set(color As Color)
            For j As Int32 = 0 To m_objDataGridView.Columns.Count - 1

                Try
                    m_objDataGridView.Rows(rownum).Cells(j).Style.BackColor = color
                Catch ex As Exception

                End Try
            Next
        End Set
    End Property


    ''' <summary>
    ''' Sample text per column index: a date sample, a seeded blank from the combo presentation
    ''' paths, or the widest combo item measured so far.
    ''' </summary>
    Protected m_strArraySpecialColumnsText As New SortedList(Of Int32, String)
    ''' <summary>
    ''' Widest measured pixel width per column, kept beside the sample text stored for the same
    ''' column.
    ''' </summary>
    Private m_intMaxCellWidthInPixel As New SortedList(Of Int32, Int32)
    ''' <summary>
    ''' Width of the most recent measurement, shared as scratch by ComboCellList and
    ''' ComboCellListNoRunOver.
    ''' </summary>
    Private m_intCellValueWidthInPixel As Int32


    ''' <summary>
    ''' Registers a sample text at most once per column. SortedList.Add throws on an existing key
    ''' and the exception is swallowed, so the first registration wins. The date case stores today's
    ''' date with a two-digit day, abbreviated month name and four-digit year, and ignores
    ''' LongestTextShowOnField. Enum values not listed here do nothing.
    ''' </summary>
    Public WriteOnly Property ColumnSpecialPresentation(ByVal colnum As Int32, ByVal LongestTextShowOnField As String) As Column_Special_Presentation
        Set(value As Column_Special_Presentation)
            Select Case value
                Case Column_Special_Presentation.asdatetime_no_time
                    Try
                        m_strArraySpecialColumnsText.Add(colnum, String.Format("{0:dd-MMM-yyyy}", Now.Date))
                    Catch ex As Exception
                    End Try

                Case Column_Special_Presentation.remove_edit_meaning_combobox
                    Try
                        m_strArraySpecialColumnsText.Add(colnum, LongestTextShowOnField)
                    Catch ex As Exception
                    End Try
            End Select

        End Set

    End Property


    ' Set Column Presentation
    ''' <summary>
    ''' Use to set the preidefined column presentation
    ''' </summary>
    ''' <value>the predefined presentation</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ColumnPresentation(ByVal colnum As Int32) As DataGridViewCell
        Get
            ' Returns row 0's cell as the column's presentation, so it throws when the grid has no
            ' rows.
            ColumnPresentation = m_objDataGridView.Rows(0).Cells(colnum)
        End Get
        Set(value As DataGridViewCell)
            ' Only the runtime type of value is used; a new cell of that type is built for each
            ' row. Every branch requires a DataSource, and with none set the column stays as it
            ' is.
            Try

                Dim strcellType As String
                strcellType = value.GetType().ToString()
                If strcellType = "System.Windows.Forms.DataGridViewCheckBoxCell" Then
                    If Not m_objDataGridView.DataSource Is Nothing Then
                        Dim m_objDataTable1 As DataTable
                        m_objDataTable1 = New DataTable
                        ' DataSource is treated as a DataTable. Any other source type throws, the
                        ' exception is caught below, and the column is left unchanged.
                        m_objDataTable1 = m_objDataGridView.DataSource
                        ' Before the cells are swapped, each value becomes a Boolean: nonzero
                        ' numbers become True (2 → True, 0 → False), text equal to "True" becomes
                        ' True, and any other text becomes False. Table rows are indexed by grid
                        ' row position, so both must be in the same order.
                        For i = 0 To m_objDataGridView.Rows.Count - 1


                            If IsNumeric(m_objDataTable1.Rows(i).Item(colnum)) Then
                                If Convert.ToSingle(m_objDataTable1.Rows(i).Item(colnum)) <> 0 Then
                                    m_objDataTable1.Rows(i).Item(colnum) = True
                                Else
                                    m_objDataTable1.Rows(i).Item(colnum) = False
                                End If

                            Else
                                If m_objDataTable1.Rows(i).Item(colnum) = "True" Then
                                    m_objDataTable1.Rows(i).Item(colnum) = True
                                Else
                                    m_objDataTable1.Rows(i).Item(colnum) = False
                                End If
                            End If
                        Next

                        ' Puts a new checkbox cell into each row at this column, replacing the
                        ' existing cell.
                        Dim m_cell(m_objDataGridView.Rows.Count - 1) As DataGridViewCheckBoxCell
                        For i As Int32 = 0 To m_objDataGridView.Rows.Count - 1
                            m_cell(i) = New DataGridViewCheckBoxCell
                            m_objDataGridView.Rows(i).Cells(colnum) = m_cell(i)
                        Next
                    End If


                ElseIf strcellType = "System.Windows.Forms.DataGridViewComboBoxCell" Then
                    If Not m_objDataGridView.DataSource Is Nothing Then
                        Dim m_objDataTable As DataTable
                        m_objDataTable = New DataTable
                        m_objDataTable = m_objDataGridView.DataSource

                        Try
                            ' Add throws on a column already registered, so an existing sample
                            ' text is kept. Otherwise the single space stays until ComboCellList
                            ' stores a value.
                            m_strArraySpecialColumnsText.Add(colnum, " ")
                        Catch ex As Exception

                        End Try

                        ' Each combo cell starts with a single item, the row's current value as
                        ' text, so the value it shows is on its list. ComboCellList adds further
                        ' items later.
                        Dim m_comboCell(m_objDataGridView.Rows.Count - 1) As DataGridViewComboBoxCell
                        For i As Int32 = 0 To m_objDataGridView.Rows.Count - 1
                            m_comboCell(i) = New DataGridViewComboBoxCell
                            m_comboCell(i).Items.Add(m_objDataTable.Rows(i).Item(colnum).ToString)
                            m_objDataGridView.Rows(i).Cells(colnum) = m_comboCell(i)
                        Next

                    End If


                ElseIf strcellType = "System.Windows.Forms.DataGridViewButtonCell" Then
                    If Not m_objDataGridView.DataSource Is Nothing Then
                        Dim m_objDataTable As DataTable
                        m_objDataTable = New DataTable
                        m_objDataTable = m_objDataGridView.DataSource

                        ' Button cells replace the column's cells with no conversion of the
                        ' underlying values.
                        Dim m_buttonCell(m_objDataGridView.Rows.Count - 1) As DataGridViewButtonCell
                        For i As Int32 = 0 To m_objDataGridView.Rows.Count - 1
                            m_buttonCell(i) = New DataGridViewButtonCell
                            m_objDataGridView.Rows(i).Cells(colnum) = m_buttonCell(i)
                        Next
                    End If

                ElseIf strcellType = "System.Windows.Forms.DataGridViewImageCell" Then
                    If Not m_objDataGridView.DataSource Is Nothing Then
                        Dim m_objDataTable As DataTable
                        m_objDataTable = New DataTable
                        m_objDataTable = m_objDataGridView.DataSource

                        ' ValueIsIcon makes each image cell treat its value as an Icon rather than
                        ' an Image.
                        Dim m_imageCell(m_objDataGridView.Rows.Count - 1) As DataGridViewImageCell
                        For i As Int32 = 0 To m_objDataGridView.Rows.Count - 1
                            m_imageCell(i) = New DataGridViewImageCell
                            m_imageCell(i).ValueIsIcon = True
                            m_objDataGridView.Rows(i).Cells(colnum) = m_imageCell(i)
                        Next

                    End If

                End If


            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Single-cell counterpart of ColumnPresentation; value is untyped and only its runtime type is
    ''' checked.
    ''' </summary>
    Public Property CellPresentation(ByVal rownum As Int32, ByVal colnum As Int32)
        Get
            CellPresentation = m_objDataGridView.Rows(rownum).Cells(colnum)
        End Get
        Set(value)

            Dim calendarColumn As DateTimePicker = New DateTimePicker

            Try
                Dim strcellType As String
                strcellType = value.GetType().ToString()
                ' we do not choose this cell so this to is happening
                If strcellType = "PlatiNetBreeder.DateTimePickerCell" Then
                    Dim m_objDataTable As DataTable = m_objDataGridView.DataSource
                    Dim m_calenderCell As DateTimePickerCell

                    m_calenderCell = New DateTimePickerCell

                    m_calenderCell.initialize(m_objDataGridView, m_objDataTable)
                    m_calenderCell.CreatePicker(rownum - 1, colnum)
                    m_calenderCell.TheDateTimePicker.Format = DateTimePickerFormat.[Short]
                    m_calenderCell.TheDateTimePicker.Value = m_objDataTable.Rows(rownum).Item(colnum)

                ElseIf strcellType = "System.Windows.Forms.DataGridViewComboBoxCell" Then
                    If Not m_objDataGridView.DataSource Is Nothing Then
                        Dim m_objDataTable As DataTable
                        m_objDataTable = New DataTable
                        m_objDataTable = m_objDataGridView.DataSource

                        ' As in ColumnPresentation, this seeds a blank sample only when the column
                        ' has none, so ComboCellList can later look the column up.
                        Try
                            m_strArraySpecialColumnsText.Add(colnum, " ")
                        Catch ex As Exception

                        End Try

                        Dim m_comboCell As DataGridViewComboBoxCell
                        m_comboCell = New DataGridViewComboBoxCell
                        ' The new combo cell holds just the row's current value until
                        ' ComboCellList adds more items.
                        m_comboCell.Items.Add(m_objDataTable.Rows(rownum).Item(colnum).ToString)
                        m_objDataGridView.Rows(rownum).Cells(colnum) = m_comboCell

                    End If

                ElseIf strcellType = "System.Windows.Forms.DataGridViewCheckBoxCell" Then
                    If Not m_objDataGridView.DataSource Is Nothing Then
                        Dim m_objDataTable As DataTable
                        m_objDataTable = New DataTable
                        m_objDataTable = m_objDataGridView.DataSource

                        ' Unlike the column version, this converts straight to Single, so text
                        ' such as "True" throws. The catch below then leaves both the value and
                        ' the cell unchanged.
                        If Convert.ToSingle(m_objDataTable.Rows(rownum).Item(colnum)) <> 0 Then
                            m_objDataTable.Rows(rownum).Item(colnum) = True
                        Else
                            m_objDataTable.Rows(rownum).Item(colnum) = False
                        End If


                        Dim m_checkCell As DataGridViewCheckBoxCell
                        m_checkCell = New DataGridViewCheckBoxCell
                        m_objDataGridView.Rows(rownum).Cells(colnum) = m_checkCell

                    End If

                End If

            Catch ex As Exception

            End Try


        End Set
    End Property

    ''' <summary>
    ''' The getter reports column 0's format as the row's format. The setter applies the value to
    ''' each column's cell in turn.
    ''' </summary>
    Public Property RowFormat(ByVal rownum As Int32) As String
        Get
            Return CellFormat(rownum, 0)
        End Get
        Set(value As String)
            For i As Int32 = 0 To m_objDataGridView.Columns.Count - 1
                Try
                    CellFormat(rownum, i) = value
                Catch ex As Exception

                End Try
            Next
        End Set
    End Property


    ''' <summary>
    ''' The setter adds value to a cell's combo list and updates the column's widest sample. The
    ''' cell must already be a combo cell; otherwise the assignment to m_comboCell throws, and
    ''' nothing is measured or added.
    ''' </summary>
    Public Property ComboCellList(ByVal rownum As Int32, ByVal colnum As Int32)
        Get
            ComboCellList = m_objDataGridView.Rows(rownum).Cells(colnum).Value
        End Get
        Set(value)
            Dim m_objDataTable As New DataTable
            Try
                m_objDataTable = m_objDataGridView.DataSource
                Dim m_comboCell As New DataGridViewComboBoxCell
                m_comboCell = m_objDataGridView.Rows(rownum).Cells(colnum)

                ' Measures the text on the caption label's Graphics, using the grid font.
                m_intCellValueWidthInPixel = GetStringLengthInPixel(value, m_objDataGridView.Font)

                ' The first value measured for a column only records its width. A later value
                ' replaces the sample text and width when it is wider, or when the sample text is
                ' empty or blank.
                If Not m_intMaxCellWidthInPixel.Keys.Contains(colnum) Then
                    m_intMaxCellWidthInPixel.Add(colnum, m_intCellValueWidthInPixel)
                End If


                ' Or, unlike OrElse, evaluates both sides, so the sample text lookup always runs.
                ' A column that was never registered throws KeyNotFoundException here, and the
                ' item is not added. Example: with a blank sample, "Apple" at 30 px becomes the
                ' sample. "Banana" at 40 px then replaces it, while "Fig" at 20 px leaves it.
                If m_intMaxCellWidthInPixel.Item(colnum) < m_intCellValueWidthInPixel Or _
                    m_strArraySpecialColumnsText.Item(colnum).Trim() = "" Then
                    m_strArraySpecialColumnsText.Item(colnum) = value
                    m_intMaxCellWidthInPixel.Item(colnum) = m_intCellValueWidthInPixel
                End If

                ' Avoids a duplicate of the seed item. With items ["B"] and row value "B", adding
                ' "A" gives ["B","A"]. Adding "B" then removes index 0 and appends it, giving
                ' ["A","B"].
                If value = m_objDataTable.Rows(rownum).Item(colnum) Then
                    If (m_comboCell.Items.Count > 0) Then
                        m_comboCell.Items.RemoveAt(0)
                        m_comboCell.Items.Add(value)
                    End If
                Else
                    m_comboCell.Items.Add(value)

                End If

            Catch ex As Exception

            End Try

        End Set
    End Property

    ''' <summary>
    ''' Appends value with no duplicate check. Width tracking sits in its own Try, so a failed
    ''' measurement still keeps the added item.
    ''' </summary>
    Public Property ComboCellListNoRunOver(ByVal rownum As Int32, ByVal colnum As Int32)
        Get
            ComboCellListNoRunOver = m_objDataGridView.Rows(rownum).Cells(colnum).Value
        End Get
        Set(value)
            Dim m_objDataTable As New DataTable
            Try
                m_objDataTable = m_objDataGridView.DataSource
                Dim m_comboCell As New DataGridViewComboBoxCell
                m_comboCell = m_objDataGridView.Rows(rownum).Cells(colnum)


                m_comboCell.Items.Add(value)

                Try
                    m_intCellValueWidthInPixel = GetStringLengthInPixel(value, m_objDataGridView.Font)
                    If Not m_intMaxCellWidthInPixel.Keys.Contains(colnum) Then
                        m_intMaxCellWidthInPixel.Add(colnum, m_intCellValueWidthInPixel)
                    End If

                    ' Only a strictly wider value replaces the sample, and a blank sample is never
                    ' overwritten on its own. If "Apple" (30 px) is measured first, the sample
                    ' stays blank until a wider value such as "Banana" (40 px) arrives.
                    ' SortedList's Item setter adds a missing key, so an unregistered column is
                    ' registered at that point.
                    If m_intMaxCellWidthInPixel.Item(colnum) < m_intCellValueWidthInPixel Then
                        m_strArraySpecialColumnsText.Item(colnum) = value
                        m_intMaxCellWidthInPixel.Item(colnum) = m_intCellValueWidthInPixel
                    End If

                Catch ex As Exception

                End Try


            Catch ex As Exception

            End Try

        End Set
    End Property

    ''' <summary>
    ''' For a combo cell the getter returns the index of the displayed text in its item list (−1 if
    ''' absent). For other cells it returns the raw value, and any failure yields DBNull. The setter
    ''' always writes the raw value, so with combo cells the getter and setter work on different
    ''' kinds of value.
    ''' </summary>
    Default Public Property Item(ByVal rownum As Int32, ByVal colnum As Int32)
        Get
            Try
                If m_objDataGridView.Rows(rownum).Cells(colnum).GetType().ToString() = "System.Windows.Forms.DataGridViewComboBoxCell" Then
                    Dim mobjComboCell As New DataGridViewComboBoxCell

                    mobjComboCell = m_objDataGridView.Rows(rownum).Cells(colnum)

                    Dim istrComboCellValue As String = CStr(m_objDataGridView.Rows(rownum).Cells(colnum).Value)
                    Item = mobjComboCell.Items.IndexOf(istrComboCellValue)

                Else
                    Item = m_objDataGridView.Rows(rownum).Cells(colnum).Value
                End If
            Catch ex As Exception
                ' change to stop reporting error to the user under the error lable
                Item = DBNull.Value
            End Try
        End Get
        Set(value)
            Try
                m_objDataGridView.Rows(rownum).Cells(colnum).Value = value
            Catch ex As Exception

            End Try

        End Set
    End Property


    ''' <summary>
    ''' Returns the live list itself, so changes made by a caller affect later ComboCellList
    ''' comparisons.
    ''' </summary>
    Public ReadOnly Property SpecialColumnsText() As SortedList(Of Int32, String)
        Get
            SpecialColumnsText = m_strArraySpecialColumnsText
        End Get
    End Property


    ''' <summary>
    ''' configure the table Data Grid and Caption.
    ''' </summary>
    ''' <param name="cap_height">In Pixel</param>
    ''' <param name="CaptionText">The caption of the grid</param>
    ''' <param name="CaptionBackColor">the back color of the header button</param>
    ''' <param name="CaptionForeColor">the text of the header text</param>
    ''' <remarks></remarks>
    Public Sub ConfigureTheGridCaption(ByVal cap_height As Int32, ByVal CaptionText As String, ByVal CaptionBackColor As Int32, ByVal CaptionForeColor As Int32)
        ' Places the caption directly above the grid, with the same left edge and width, after
        ' setting its text and colours.
        Dim pheight As Int32
        Dim pwidth As Int32

        Dim pleft As Int32
        Dim ptop As Int32
        Try


            Me.CaptionText = CaptionText
            ' Color.FromArgb with one Int32 reads alpha from the top byte: &HFF0000FF is opaque
            ' blue, while 255 has alpha 0 and is fully transparent.
            TheCaption.BackColor = Color.FromArgb(CaptionBackColor)
            TheCaption.ForeColor = Color.FromArgb(CaptionForeColor)

            pheight = cap_height
            Me.m_lableObjGridHeader.AutoSize = False

            pleft = Me.m_objDataGridView.Location.X
            ptop = Me.m_objDataGridView.Location.Y
            pwidth = Me.m_objDataGridView.Width

            Me.m_lableObjGridHeader.Height = pheight ' cap_height / 2
            Me.m_lableObjGridHeader.Width = pwidth
            Me.m_lableObjGridHeader.Location = New Drawing.Point(pleft, ptop - pheight)

            ' Turning on AutoSize lets the label take its text's preferred width to test whether
            ' the text fits. If it is wider than the grid, the height doubles to give two lines.
            ' Example: a grid 300 px wide at (10,100) with cap_height 20 gets a 20 px label at
            ' (10,80) when the text fits, or a 40 px label at (10,60) when it does not.
            Me.m_lableObjGridHeader.AutoSize = True
            If Me.m_lableObjGridHeader.Width > pwidth Then
                Me.m_lableObjGridHeader.AutoSize = False
                Me.m_lableObjGridHeader.Height = cap_height * 2
                Me.m_lableObjGridHeader.Width = pwidth
                Me.m_lableObjGridHeader.Location = New Drawing.Point(pleft, ptop - Me.m_lableObjGridHeader.Height)

            Else
                Me.m_lableObjGridHeader.AutoSize = False
                Me.m_lableObjGridHeader.Height = cap_height ' cap_height / 2
                Me.m_lableObjGridHeader.Width = pwidth
                Me.m_lableObjGridHeader.Location = New Drawing.Point(pleft, ptop - Me.m_lableObjGridHeader.Height)

            End If
            Me.m_lableObjGridHeader.TextAlign = ContentAlignment.MiddleCenter


            ' Only this overload makes the caption visible; the one-argument overload leaves
            ' visibility alone.
            Me.m_lableObjGridHeader.Visible = True
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Scratch result of the last MeasureString call.
    ''' </summary>
    Private m_objSize As New SizeF


    ''' <summary>
    ''' Get the Lenght in Pixel of a String
    ''' </summary>
    ''' <param name="TheString"></param>
    ''' <param name="TheStringFont"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetStringLengthInPixel(ByVal TheString As String, ByVal TheStringFont As Font) As Integer

        ' Measures on the caption label's Graphics, so a caption must be set. Errors are not
        ' caught here and reach the caller. The Single width returned below is rounded to the
        ' nearest Integer, with halves going to even: 44.5 gives 44, 45.5 gives 46.
        Using grhDC As Graphics = m_lableObjGridHeader.CreateGraphics
            m_objSize = grhDC.MeasureString(TheString, TheStringFont)
        End Using
        Return m_objSize.Width

    End Function

    ''' <summary>
    ''' Length in pixels of a string in the grid's own font.
    ''' </summary>
    Public Function GetStringLengthInPixel(ByVal TheString As String) As Short
        ' CShort throws OverflowException for widths above 32767.
        Return CShort(GetStringLengthInPixel(TheString, m_objDataGridView.Font))
    End Function

    ''' <summary>
    ''' Width in pixels the grid takes on screen.
    ''' </summary>
    Public Function ActualGridWidth() As Short
        ' Narrowed the same way, so a grid wider than 32767 px throws OverflowException.
        Return CShort(m_objDataGridView.Width)
    End Function

    ''' <summary>
    ''' configure the table Data Grid and Caption.
    ''' </summary>
    ''' <param name="cap_height">In Pixel</param>
    ''' <remarks></remarks>
    Public Sub ConfigureTheGridCaption(ByVal cap_height As Int32)
        ' Repositions the caption like the four-argument overload but leaves text, colours and
        ' visibility untouched.
        Dim pheight As Int32
        Dim pwidth As Int32
        Dim pleft As Int32
        Dim ptop As Int32
        Try

            pheight = cap_height
            Me.m_lableObjGridHeader.AutoSize = False

            pleft = Me.m_objDataGridView.Location.X
            ptop = Me.m_objDataGridView.Location.Y
            pwidth = Me.m_objDataGridView.Width

            Me.m_lableObjGridHeader.Height = pheight ' cap_height / 2
            Me.m_lableObjGridHeader.Width = pwidth
            Me.m_lableObjGridHeader.Location = New Drawing.Point(pleft, ptop - pheight)

            Me.m_lableObjGridHeader.AutoSize = True
            If Me.m_lableObjGridHeader.Width > pwidth Then
                Me.m_lableObjGridHeader.AutoSize = False
                Me.m_lableObjGridHeader.Height = cap_height * 2
                Me.m_lableObjGridHeader.Width = pwidth
                Me.m_lableObjGridHeader.Location = New Drawing.Point(pleft, ptop - Me.m_lableObjGridHeader.Height)

            Else
                Me.m_lableObjGridHeader.AutoSize = False
                Me.m_lableObjGridHeader.Height = cap_height ' cap_height / 2
                Me.m_lableObjGridHeader.Width = pwidth
                Me.m_lableObjGridHeader.Location = New Drawing.Point(pleft, ptop - Me.m_lableObjGridHeader.Height)

            End If
            Me.m_lableObjGridHeader.TextAlign = ContentAlignment.MiddleCenter


        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Set a row as a header one row
    ''' </summary>
    ''' <param name="row"></param>
    ''' <param name="column"></param>
    ''' <remarks></remarks>
    Public Sub SetRowAsHeader(ByVal row As Int32, ByVal column As Int32)
        ' Colours the whole row through RowColor and makes the row read-only. Centring, white text
        ' and bold apply only to the given column's cell, using a new bold font built from the
        ' grid font on each call.
        Try
            ' set it as one group member
            RowColor(row) = Color.MediumPurple
            ' make it read only
            TheDataGrid.Rows(row).ReadOnly = True
            ' make it centered and visible harder
            TheDataGrid.Rows(row).Cells(column).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            '' make it bold
            TheDataGrid.Rows(row).Cells(column).Style.ForeColor = Color.White
            TheDataGrid.Rows(row).Cells(column).Style.Font = New Font(TheDataGrid.Font, Drawing.FontStyle.Bold)
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Calculation the height of the data grid in pixel with respect on how many row inside, active where the scroll barr is
    ''' </summary>
    ''' <param name="num_of_rows"></param>
    ''' <param name="scroll_type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CalcGridHeight(ByVal num_of_rows As Int32, ByVal scroll_type As ScrollBars) As Integer
        ' Adds the heights of the first num_of_rows rows plus the column header, then 16 px when a
        ' horizontal bar is present. Example: three 22 px rows and a 23 px header give 89, or 105
        ' with Both. Asking for more rows than exist throws, and the partial row sum is returned
        ' without the header.
        Dim m_height As Int32 = 0
        Try

            For i As Int32 = 0 To num_of_rows - 1
                m_height += m_objDataGridView.Rows(i).Height
            Next
            ' adding the header ofr teh columns
            m_height += m_objDataGridView.ColumnHeadersHeight
            Select Case scroll_type
                Case ScrollBars.Both
                    Return m_height + 16
                Case ScrollBars.Horizontal
                    Return m_height + 16
                    ' no need to add so much spece if no Horizontal scrolling
                Case Else
                    Return m_height

            End Select
        Catch ex As Exception
            Return m_height
        End Try
    End Function


    ''' <summary>
    ''' Calculate the width of the grid in pixel with respect to a scroll bar in and num of columns inside
    ''' </summary>
    ''' <param name="num_of_cols"></param>
    ''' <param name="scroll_type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CalcGridWidth(ByVal num_of_cols As Int32, ByVal scroll_type As ScrollBars) As Integer
        ' Adds the widths of the first num_of_cols columns, then 18 px when a vertical bar is
        ' present. Example: columns of 100 and 80 with Vertical give 198. Row headers are not
        ' counted, and an out-of-range count returns the partial sum.
        Dim m_width As Int32 = 0
        Try
            For i As Int32 = 0 To num_of_cols - 1
                m_width += m_objDataGridView.Columns(i).Width
            Next

            Select Case scroll_type
                Case ScrollBars.Both
                    Return m_width + 18
                Case ScrollBars.Vertical
                    Return m_width + 18
                Case Else
                    Return m_width

            End Select
        Catch ex As Exception
            Return m_width

        End Try
    End Function

    ''' <summary>
    ''' Set the column to be sortable
    ''' </summary>
    ''' <param name="num_of_cols"></param>
    ''' <param name="allow_sort"></param>
    ''' <remarks></remarks>
    Public Sub Sortable(ByVal num_of_cols As Int32, ByVal allow_sort As DataGridViewColumnSortMode)
        ' Applies the sort mode to the first num_of_cols columns; a column that rejects it or does
        ' not exist is skipped.
        For i As Int32 = 0 To num_of_cols - 1

            Try
                m_objDataGridView.Columns(i).SortMode = allow_sort

            Catch ex As Exception

            End Try

        Next
    End Sub

    ''' <summary>
    ''' to remove a column from the grid
    ''' </summary>
    ''' <param name="ColumnIndex"></param>
    ''' <remarks></remarks>
    Public Sub RemoveColumn(ByVal ColumnIndex As Int32)

        ' Only the upper bound is checked, so a negative index still reaches RemoveAt, which
        ' throws. Later columns shift down one index while the special-column lists keep their old
        ' keys.
        If m_objDataGridView.Columns.Count > ColumnIndex Then
            m_objDataGridView.Columns.RemoveAt(ColumnIndex)
        End If

    End Sub

    ''' <summary>
    ''' to remove a column from the grid
    ''' </summary>
    ''' <param name="ColumnName"></param>
    ''' <remarks></remarks>
    Public Sub RemoveColumn(ByVal ColumnName As String)

        ' Matches the column's Name; an unknown name does nothing.
        If m_objDataGridView.Columns.Contains(ColumnName) Then
            m_objDataGridView.Columns.Remove(ColumnName)
        End If

    End Sub
End Class
