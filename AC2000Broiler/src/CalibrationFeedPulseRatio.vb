' Holds one feed calibration factor that is moved as a single Single between the shared conversion
' buffer and the structure, and shows it in a read-only two-by-two grid whose wording depends on
' the feed method of a related Configuration object. InitializeTable must run first, because the
' display and grid-filling methods read FeedMethod from that Configuration. CopyData fills or
' empties the structure, and ConvertDataFromStructureToDataTable then puts its contents in the
' grid. Only table version 1 is handled.
Imports SolnoLio
Imports DalnoMex

Public Class CalibrationFeedPulseRatio
    Inherits cAC2000Table


#Region "Declarations"
    Structure Calib_FeedPulse_Struct
        Dim Feed_Factor As Single
    End Structure

    Private m_structFeed_factor As Calib_FeedPulse_Struct


    ''' <summary>
    ''' Compared against Configuration.FeedMethod; Time is implicitly 1, following Pulse = 0.
    ''' </summary>
    Private Enum Feed_Method
        Pulse = 0
        Time
    End Enum

    Private m_objConfiguration As Configuration
#End Region

#Region "Constructor"

    Public Sub New()
        m_intTableCommandID = AC_PCCommands.FeedRatio
    End Sub

#End Region

#Region "Initialization"

    ''' <summary>
    ''' Keeps the related object whose runtime type name is exactly Configuration; later grid and
    ''' display code dereferences it, so such an object must be among the related objects.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Dim obj_name As String

        For i As Integer = 0 To _RelatedObjects.Count - 1
            obj_name = _RelatedObjects(i).GetType().Name
            Select Case obj_name
                Case "Configuration"
                    m_objConfiguration = _RelatedObjects(i)
            End Select
        Next
    End Sub
#End Region

#Region "Copy Data"

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' The factor is the only value converted; bit_index starts at 1 and is handed to
    ''' ElementConverter with the buffer and byte order.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim bit_index As Integer = 1

        Utilities.ElementConverter(conv_buf, m_structFeed_factor.Feed_Factor, data_direction, bit_index, IsBigEndian)
    End Sub

#End Region

#Region "Display"

    ''' <summary>
    ''' For any version other than 1, nothing is set up and the function ends without Return, so it
    ''' gives False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If
    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        For c = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(c) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = " "
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("Ac2_CalibrationFeedPR_Col1").ToString

        dg_display.Item(0, 0) = Language("Ac2_CalibrationFeedPR_Row0").ToString
        dg_display.Item(1, 0) = Language("Ac2_CalibrationFeedPR_Row1").ToString

        ' Overwrites the label set just above only when the feed method is Time, so Pulse and any
        ' other value keep the default wording.
        If m_objConfiguration.FeedMethod = Feed_Method.Time Then
            dg_display.Item(1, 0) = Language("Ac2_CalibrationFeedPR_Row1_2").ToString
        End If

        dg_display.CellFormat(1, 1) = "{0:0.000}"
        Return True

    End Function
#End Region

#Region "Data Grid"
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        ' Any FeedMethod outside the two enum values shows the Error text instead of a method
        ' name.
        Select Case m_objConfiguration.FeedMethod
            Case Feed_Method.Pulse
                dg_table.Value(0, 1) = Language("Pulse_Test_Col_Header").ToString  ' "Test Pulse"
            Case Feed_Method.Time
                dg_table.Value(0, 1) = Language("Time").ToString    ' "Time"
            Case Else
                dg_table.Value(0, 1) = Language("Error").ToString   ' "Error"
        End Select

        dg_table.Value(1, 1) = m_structFeed_factor.Feed_Factor

        UpdateHelpArray(dg_table)

    End Sub

#End Region

#Region "Chart"
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim dt As New DataTable

        dt = dg_table.GetDataTable.Copy

        m_objChart = New ZalviNo.Chart(dt, form_title, file_path, TableCaption, 35, 0)

        m_objChart.Language = DirectCast(LangCollection, MyCol)
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True

        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        Return True
    End Function
#End Region

End Class
