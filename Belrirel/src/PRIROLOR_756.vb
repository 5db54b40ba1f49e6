' Two service tables are defined here: FeedCalibration edits two feed records, each a unit
' selector and an amount, and WindDirCalibration edits one wind-direction offset shown beside the
' current reading of a related WeatherOut object. Both follow the same path: CopyData moves fields
' between conv_buf and private storage, and ConvertDataFromStructureToDataTable fills the grid.
' ValueValidation then checks each edited cell against help_array, and UpdateStruct writes grid
' values back. Every public override dispatches on Table_Version, with FeedCalibration handling
' version 6 and WindDirCalibration version 1. Other versions change nothing, and
' PrepareGridForDisplay then returns False, the default for a Boolean function.
Option Explicit On
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex
''' <summary>
''' <para>
''' This table is a list of row</para>
''' </summary>
Public Class FeedCalibration
Inherits cTable

    Public Sub New()
        m_intTableCommandID = 57
        _ShowColumnsHeader = False
        m_strTableName = "Menu_7_4P"
    End Sub

#Region "  Structure  "
    ''' <summary>
    ''' Two records: index 0 feeds grid rows 0 and 2, and index 1 feeds rows 1 and 3.
    ''' </summary>
    Private feed_calib(1) As FeedCalibration_Struct


#End Region

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case Me.Table_Version
            Case 6
                Me.CopyDataVer6(data_direction)
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Fields go record by record as System, Dummy, Amount, so the call order fixes the buffer
    ''' layout; Dummy is transferred but never shown or edited, yet its place in the sequence
    ''' decides where each Amount falls.
    ''' </summary>
    Private Sub CopyDataVer6(ByVal data_direction As DataDirection)
        Dim ind As Integer
        ind = 1
        For i As Integer = 0 To 1
            ElementConverter(conv_buf, feed_calib(i).System, data_direction, ind, Me.IsBigEndian)
            ElementConverter(conv_buf, feed_calib(i).Dummy, data_direction, ind, Me.IsBigEndian)
            ElementConverter(conv_buf, feed_calib(i).Amount, data_direction, ind, Me.IsBigEndian)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Select Case Me.Table_Version
            Case 6
                Return Me.DisplayDataGridVer6(dg_display)

            Case Else
        End Select
    End Function

    Private Function DisplayDataGridVer6(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        ' Rows 0 and 1 of column 1 become drop-downs for the two System values, while rows 2 and 3
        ' stay text cells formatted to three decimals.
        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell

        ' Both combo entries are assigned to each drop-down cell in the order 0 then 1, the same
        ' key suffixes UpdateDataGridVer6 builds from System.
        dg_display.ComboCellList(0, 1) = Me.Language("Service_Feed_Combo0")
        dg_display.ComboCellList(0, 1) = Me.Language("Service_Feed_Combo1")

        dg_display.ComboCellList(1, 1) = Me.Language("Service_Feed_Combo0")
        dg_display.ComboCellList(1, 1) = Me.Language("Service_Feed_Combo1")

        dg_display.CellFormat(2, 1) = "{0:0.000}"
        dg_display.CellFormat(3, 1) = "{0:0.000}"

        ' Column 0 holds labels only, so it is locked against editing.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True


        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        Select Case Me.Table_Version
            Case 6
                m_intTableTotalRows = 4
                m_intTableTotalColumns = 2
            Case Else
        End Select
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Select Case Me.Table_Version
            Case 6
                Me.UpdateDataGridVer6(dg_table)
            Case Else
        End Select

    End Sub

    Private Sub UpdateDataGridVer6(ByRef dg_table As datagridTable)

        dg_table.AddData(Me.Language("PPE_Servic_Feed0"), 0, 0)

        dg_table.AddData(Me.Language("PPE_Servic_Feed1"), 1, 0)

        ' Each amount row's label depends on its record's System: 0 gives the pulse wording and
        ' any other value the per-minute wording, so System 1 on record 0 labels row 2 with the
        ' Feed3 text and the minute unit.
        If feed_calib(0).System = 0 Then

            dg_table.AddData(Me.Language("PPE_Servic_Feed2") & " " & Me.Language("PPE_Servic_Feed_Pulse"), 2, 0)

        Else

            dg_table.AddData(Me.Language("PPE_Servic_Feed3") & " " & Me.Language("PPE_Servic_Feed_Minute"), 2, 0)

        End If

        If feed_calib(1).System = 0 Then

            dg_table.AddData(Me.Language("PPE_Servic_Feed2") & " " & Me.Language("PPE_Servic_Feed_Pulse"), 3, 0)

        Else

            dg_table.AddData(Me.Language("PPE_Servic_Feed3") & " " & Me.Language("PPE_Servic_Feed_Minute"), 3, 0)

        End If


        ' The combo text is chosen by appending System to the key, so System 0 shows the Combo0
        ' entry and System 1 the Combo1 entry.
        dg_table(0, 1) = Me.Language("Service_Feed_Combo" & feed_calib(0).System)
        dg_table(1, 1) = Me.Language("Service_Feed_Combo" & feed_calib(1).System)

        ' Amounts pass through WeightToViewNoFormat for display and are shown with three decimals,
        ' matching the cell format set in DisplayDataGridVer6.
        dg_table(2, 1) = String.Format("{0:0.000}", Me.WeightToViewNoFormat(feed_calib(0).Amount))
        dg_table(3, 1) = String.Format("{0:0.000}", Me.WeightToViewNoFormat(feed_calib(1).Amount))


        Me.UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Select Case Me.Table_Version
            Case 6
                Me.UpdateStructVer6(dg_table, dg_display)
            Case Else
        End Select

    End Sub

    Private Sub UpdateStructVer6(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)


        ' System is taken from dg_display, the combo cell's value, rather than from the text shown
        ' in dg_table.
        feed_calib(0).System = dg_display(0, 1)
        feed_calib(1).System = dg_display(1, 1)


        ' WeightToTransmit converts the edited grid amount back into the stored form that CopyData
        ' sends.
        feed_calib(0).Amount = Me.WeightToTransmit(dg_table(2, 1))
        feed_calib(1).Amount = Me.WeightToTransmit(dg_table(3, 1))


    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case Me.Table_Version
            Case 6
                ValueValidationVer6(row_num, col_num, dg_table)
            Case Else

        End Select
    End Sub
    ''' <summary>
    ''' help_array holds the last accepted value for each cell, and any rejected edit is replaced
    ''' from it.
    ''' </summary>
    Private Sub ValueValidationVer6(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim min_val As Object = 0
        Dim max_val As Object = 0
        Dim val As Object

        val = dg_table(row_num, col_num)

        Select Case row_num

            ' Rows 0 and 1 are combo cells and skip all checks.
            Case 0, 1
                Exit Sub

            Case Else

                ' An empty cell, or one that fails CheckMinus or IsNumeric, silently gets back its
                ' previous value from help_array.
                If (val.ToString = "") Then
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If

                '--------------------------------------------------------------------------------------------------------
                If Not CheckMinus(val) Or Not IsNumeric(val) Then
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If

        End Select

        ' Amount rows accept 0 to 999.999: entering 1000 shows the range message and reverts,
        ' while 12.5 is kept and stored in help_array.
        Select Case row_num
            Case 2, 3
                min_val = 0
                max_val = 999.999

        End Select

        If CheckMinMaxValue(val, min_val, max_val) = False Then
            ShowMinMaxMsg(Me.Language("PPE_Message3"), min_val, max_val)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = val
        End If

    End Sub

End Class

''' <summary>
''' 7. 5P
''' </summary>
Public Class WindDirCalibration
    Inherits cTable

    ''' <summary>
    ''' The whole table is this single Short calibration value.
    ''' </summary>
    Private wind_calib As Short

    ''' <summary>
    ''' Set by InitializeTable; UpdateDataGridVer1 reads WindDirection from it, so it must be found
    ''' before the grid is filled.
    ''' </summary>
    Private m_objWeatherOut As WeatherOut

    Public Sub New()
        m_intTableCommandID = 26

        _ShowColumnsHeader = True
        m_strTableName = "Menu_7_5P"
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        Dim i As Integer
        Dim type_name As String

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Related objects are matched by runtime type name; with several WeatherOut objects the
        ' last one is kept, and with none the field stays Nothing.
        For i = 0 To _RelatedObjects.Count - 1

            type_name = _RelatedObjects.Item(i).GetType.Name

            Select Case type_name
                Case "WeatherOut"
                    Me.m_objWeatherOut = _RelatedObjects.Item(i)
            End Select

        Next i

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case Me.Table_Version
            Case 1
                Me.CopyDataVer1(data_direction)
            Case Else
        End Select
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim ind As Integer
        ind = 1
        ' The only value in the table is read or written starting at position 1 of conv_buf.
        ElementConverter(conv_buf, wind_calib, data_direction, ind, Me.IsBigEndian)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Select Case Me.Table_Version
            Case 1
                Return Me.DisplayDataGridVer1(dg_display)

            Case Else
        End Select
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.TheDataGrid.Columns(1).HeaderText = Me.Language("PPE_Service_Wind_Head0")
        dg_display.TheDataGrid.Columns(2).HeaderText = Me.Language("PPE_Service_Wind_Head1")


        ' Only column 1, the calibration, is editable; column 2 shows the current reading.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(2).ReadOnly = True

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        Select Case Me.Table_Version
            Case 1
                m_intTableTotalColumns = 3
                m_intTableTotalRows = 1
            Case Else
        End Select
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Select Case Me.Table_Version
            Case 1
                Me.UpdateDataGridVer1(dg_table)
            Case Else
        End Select

    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        dg_table(0, 0) = Me.Language("PPE_Service_Wind")

        dg_table(0, 1) = wind_calib

        ' A WindDirection of -1 is shown as "- - -" instead of a number.
        If Me.m_objWeatherOut.WindDirection = -1 Then
            dg_table(0, 2) = "- - -"
        Else
            dg_table(0, 2) = Me.m_objWeatherOut.WindDirection
        End If

        Me.UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Select Case Me.Table_Version
            Case 1
                Me.UpdateStructVer1(dg_table, dg_display)
            Case Else
        End Select

    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        ' The edited cell is converted implicitly into the Short field.
        wind_calib = dg_table(0, 1)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case Me.Table_Version
            Case 1
                ValueValidationVer1(row_num, col_num, dg_table)
            Case Else

        End Select
    End Sub
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val As Object = 0
        Dim max_val As Object = 0
        Dim val As Object

        val = dg_table(row_num, col_num)

        ' Empty or non-numeric input reverts to the last accepted value without any message.
        If (val.ToString = "") Or Not IsNumeric(val) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Offsets from -360 to 360 are accepted: 400 shows the message and reverts, while -90 is
        ' kept in help_array.
        min_val = -360
        max_val = 360
        If CheckMinMaxValue(val, min_val, max_val) = False Then
            ShowMinMaxMsg(Me.Language("PPE_Message3"), min_val, max_val)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = val
        End If
    End Sub

End Class
