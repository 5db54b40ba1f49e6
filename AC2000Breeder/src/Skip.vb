Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio
Imports AC2000_Broiler

''' <summary>
''' Skip flags for each day of the feed cycle: one row, with a label column followed by one column
''' per cycle day.
''' </summary>
Public Class Skip
    Inherits cTable

    ''' <summary>
    ''' Feed Cycle object
    ''' </summary>
    ''' <remarks></remarks>
    Private m_objFeedCycle As FeedCycle

    ''' <summary>
    ''' Initializes the table
    ''' </summary>
    ''' <param name="TablePreferncesSet">Table preferences object, can be null</param>
    ''' <param name="RelatedObjects">List of related objects</param>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The _RelatedObjects list searched below belongs to the base class, so this call comes
        ' first.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Search for the feed cycle object in the related objects list
        For i As Integer = 0 To _RelatedObjects.Count - 1

            ' Matches by type name only, so the last FeedCycle in the list wins. If none is found,
            ' m_objFeedCycle stays Nothing and CycleDay and SetRowsAndColsNum throw.
            Select Case _RelatedObjects.Item(i).GetType.Name

                Case "FeedCycle"

                    m_objFeedCycle = _RelatedObjects.Item(i)

            End Select

        Next

    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' The command ID is passed to the base read call to select this table.
        m_intTableCommandID = 15
        m_strTableName = "Feed Cycle"
    End Sub


    ''' <summary>
    ''' returns the actual cycle day
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CycleDay() As Integer
        Get
            Return m_objFeedCycle.CycleDay
        End Get
    End Property


    ''' <summary>
    ''' Seven bytes, indices 0 to 6, so at most seven cycle days fit.
    ''' </summary>
    Dim _Cycle(6) As Byte

    ''' <summary>
    ''' Copy table data from byte array to structure and vise versa
    ''' </summary>
    ''' <param name="data_direction"> data direction DataToStruct (receiving data) , or StructToData (sending data)</param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer = 1

        For i As Integer = 0 To _Cycle.Length - 1
            ' One byte per cycle day, read from buffer position 1 onwards.
            Utilities.ElementConverter(conv_buf, _Cycle(i), data_direction, index, Me.IsBigEndian)
        Next


    End Sub


    ''' <summary>
    ''' Prepares the datagrid for data display
    ''' </summary>
    ''' <param name="dg_display"> to set the DataGrid Columns Header etc</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        ' For any other version the function returns its default, False.
        If Table_Version = 1 Then Return DisplayDataGridVer1(dg_display)
    End Function


    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        ' Column 0 holds the row label and is not editable.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft

        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("Cycle")

        For i As Integer = 1 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            ' Day headers are 1-based, matching columns 1 to CycleDay.
            dg_display.TheDataGrid.Columns(i).HeaderText = i
        Next

        Return True

    End Function

    ''' <summary>
    ''' Sets the Rows number, Columns number
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()

        MyBase.m_intTableTotalRows = 1
        ' Adds one column for the label. Cycle day 7 gives 8 columns, and CycleDay must not exceed
        ' 7, because columns map to _Cycle(0) to _Cycle(6).
        MyBase.m_intTableTotalColumns = m_objFeedCycle.CycleDay + 1

    End Sub


    ''' <summary>
    ''' Converts the data structure to DataTable
    ''' </summary>
    ''' <param name="dg_table">DataTable</param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then UpdateDataGridVer1(dg_table)
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

        dg_table.Item(0, 0) = Language.Item("Status")

        For i As Integer = 1 To m_intTableTotalColumns - 1
            ' Column i holds the flag _Cycle(i - 1).
            dg_table.Item(0, i) = _Cycle(i - 1)
        Next

        ' Records the shown values so that ValueValidation can restore a rejected entry.
        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Updates the data structure of this table.<BR></BR>
    ''' need to be implemented by the table class
    ''' </summary>
    ''' <param name="dg_table">The DataTable to be converted</param>
    ''' <param name="dg_display">An object that holds the DataGrid and his style</param>
    ''' <param name="AbortTransmit">A flag that tells if there is a problem with 
    ''' the data in the table so the send all data will be aborted if it is true</param>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, _
    Optional ByRef AbortTransmit As Boolean = False)


        If Table_Version = 1 Then UpdateStructVer1(dg_table, dg_display)


    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        For i As Integer = 1 To m_intTableTotalColumns - 1
            ' Val returns a Double, which converts to Byte with rounding. A value outside 0 to 255
            ' throws OverflowException.
            _Cycle(i - 1) = Val(dg_table.Item(0, i))
        Next

    End Sub

    ''' <summary>
    ''' Validates the new value is within the Min and Max range<BR></BR>
    ''' need to be implemented by the table class
    ''' </summary>
    ''' <param name="row_num"> the row position in the DataTable (and the DataGrid)</param>
    ''' <param name="col_num"> The column position in the DataTable (and the DataGrid)</param>
    ''' <param name="dg_table">The DataTable that holds the value to check</param>
    ''' <remarks></remarks>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, _
       ByRef dg_table As datagridTable)
        ' Each day is a flag limited to 0 or 1.
        Dim min As Object = 0
        Dim max As Object = 1

        Dim new_val As Object = dg_table.Item(row_num, col_num)
        ' Entries that fail CheckMinus or are not numeric revert to the last accepted value
        ' without a message. Or does not short-circuit, so both checks run.
        If Not Utilities.CheckMinus(new_val) Or Not IsNumeric(new_val) Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
        ElseIf Not Utilities.CheckMinMaxValue(new_val, min, max) Then
            ' An out-of-range entry shows the allowed range and is then reverted.
            Utilities.ShowMinMaxMsg(Language.Item("Ac2_Msg0"), min, max)
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
        Else
            ' The accepted value becomes the new restore point.
            help_array(row_num, col_num) = new_val
        End If
    End Sub

End Class
