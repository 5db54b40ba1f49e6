' Edits two per-scale calibration factors together with the two reference values owned by a
' related CalibrationScalesRef table, shown as three columns: scale number, factor and reference.
' CopyData moves only the factors through the conversion buffer; the references are read from and
' written straight into the other object's array. Versions 1 and 2 share one buffer layout but
' scale the factor differently, so the grid-filling, UpdateStruct and ValueValidation code must
' agree on that scaling.
Imports SolnoLio
Imports DalnoMex

Public Class CalibrationScalesFactor
    Inherits cAC2000Table
#Region "Declarations"

    ''' <summary>
    ''' Two elements, indices 0 and 1, matching the two grid rows from SetRowsAndColsNum and the two
    ''' Scale_Ref entries.
    ''' </summary>
    Dim m_sngScaleFactor(1) As Single
    Private m_objCalibrationScalesRef As CalibrationScalesRef

#End Region

#Region "Constructor"

    Public Sub New()
        m_intTableCommandID = AC_PCCommands.CalibrationScaleFactor
    End Sub

#End Region

#Region "Initialization"

    ''' <summary>
    ''' Finds the CalibrationScalesRef object by exact type name; the grid and update code reads and
    ''' writes its Scale_Ref array, so it must be supplied.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Dim obj_name As String

        For i As Integer = 0 To _RelatedObjects.Count - 1
            obj_name = _RelatedObjects(i).GetType().Name
            Select Case obj_name
                Case "CalibrationScalesRef"
                    m_objCalibrationScalesRef = _RelatedObjects(i)
            End Select
        Next
    End Sub
#End Region

#Region "Copy Data"

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Versions 1 and 2 use the same layout, with both factors as Singles in index order; only
        ' their grid scaling differs.
        If Table_Version <= 2 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim bit_index As Integer = 1

        For i As Integer = 0 To m_sngScaleFactor.Length - 1
            Utilities.ElementConverter(conv_buf, m_sngScaleFactor(i), data_direction, bit_index, IsBigEndian)
        Next
    End Sub

#End Region

#Region "Display"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        If Table_Version <= 2 Then
            Return DisplayDataGridVer1(dg_display)
        End If

    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.TheDataGrid.ReadOnly = True
        For c = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(c) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("Scale")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("Ac2_CalibrationScaleFactor_Col1")

        dg_display.TheDataGrid.Columns(2).HeaderText = Language("Ac2_CalibrationScaleFactor_Col2")

        dg_display.ColumnFormat(0) = "{0:0}"
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnFormat(1) = "{0:0}"
        dg_display.ColumnFormat(2) = "{0:0.000}"

        Return True
    End Function

#End Region

#Region "Data Grid"

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        ElseIf Table_Version = 2 Then
            UpdateDataGridVer2(dg_table)
        End If


    End Sub

    ''' <summary>
    ''' Version 1 shows the factor times 10000 and the reference divided by 1000, so a factor of 0.5
    ''' shows as 5000 and a reference of 1500 shows as 1.5.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table.Value(i, 0) = i + 1
            dg_table.Value(i, 1) = m_sngScaleFactor(i) * 10000
            dg_table.Value(i, 2) = m_objCalibrationScalesRef.ScaleRef_Struct.Scale_Ref(i) / 1000
        Next

        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Version 2 shows the factor unscaled; the reference column is scaled as in version 1.
    ''' </summary>
    Private Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table.Value(i, 0) = i + 1
            dg_table.Value(i, 1) = m_sngScaleFactor(i)
            dg_table.Value(i, 2) = m_objCalibrationScalesRef.ScaleRef_Struct.Scale_Ref(i) / 1000
        Next

        UpdateHelpArray(dg_table)
    End Sub

#End Region

#Region "Update Structure"

    ''' <summary>
    ''' Also writes into the CalibrationScalesRef object's array, so editing a reference here
    ''' changes what that table's CopyData converts.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        ElseIf Table_Version = 2 Then
            UpdateStructVer2(dg_table, dg_display)
        End If

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' The cell goes through UInt16 first, so fractional input is rounded to a whole number
            ' before the division: 5000 becomes 0.5, and 5000.6 becomes 5001, then 0.5001.
            m_sngScaleFactor(i) = CType(dg_table.Value(i, 1), UInt16) / 10000
            ' The grid value is multiplied back by 1000, so 1.5 is stored as 1500; the 32.768 cap
            ' in ValueValidation keeps the product at most 32768, inside UInt16.
            m_objCalibrationScalesRef.ScaleRef_Struct.Scale_Ref(i) = dg_table.Value(i, 2) * 1000
        Next
    End Sub

    Private Sub UpdateStructVer2(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' Version 2 stores the rounded whole number directly, so the factor can only hold
            ' integers.
            m_sngScaleFactor(i) = CType(dg_table.Value(i, 1), UInt16)
            m_objCalibrationScalesRef.ScaleRef_Struct.Scale_Ref(i) = dg_table.Value(i, 2) * 1000
        Next
    End Sub

#End Region

#Region "Value validation"

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min As Object = 0
        Dim max As Object = 0
        Dim new_val As Object = dg_table.Value(row_num, col_num)
        Dim result As Boolean

        ' Or evaluates both checks; if either fails, the cell reverts to the last accepted value
        ' in help_array without a message.
        If Not Utilities.CheckMinus(new_val) Or Not IsNumeric(new_val) Then
            dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case col_num
            Case 0
                min = 1
                max = 2
            Case 1
                min = 0
                ' Version 1 allows up to 30000, which is a factor of 3.0 after division by 10000;
                ' version 2 allows up to 10000.
                If Table_Version = 1 Then
                    max = 30000
                Else
                    max = 10000
                End If
            Case 2
                min = 0
                max = 32.768
        End Select

        result = Utilities.CheckMinMaxValue(new_val, min, max)

        If result = False Then
            Utilities.ShowMinMaxMsg(Language("Ac2_Msg0"), min, max)
            dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Only accepted values become the fallback used for later reverts.
        help_array(row_num, col_num) = new_val

    End Sub

#End Region


#Region "Chart"
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim dt As New DataTable

        dt = dg_table.GetDataTable.Copy

        m_objChart = New ZalviNo.Chart(dt, form_title, file_path, TableCaption, 33, 0)

        m_objChart.Language = DirectCast(LangCollection, MyCol)
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True

        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        Return True
    End Function
#End Region


End Class
