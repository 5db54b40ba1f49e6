' Shows the controller's scales summary as a read-only grid of three rows and five columns, plus a
' one-cell lower grid. CopyData moves the binary block between conv_buf and m_structHK.
' ConvertDataFromStructureToDataTable turns that structure into grid text, and
' PrepareGridForDisplay sets alignment and headers. Both display methods finish in UpdateDownGrid,
' which works on the object last built by the DownGridProperties getter.
Imports DalnoMex
Imports System.Windows.Forms

Public Class HK_Scales
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' Mirrors the binary block. New(Scales) gives BirdRef one slot per scale and the other arrays
    ''' one extra slot, which feeds the third grid row.
    ''' </summary>
    Private Structure HK_Scales_Struct
        Dim AllowFeed As Byte
        Dim BirdRef() As UInt16
        Dim BirdAvg() As UInt16
        Dim LastWeight() As UInt16
        Dim WeighCount() As UInt16

        Sub New(ByVal Scales As Integer)
            ReDim BirdRef(Scales - 1)
            ReDim BirdAvg(Scales)
            ReDim LastWeight(Scales)
            ReDim WeighCount(Scales)
        End Sub
    End Structure

    ''' <summary>
    ''' Loops that run to TOTAL_SCALES inclusive also reach that extra third entry.
    ''' </summary>
    Const TOTAL_SCALES As Byte = 2

    Dim m_structHK As HK_Scales_Struct

    Dim m_objDownGridProperties As GridProperties

    Public Overrides ReadOnly Property DownGridProperties() As GridProperties
        Get
            ' A new object is built and stored on every read, so UpdateDownGrid always sees the
            ' latest instance.
            m_objDownGridProperties = New GridProperties

            m_objDownGridProperties.TotalColumns = m_objDtForDownGrid.Columns.Count
            m_objDownGridProperties.TotalRows = m_objDtForDownGrid.Rows.Count
            m_objDownGridProperties.ColumnsAlignment = New List(Of DataGridViewContentAlignment)
            m_objDownGridProperties.ColumnsAlignment.Add(DataGridViewContentAlignment.MiddleCenter)

            m_objDownGridProperties.Data = m_objDtForDownGrid

            Return m_objDownGridProperties
        End Get
    End Property


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    ''' <summary>
    ''' Creates the data structure that the table shows
    ''' </summary>
    ''' <param name="data_direction">The direction that the data should be copied to</param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Its value is not kept; it only steps over the byte that follows AllowFeed.
        Dim byte_dummy As Byte
        Dim x As Integer
        ' Conversion starts at position 1 of conv_buf, and y carries the position from call to
        ' call, so the call order below is the block layout.
        Dim y As Integer = 1

        ElementConverterA(conv_buf, m_structHK.AllowFeed, data_direction, y)

        ElementConverterA(conv_buf, byte_dummy, data_direction, y)


        ' BirdRef has only TOTAL_SCALES entries, so this loop stops one short of the three loops
        ' that follow.
        For x = 0 To TOTAL_SCALES - 1
            ElementConverterA(conv_buf, m_structHK.BirdRef(x), data_direction, y)
        Next

        For x = 0 To TOTAL_SCALES
            ElementConverterA(conv_buf, m_structHK.BirdAvg(x), data_direction, y)
        Next

        For x = 0 To TOTAL_SCALES
            ElementConverterA(conv_buf, m_structHK.LastWeight(x), data_direction, y)
        Next

        For x = 0 To TOTAL_SCALES
            ElementConverterA(conv_buf, m_structHK.WeighCount(x), data_direction, y)
        Next

    End Sub

    ''' <summary>
    ''' Updates datagrid display properties (such as columns width)
    ''' </summary>
    ''' <param name="dg_display">The data grid to display on</param>
    ''' <returns>True for success, false otherwise</returns>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(4) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.ColumnHeadersHeight = 27

        ' Column 0 holds the row labels, and it gets a header only in MIXED mode.
        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        If m_enumScaleMode = ScaleMode.MIXED Then
            dg_display.TheDataGrid.Columns(0).HeaderText = Language("Scales")
        End If

        dg_display.TheDataGrid.Columns(1).HeaderText = Language("HK_ScalesAndFeedAvg")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("HK_ScalesAndFeedRef")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("HK_ScalesAndFeedLast")
        dg_display.TheDataGrid.Columns(4).HeaderText = Language("HK_ScalesAndFeedNo")

        ' Passing False refreshes the lower grid's data without invoking the update callback.
        UpdateDownGrid(False)

        Return True
    End Function

    ''' <summary>
    ''' There are three rows: scale 1, scale 2 and an average row. The five columns are label,
    ''' average, reference, last weight and weigh count.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intTableTotalRows = 3
    End Sub



    ''' <summary>
    ''' Converting the table structure to a datatable that is ready to be 
    ''' displayed on the datagrid in the window
    ''' </summary>
    ''' <param name="dg_table">The data table, ready to be diplayed or printed</param>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim x As Integer

        ' Rows default to the scale numbers, SEXED mode relabels them female and male, and the
        ' third row is always the average row.
        dg_table(0, 0, -1) = "1"
        dg_table(1, 0, -1) = "2"

        If m_enumScaleMode = ScaleMode.SEXED Then
            dg_table(0, 0, -1) = Language.Item("PP_BIRD_INVENTORY_female")
            dg_table(1, 0, -1) = Language.Item("PP_BIRD_INVENTORY_male")
        End If

       
        dg_table(2, 0, -1) = Language.Item("HK_ScalesAndFeedAvg")

        ' Index 2 is the average row. Weights are divided by 1000 before display, so a BirdAvg of
        ' 2350 reaches WeightToView as 2.35. The guard skips the reference cell there, because
        ' BirdRef has no third entry.
        For x = 0 To TOTAL_SCALES
            dg_table(x, 1, -1) = WeightToView(m_structHK.BirdAvg(x) / 1000, False)
            If x < TOTAL_SCALES Then dg_table(x, 2, -1) = WeightToView(m_structHK.BirdRef(x) / 1000, False)
            dg_table(x, 3, -1) = WeightToView(m_structHK.LastWeight(x) / 1000, False)
            dg_table(x, 4, -1) = m_structHK.WeighCount(x)
        Next

        ' Row 4 at datagrid
        m_objDtForDownGrid.Rows(0)(0) = Language.Item("PP_Active") & " : " & Language.Item("PP_Yes_No" & m_structHK.AllowFeed.ToString)

        ' The lower cell now reads "Active :" plus the yes/no text keyed by AllowFeed, for example
        ' "PP_Yes_No1".
        UpdateDownGrid(True)
    End Sub

    ''' <summary>
    ''' Does nothing while the properties object has no Data yet.
    ''' </summary>
    Private Sub UpdateDownGrid(Optional ByVal UpdateGrid As Boolean = True)
        If Not IsNothing(m_objDownGridProperties.Data) Then
            m_objDownGridProperties.Data = m_objDtForDownGrid
            If UpdateGrid Then m_objUpdateLowerGridMethod.Invoke(m_objDownGridProperties)
        End If
    End Sub
End Class
