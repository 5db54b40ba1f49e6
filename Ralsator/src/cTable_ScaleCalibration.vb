' Defines two grid tables over four scale channels. ScaleTest shows each channel's layout name
' from a ScaleLayout object beside a raw A2D reading copied from conv_buf, in a read-only grid.
' ScaleCalibration keeps an offset and a factor per channel and copies them to and from conv_buf
' in table version 3. It shows them next to the layout name and writes validated edits back into
' its structure. Both classes take their ScaleLayout from the related objects in InitializeTable,
' which must run before the grid is filled, since every channel row or column indexes it.
Imports DalnoMex
Imports SolnoLio

Public Class ScaleTest
    Inherits cTable

    Private m_objScaleLayout As ScaleLayout
    ''' <summary>
    ''' Four raw readings, one per channel, shown in grid columns 1 to 4.
    ''' </summary>
    Private a_to_d() As UInt16 = New UInt16(3) {}


    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 90

        Me._ShowColumnsHeader = True
        Me.m_boolRefreshTable = True
    End Sub

    ''' <summary>
    ''' Keeps the last related object whose type name is ScaleLayout. Without one,
    ''' UpdateDataGridVer1 fails on its first channel column and reports the error in a message box.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Dim i As Integer
        Dim obj_name As String
        For i = 0 To _RelatedObjects.Count - 1
            obj_name = _RelatedObjects(i).GetType.Name()
            Select Case obj_name
                Case "ScaleLayout"
                    m_objScaleLayout = _RelatedObjects(i)
            End Select
        Next

    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Only version 1 is handled, and any other version leaves a_to_d unchanged.
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
        End Select
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim elem_size, elem_index As Integer
        Try
            elem_index = 0
            ' The counter steps by 2 while elem_index steps by 1, so a data size of 8 runs for 1,
            ' 3, 5 and 7 and fills all four entries. Errors are shown in a message box rather than
            ' raised.
            For elem_size = 1 To m_intTotalTableDataSize Step 2
                ElementConverter(conv_buf, a_to_d(elem_index), data_direction, elem_size)
                elem_index += 1
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ScaleTest::CopyDataVer1")
        End Try
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Select Case Table_Version
            Case 1
                PrepareGridForDisplay = DisplayDataGridVer1(dg_display)
            ' Other versions fall through and return the function's default of False.
            Case Else

        End Select
    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns(0).HeaderText = " "
        dg_display.TheDataGrid.ReadOnly = True
        Dim col_num As Integer
        For col_num = 1 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(col_num).HeaderText = "-- " & col_num & " --"
            dg_display.ColumnAlignment(col_num) = DataGridViewContentAlignment.MiddleCenter

        Next
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        ' Two rows (layout name, A2D reading) by five columns (labels plus four channels).
        m_intTableTotalColumns = 5
        m_intTableTotalRows = 2
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim col_index As Integer
        Try
            dg_table(0, 0) = Language("PP_Weight")
            dg_table(1, 0) = Language("PP_A2D")

            For col_index = 1 To (m_intTableTotalColumns - 1)
                ' Column c takes channel c-1, both for its layout name and for its reading.
                dg_table(0, col_index) = Language("PP_ScaleLayoutCombo_" & m_objScaleLayout(col_index - 1).ToString)
                dg_table(1, col_index) = a_to_d(col_index - 1)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ScaleTest::UpdateDataGridVer1")
        End Try
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)


    End Sub
End Class


''' <summary>
''' VBFixedArray(3) declares indexes 0 to 3, so there are four channels per array. The arrays exist
''' only after Initialize, which the constructor calls.
''' </summary>
Friend Structure ScaleCalibration_Struct
    <VBFixedArray(3)> Public Scale_Offset() As Int16
    <VBFixedArray(3)> Public Scale_Factor() As Single

    Public Sub Initialize()
        ReDim Scale_Offset(3)
        ReDim Scale_Factor(3)
    End Sub
End Structure
Public Class ScaleCalibration
    Inherits cPlatinumTable


    Private m_objScaleLayout As ScaleLayout
    Private scale_calibration As ScaleCalibration_Struct
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 17
        _ShowColumnsHeader = True
        ' Allocates the arrays before any CopyData or grid call touches them.
        scale_calibration.Initialize()
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Dim i As Integer
        Dim obj_name As String
        For i = 0 To _RelatedObjects.Count - 1
            obj_name = _RelatedObjects(i).GetType.Name()
            Select Case obj_name
                Case "ScaleLayout"
                    m_objScaleLayout = _RelatedObjects(i)
            End Select
        Next

    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Select Case Me.Table_Version
            Case 3
                CopyDataVer3(data_direction)


        End Select
    End Sub

    Private Sub CopyDataVer3(ByVal data_direction As DataDirection)

        Dim ch_index As Integer
        Dim elem_size As Integer = 1

        ' Offset and factor alternate per channel, starting with channel 0. Reading and writing
        ' share this one sequence, so the buffer layout follows it.
        For ch_index = 0 To 3
            ElementConverterA(conv_buf, scale_calibration.Scale_Offset(ch_index), data_direction, elem_size)
            ElementConverterA(conv_buf, scale_calibration.Scale_Factor(ch_index), data_direction, elem_size)
        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Select Case Me.Table_Version
            Case 3
                PrepareGridForDisplay = DisplayDataGridVer3(dg_display)
            Case Else

        End Select
    End Function

    Private Function DisplayDataGridVer3(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Channel")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Type")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_Factor")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("PP_Offset")

        Dim col_num As Integer
        For col_num = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(col_num) = DataGridViewContentAlignment.MiddleCenter

        Next
        ' Channel and type are never editable. Factor and offset also become read-only when
        ' m_boolPlatinumVersion301AndUp is set.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True
        If m_boolPlatinumVersion301AndUp Then
            dg_display.TheDataGrid.Columns(2).ReadOnly = True
            dg_display.TheDataGrid.Columns(3).ReadOnly = True
        End If
        dg_display.ColumnFormat(3) = "{0:0}"


        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        Select Case Me.Table_Version
            Case 3
                m_intTableTotalColumns = 4
                m_intTableTotalRows = 4

        End Select
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        Select Case Me.Table_Version
            Case 3
                UpdateDataGridVer3(dg_table)


        End Select
    End Sub


    Private Sub UpdateDataGridVer3(ByRef dg_table As DalnoMex.datagridTable)
        Dim frmt As String = "{0:0.000}"
        For row_index As Integer = 0 To m_intTableTotalRows - 1

            dg_table(row_index, 0) = row_index + 1
            dg_table(row_index, 1) = Language("PP_ScaleLayoutCombo_" & m_objScaleLayout(row_index).ToString)
            ' Layouts at or below EWES show the factor as a whole number and others with three
            ' decimals. The format is reset on every row, so one row's choice never carries to the
            ' next.
            If m_objScaleLayout(row_index) <= Installed_Scales.EWES Then frmt = "{0:0}" Else frmt = "{0:0.000}"
            Dim tmp As Object = scale_calibration.Scale_Factor(row_index)
            ' The pound view divides the stored factor by 2.2046, so 4.4092 shows as 2.000. The
            ' stored value is not changed.
            If WeightUnit = WeightUnits.lb Then tmp = tmp / 2.2046
            dg_table(row_index, 2) = String.Format(frmt, tmp)
            dg_table(row_index, 3) = scale_calibration.Scale_Offset(row_index)
        Next

        ' Snapshots the shown values, so validation can restore a cell to its last accepted value.
        UpdateHelpArray(dg_table)


    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Me.Table_Version
            Case 3
                UpdateStructVer3(dg_table, dg_display)
        End Select
    End Sub

    Private Sub UpdateStructVer3(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        ' The offset column is copied back. A factor is copied back only when its cell differs
        ' from the value shown for the stored factor, so unedited factors keep full precision.
        For row_index As Integer = 0 To m_intTableTotalRows - 1
            ' The offset cell converts to Int16. Validation keeps it within -32000 to 32000, which
            ' fits that type's range.
            scale_calibration.Scale_Offset(row_index) = dg_table(row_index, 3)
            Dim frmt As String = If(m_objScaleLayout(row_index) <= Installed_Scales.EWES, "{0:0}", "{0:0.000}")
            Dim shown As Object = scale_calibration.Scale_Factor(row_index)
            If WeightUnit = WeightUnits.lb Then shown = shown / 2.2046
            ' Example in pounds: a stored 4.4092 shows as 2.000, so an untouched cell matches and
            ' the factor stays 4.4092. Typing 2.5 stores 2.5 * 2.2046 = 5.5115.
            If dg_table(row_index, 2).ToString <> String.Format(frmt, shown) Then
                Dim new_factor As Single = CSng(dg_table(row_index, 2))
                If WeightUnit = WeightUnits.lb Then new_factor = CSng(new_factor * 2.2046)
                scale_calibration.Scale_Factor(row_index) = new_factor
            End If
        Next
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Select Case Me.Table_Version
            Case 3
                ValueValidationVer3(row_num, col_num, dg_table)
        End Select
    End Sub

    ''' <summary>
    ''' Rejected input restores the cell from help_array: an empty cell, a failed CheckMinus or
    ''' non-numeric text. The -32000 to 32000 range applies to every column passed in, factor
    ''' included. An accepted value also updates help_array, so a later restore returns it.
    ''' </summary>
    Private Sub ValueValidationVer3(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim temp, Min, Max As Object
        Min = 0
        Max = 0


        temp = dg_table(row_num, col_num)
        If dg_table(row_num, col_num).ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        If CheckMinus(temp) = False Or IsNumeric(temp) = False Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        Max = 32000
        Min = -32000

        If CheckMinMaxValue(temp, Min, Max) = True Then
            dg_table(row_num, col_num) = temp
            help_array(row_num, col_num) = dg_table(row_num, col_num)
        Else
            ' Out-of-range entries show the limits in a message, then revert.
            ShowMinMaxMsg(Language("PP_Message5"), Min, Max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        End If


    End Sub

End Class
