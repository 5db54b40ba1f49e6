' Holds calibration data for four scales, each an offset and a calibration value, and moves it
' between the shared conversion buffer and a four-row grid. Every step acts only when
' Table_Version is 6. The grid shows each scale's number, its layout label, the calibration
' formatted by layout and weight unit, and the offset. Only the offset can be edited, and each
' edit passes through ValueValidation before UpdateStruct writes it back. The ScaleLayout related
' object must be found in InitializeTable before the grid is built, because both display methods
' index it per row.
Option Explicit On

Imports DalnoMex


Public Class ScaleCalibration
    Inherits SolnoLio.cTable

    Dim scale_layout As ScaleLayout
    ''' <summary>
    ''' The array has four entries, indexes 0 to 3, one per grid row.
    ''' </summary>
    Dim Scale_Calib(3) As ScaleCalibration_Struct
    Private m_objSiloConst As SiloConst

#Region "Public Function"

    Public Sub New()
        MyBase.New()

        'Table Identification Number  13
        m_intTableCommandID = 19

        ' Indicaties if to show unit Identifier and serial number in the table caption
        _ShowColumnsHeader = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        For i As Int32 = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "SiloConst"
                    m_objSiloConst = CType(_RelatedObjects(i), SiloConst)
                Case "ScaleLayout"
                    scale_layout = CType(_RelatedObjects(i), ScaleLayout)
            End Select
        Next
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Enter here the code for copying from/to a byte() array

        If Table_Version = 6 Then
            CopyDataVer6(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer6(ByVal data_direction As DalnoMex.DataDirection)
        Dim str_index As Integer = 1

        ' The buffer layout is offset then calibration for scale 0, then the same pair for scales
        ' 1 to 3. The order of these calls fixes how bytes are read and written in both
        ' directions.
        For j As Integer = 0 To 3
            Utilities.ElementConverter(conv_buf, Scale_Calib(j).offset, data_direction, str_index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, Scale_Calib(j).Scale_Calibration, data_direction, str_index, IsBigEndian)
        Next
    End Sub

    ''' <summary>
    ''' For any version other than 6 no Return runs, so the function yields False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 6 Then
            Return DisplayDataGridVer6(dg_display)
        End If
    End Function

    Private Function DisplayDataGridVer6(ByRef dg_display As datagridDisplay) As Boolean
        '' Prepare the Table columns for display
        For i As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns.Item(i).HeaderText = CStr(Language("PPE_Scale_Calibration" & i))
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleLeft
        ' Columns 0 to 2 are read-only, so only the offset column can take input.
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
        dg_display.TheDataGrid.Columns.Item(1).ReadOnly = True
        dg_display.TheDataGrid.Columns.Item(2).ReadOnly = True

        For i As Int32 = 0 To m_intTableTotalRows - 1
            ' Layouts 3 and 4 show calibration to three decimals and lock the offset cell; every
            ' other layout shows whole numbers and leaves the offset editable.
            If scale_layout(i) = 3 Or scale_layout(i) = 4 Then
                dg_display.CellFormat(i, 2) = "{0:0.000}"
                dg_display.TheDataGrid.Rows(i).Cells(3).ReadOnly = True
            Else
                dg_display.CellFormat(i, 2) = "{0:0}"
                dg_display.TheDataGrid.Rows(i).Cells(3).ReadOnly = False
            End If
        Next

        dg_display.ColumnFormat(3) = "{0:0}"

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 6 Then
            m_intTableTotalColumns = 4
            m_intTableTotalRows = 4
        End If
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 6 Then
            UpdateDataGridVer6(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer6(ByRef dg_table As datagridTable)

        'Scale_Calibration
        '------------

        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table(i, 0, -1) = i + 1
            ' The layout value picks the language key, so layout 3 reads PPE_Scale_Combo3.
            dg_table(i, 1, -1) = Language("PPE_Scale_Combo" & scale_layout(i))
            If scale_layout(i) = 3 Or scale_layout(i) = 4 Then 'lbs-0.1lbs | kg-0.05kg
                If Me.WeightUnit = WeightUnits.kg Then 'kg
                    dg_table(i, 2, -1) = String.Format("{0:0.000}", Scale_Calib(i).Scale_Calibration)
                Else
                    ' Non-kg display divides by 2.2046. A stored 100 shows as 45.360 here and as
                    ' 45 in the whole-number branch.
                    dg_table(i, 2, -1) = String.Format("{0:0.000}", Scale_Calib(i).Scale_Calibration / 2.2046)
                End If
            Else                                                'lbs-1lb | kg-0.5kg
                If Me.WeightUnit = WeightUnits.kg Then 'kg
                    dg_table(i, 2, -1) = String.Format("{0:0}", Scale_Calib(i).Scale_Calibration)
                Else
                    dg_table(i, 2, -1) = String.Format("{0:0}", Scale_Calib(i).Scale_Calibration / 2.2046)
                End If
            End If
            dg_table(i, 3, -1) = Scale_Calib(i).offset
        Next

        ' Snapshots the shown values into help_array, which ValueValidation uses to restore a cell
        ' after bad input.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 6 Then
            UpdateStructVer6(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer6(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' Only the offset goes back into the structure; the calibration column is never read back.
        ' CShort rounds, so an entry of 12.6 stores 13.
        For i As Int32 = 0 To m_intTableTotalRows - 1
            Scale_Calib(i).offset = CShort(CSng(dg_table(i, 3, -1)))
        Next
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Int32, ByVal col_num As Int32, ByRef dg_table As datagridTable)
        'Check if the value entered is valid
        If Table_Version = 6 Then
            ValueValidationVer6(row_num, col_num, dg_table)
        End If
    End Sub

    Private Sub ValueValidationVer6(ByVal row_num As Int32, ByVal col_num As Int32, ByRef dg_table As datagridTable)
        Dim MaxVal As Object
        Dim MinVal As Object
        Dim value As Object

        MinVal = 0
        MaxVal = 0
        value = dg_table(row_num, col_num, -1)

        ' Empty input restores the last accepted value rather than storing zero.
        If dg_table(row_num, col_num, -1).ToString = "" Then 'Old value
            dg_table(row_num, col_num, -1) = Me.help_array(row_num, col_num)
            Exit Sub
        End If

        ' A value that fails CheckMinus or is not numeric is also reverted to the help_array
        ' value.
        If Utilities.CheckMinus(value) = False Or Not (IsNumeric(value)) Then
            dg_table(row_num, col_num, -1) = Me.help_array(row_num, col_num)
            Exit Sub
        End If

        ' The limits of plus or minus 32000 fit inside the Short range of -32768 to 32767, so
        ' CShort in UpdateStructVer6 does not overflow on an accepted value.
        MaxVal = 32000              'scale calibration max val
        MinVal = -32000             'scale calibration min val

        If Utilities.CheckMinMaxValue(value, MinVal, MaxVal) Then
            dg_table(row_num, col_num, -1) = value
            ' Recording the accepted value means a later rejected edit reverts to this one, not to
            ' the value first loaded.
            Me.help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
        Else
            Utilities.ShowMinMaxMsg(Me.Language("PPE_Message3"), MinVal, MaxVal)
            dg_table(row_num, col_num, -1) = Me.help_array(row_num, col_num)
            Exit Sub
        End If

    End Sub

    Private Function CheckFeedBinVal(ByVal feed_bin_num As Byte) As Boolean
        Dim active As Boolean = False


        Return active
    End Function

#End Region

End Class
