' Fills a read-only grid of 9 rows and 5 columns with bird scale readings and feed bin data.
' InitializeTable finds the GlobalSetting among the related objects. Its ScaleMode sets the
' top-left heading in PrepareGridForDisplay and chooses whether UpdateDataGridS or UpdateDataGridM
' fills the scale rows, so InitializeTable has to run before either. Rows 0 and 6 are blue heading
' rows, rows 1-3 hold the scale figures and rows 7-8 hold the two feed bins, which both fill paths
' finish through UpdateFeedBin.
Imports System
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex
Imports System.Drawing


Public Class HK_BirdScales
    Inherits HotKeys
    ''' <summary>
    ''' Set by InitializeTable from the related objects and read for ScaleMode by both the heading
    ''' code and the data fill.
    ''' </summary>
    Private _GlobalSetting As GlobalSetting

    Public Sub New()
        ' Column headers are off here because grid rows 0 and 6 act as the heading rows.
        _ShowColumnsHeader = False
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Related objects are matched by runtime type name, so if several GlobalSetting objects
        ' are passed, the last one wins.
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "GlobalSetting"
                    _GlobalSetting = _RelatedObjects(i)
            End Select
        Next
        m_strUpperInfoLabelText = Language("PP_FeedBin")
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        For i = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        dg_display.TheDataGrid.ReadOnly = True

        ' TheDataGrid.Item takes the column first and the row second, so these writes fill heading
        ' row 0 across all five columns, whereas dg_table in the fill code is indexed row first.
        If _GlobalSetting.ScaleMode = 0 Then 'Single
            dg_display.TheDataGrid.Item(0, 0).Value = Language("Menu_Item_4")
        Else
            dg_display.TheDataGrid.Item(0, 0).Value = ""
        End If
        dg_display.TheDataGrid.Item(1, 0).Value = Language("HK_ScalesAndFeedAvg")
        dg_display.TheDataGrid.Item(2, 0).Value = Language("HK_ScalesAndFeedRef")
        dg_display.TheDataGrid.Item(3, 0).Value = Language("HK_ScalesAndFeedLast")
        dg_display.TheDataGrid.Item(4, 0).Value = Language("HK_ScalesAndFeedNo")

        ' The row 6 headings line up with the feed bin columns that UpdateFeedBin writes into rows
        ' 7 and 8.
        dg_display.TheDataGrid.Item(0, 6).Value = Language("PP_FeedBin")
        dg_display.TheDataGrid.Item(1, 6).Value = Language("Status")
        dg_display.TheDataGrid.Item(2, 6).Value = Language("PP_Weight")
        dg_display.TheDataGrid.Item(3, 6).Value = Language("HK_ScalesAndFeedA2D")
        dg_display.TheDataGrid.Item(4, 6).Value = Language("HK_ScalesAndFeedZero")

        dg_display.RowColor(0) = Color.Blue
        dg_display.RowColor(6) = Color.Blue
        For i = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Item(i, 0).Style.ForeColor = Color.White
            dg_display.TheDataGrid.Item(i, 6).Style.ForeColor = Color.White
        Next
        dg_display.TheDataGrid.ColumnHeadersHeight = 27

        ' Runs last and only picks Label2 from the form given through SetForm, so that form should
        ' be set before the grid is displayed.
        DisplayDownGrid()
        Return True
    End Function
    Private hot_key_form As New Form()
    Public Property SetForm() As Form
        Get
            Return hot_key_form
        End Get
        Set(ByVal value As Form)
            hot_key_form = value
        End Set
    End Property
    Private lbl As New Label()
    Private grid As New DataGridView()
    Private _useHotkeyFlag As Boolean = True
    Private doggrid As New DataGridView()

    Private Sub DisplayDownGrid()
        ' Controls looks the label up by name; if the form has no control called Label2, lbl
        ' becomes Nothing.
        lbl = hot_key_form.Controls("Label2")
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        ' Row 0 is a heading, rows 1-3 are scales, rows 4-5 are not written by the fill code, row
        ' 6 is a heading and rows 7-8 are feed bins.
        m_intTableTotalRows = 9
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If _GlobalSetting.ScaleMode = 0 Then 'Single
            UpdateDataGridS(dg_table)
        Else
            UpdateDataGridM(dg_table)
        End If

    End Sub

    Private Sub UpdateDataGridS(ByRef dg_table As datagridTable)
        Dim format As String = ""
        ' Single mode labels the rows 1, 2 and an average row, while multi mode uses female and
        ' male labels instead.
        dg_table(1, 0) = "1"
        dg_table(2, 0) = "2"
        dg_table(3, 0) = Language("HK_ScalesAndFeedAvg")
        ' Kilograms show three decimals and pounds two; any other unit leaves format empty, and
        ' String.Format with an empty format returns an empty string, so those cells come out
        ' blank.
        If weight_unit = DalnoMex.WeightUnits.Kilogram Then
            format = "{0:0.000}"
        ElseIf weight_unit = DalnoMex.WeightUnits.Pound Then
            format = "{0:0.00}"
        End If
        For i = 0 To 2
            ' Stored weights are divided by 1000 before conversion, so a BirdAverage of 2500
            ' reaches WeightToViewNoFormat as 2.5 and is then shown with the unit's decimal
            ' places.
            dg_table(i + 1, 1) = String.Format(format, WeightToViewNoFormat(BirdAverage(i) / 1000))

            dg_table(i + 1, 3) = String.Format(format, WeightToViewNoFormat(BirdLast(i) / 1000))
            dg_table(i + 1, 4) = BirdCount(i)
        Next i
        ' Only the two scale rows get a reference weight; the average row 3 is not given one.
        For i = 0 To 1
            dg_table(i + 1, 2) = String.Format(format, WeightToViewNoFormat(BirdRef(i) / 1000))
        Next i
        UpdateFeedBin(dg_table)
    End Sub
    Private Sub UpdateDataGridM(ByRef dg_table As datagridTable)
        Dim format As String = ""
        dg_table(1, 0) = Language("PP_BIRD_INVENTORY_female")
        dg_table(2, 0) = Language("PP_BIRD_INVENTORY_male")
        dg_table(3, 0) = Language("HK_ScalesAndFeedAvg")
        If weight_unit = DalnoMex.WeightUnits.Kilogram Then
            format = "{0:0.000}"
        ElseIf weight_unit = DalnoMex.WeightUnits.Pound Then
            format = "{0:0.00}"
        End If
        For i = 0 To 2
            ' The layout matches the single path, but weights go through WeightToView with False
            ' instead of WeightToViewNoFormat.
            dg_table(i + 1, 1) = String.Format(format, WeightToView(BirdAverage(i) / 1000, False))
            dg_table(i + 1, 3) = String.Format(format, WeightToView(BirdLast(i) / 1000, False))
            dg_table(i + 1, 4) = BirdCount(i)
        Next i
        For i = 0 To 1
            dg_table(i + 1, 2) = String.Format(format, WeightToView(BirdRef(i) / 1000, False))
        Next i

        UpdateFeedBin(dg_table)
    End Sub
    Private Sub UpdateFeedBin(ByRef dg_table As datagridTable)
        For i = 0 To 1
            dg_table(7 + i, 0) = i + 1
            ' Me(i) is turned into text and parsed as a SiloStatusHk name or number, and the
            ' member name then serves as the Language key; text that is neither makes Enum.Parse
            ' throw.
            dg_table(7 + i, 1) = Language(System.Enum.Parse(GetType(modConsts.SiloStatusHk),
                                                           CStr(Me(i))).ToString)
            ' Bin weight is shown as a whole number, so a converted 1234.6 shows as 1235.
            dg_table(7 + i, 2) = String.Format("{0:0}", CSng(WeightToView(CSng(SiloWeight(i)), False)))
            dg_table(7 + i, 3) = SiloA2D(i)
            dg_table(7 + i, 4) = SiloZero(i)
        Next i
    End Sub

    ''' <summary>
    ''' Does nothing; the grid is set read-only in PrepareGridForDisplay, so no edits come back from
    ''' it.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    ''' <summary>
    ''' Also empty, since a read-only grid gives no cell values to check.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub
End Class
