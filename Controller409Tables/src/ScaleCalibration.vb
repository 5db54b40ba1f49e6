' Calibration table for command 17, holding an offset and a factor for each of four scale
' channels. CopyData moves them between the structure and the controller record, and the grid
' shows one row per channel, labelled with that channel's type from the ScaleLayout related
' object. InitializeTable must find that object before ConvertDataFromStructureToDataTable runs,
' because each row reads it. UpdateStruct writes back only the offsets, so factors keep the values
' last loaded by CopyData.
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex

Public Class ScaleCalibration : Inherits cPlatinumTable
    Private m_objScaleLayout As ScaleLayout
    Private scale_calibration As ScaleCalibration_Struct
    Public Sub New()
        m_intTableCommandID = 17
        _ShowColumnsHeader = True
        ' Array fields of a structure are Nothing until ReDim, so without this call CopyData and
        ' the grid methods would fail on the first index.
        scale_calibration.Initialize()
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        Dim i As Integer
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Matches by runtime type name, so only an object whose class is named exactly ScaleLayout
        ' is kept. If there are several, the last one wins, and if there are none the field stays
        ' Nothing.
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects.Item(i).GetType.Name
                Case "ScaleLayout"
                    m_objScaleLayout = _RelatedObjects.Item(i)
            End Select
        Next


    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        CopyDataVer(data_direction)
    End Sub

    Private Sub CopyDataVer(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer
        Dim point As Integer = 1

        ' The order of these calls is the binary layout, starting at offset 1: per channel, a
        ' two-byte Short offset and then a four-byte Single factor. Reordering them shifts every
        ' later field.
        For index = 0 To 3
            Utilities.ElementConverterA(conv_buf, scale_calibration.Scale_Offset(index), data_direction, point)
            Utilities.ElementConverterA(conv_buf, scale_calibration.Scale_Factor(index), data_direction, point)
        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return DisplayDataGridVer(dg_display)
    End Function

    Private Function DisplayDataGridVer(ByRef dg_display As datagridDisplay) As Boolean
        Dim I As Integer
        ' The whole grid is set read-only here, not just the columns below.
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Channel")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Type")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_Factor")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("PP_Offset")
        For I = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(I) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(I).ReadOnly = True
        Next
        dg_display.ColumnFormat(3) = "{0:0}"
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        m_intTableTotalRows = 4

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable) 'ver 3.15
        UpdateDataGridVer(dg_table)
    End Sub

    Private Sub UpdateDataGridVer(ByRef dg_table As datagridTable)
        Dim I As Integer
        Dim Value As Object
        Dim format As String = "{0:0}"
        For I = 0 To m_intTableTotalRows - 1
            dg_table(I, 0) = I + 1
            dg_table(I, 1) = Language("PP_ScaleLayoutCombo_" & m_objScaleLayout.Item(I).ToString)
            ' Codes 0 to 2 and FEED_SCALE show the factor with no decimals, and the silo codes 3
            ' to 6 show three. For example, factor 1.23456 shows as "1.235" on a FEED_BIN_1
            ' channel and as "1" on a FEED_SCALE channel.
            Select Case m_objScaleLayout.Item(I)
                Case 0 To 2, Installed_Scales.FEED_SCALE
                    format = "{0:0}"
                Case Else
                    format = "{0:0.000}"
            End Select
            Value = scale_calibration.Scale_Factor(I)
            ' In pounds the factor is divided by 2.2046, so a stored 2.2046 displays as 1. Column
            ' 2 then holds a formatted string, not a number.
            If (WeightUnit = WeightUnits.Lb) Then
                Value = Value / 2.2046
            End If
            dg_table(I, 2) = String.Format(format, Value)

            dg_table(I, 3) = scale_calibration.Scale_Offset(I)

        Next
        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        UpdateStructVer(dg_table, dg_display)

    End Sub

    Private Sub UpdateStructVer(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        Dim index As Integer

        For index = 0 To m_intTableTotalRows - 1
            ' Each cell is converted implicitly to Short. Validation keeps edited values within
            ' ±32000, which fits that type.
            scale_calibration.Scale_Offset(index) = dg_table(index, 3)
        Next
    End Sub


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ValueValidationVer(row_num, col_num, dg_table)
    End Sub


    Private Sub ValueValidationVer(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_value As Object = 0
        Dim max_value As Object = 0
        Dim ctrl_value As Object = dg_table(row_num, col_num)

        ' An empty cell reverts to the last accepted value before the numeric checks run.
        If dg_table(row_num, col_num).ToString = "" Then '3.01V
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If
        If Not Utilities.CheckMinus((ctrl_value)) Or Not IsNumeric(ctrl_value) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If
        max_value = 32000
        min_value = -32000
        ' An accepted value is written back and becomes the fallback that later rejected edits
        ' revert to.
        If Utilities.CheckMinMaxValue(ctrl_value, min_value, max_value) Then
            dg_table(row_num, col_num) = ctrl_value
            help_array(row_num, col_num) = dg_table(row_num, col_num)
        Else
            Utilities.ShowMinMaxMsg(Language("PP_Message5"), min_value, max_value)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        End If
    End Sub


    Structure ScaleCalibration_Struct
        Dim Scale_Offset() As Short 'Offset value of the scale,two byte
        Dim Scale_Factor() As Single 'Span value of the scale,four byte float
        Public Sub Initialize()
            ReDim Scale_Offset(3)
            ReDim Scale_Factor(3)
        End Sub
    End Structure

End Class
