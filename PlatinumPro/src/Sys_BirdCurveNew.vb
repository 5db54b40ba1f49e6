' Holds a single bird-curve weight offset, sent under table command 218, and shows it in a one-row
' grid. How the offset is stored depends on m_intMemoryVersion. Versions 1 to 23 keep it as
' WeightToTransmit returns it. Any other version keeps it scaled by 1000, and in calibration scale
' mode it shows as not active, locks the grid and stores 0. Display, update and validation all
' branch on the same version test.
Imports DalnoMex

Public Class Sys_BirdCurveNew
    Inherits cPlatinumProTable
    Private Offset As Single

    Public Property Offset_BirdCurve As Single
        Get
            Return Offset
        End Get
        Set(ByVal Value As Single)
            Offset = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 218

        _ShowColumnsHeader = False

        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim i As Integer = 1
        Utilities.ElementConverterA(conv_buf, Offset, data_direction, i)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' WeightUnit 0 is kilograms and shows three decimals; any other unit shows two.
        If m_objProgramSetup.WeightUnit = 0 Then
            ' kg
            dg_display.CellFormat(0, 1) = "{0:0.000}" ' Offset
        Else
            dg_display.CellFormat(0, 1) = "{0:0.00}"  ' Offset
        End If

        ' Locking the whole grid in calibration matches the not-active text that
        ' ConvertDataFromStructureToDataTable shows for these versions.
        If m_intMemoryVersion >= 24 Then
            If m_objProgramSetup.ScaleModeBro = ScaleModeBro.Calibration Then
                dg_display.TheDataGrid.ReadOnly = True
            End If
        End If

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 1
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' Case Else also covers version 0, not only versions 24 and above.
        Select Case m_intMemoryVersion

            Case 1 To 23
                dg_table(0, 0) = Language("Sys_BirdCurveOffset")
                dg_table.AddData(WeightToView(Offset, False), 0, 1)
            Case Else
                If m_objProgramSetup.ScaleModeBro = ScaleModeBro.Calibration Then
                    dg_table(0, 0) = Language("SetNotActive")
                    dg_table(0, 1) = Language("PP_na")
                Else
                    dg_table(0, 0) = Language("Sys_BirdCurveOffset")
                    ' The stored value is divided by 1000 before conversion, so a stored 500 is
                    ' shown from 0.5.
                    dg_table.AddData(WeightToView(Offset / 1000, False), 0, 1)
                End If

        End Select


        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case m_intMemoryVersion
            Case 1 To 23
                Offset = WeightToTransmit(dg_table(0, 1))
            Case Else
                If m_objProgramSetup.ScaleModeBro = ScaleModeBro.Calibration Then
                    ' In calibration the cell text is ignored and 0 is stored.
                    Offset = 0
                Else
                    ' This reverses the display scaling: an entry of 0.5 is passed on as 500.
                    Offset = WeightToTransmit(dg_table(0, 1) * 1000)
                End If
        End Select

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_value = 0
        Dim max_value = 0
        Dim value = dg_table(row_num, col_num)

        ' An empty cell reverts to the last accepted value without a message.
        If value.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        Else

            ' Limits are ±1 for versions 1 to 23 and ±2 otherwise, converted into display units by
            ' WeightToView.
            If m_intMemoryVersion >= 1 And m_intMemoryVersion <= 23 Then
                min_value = WeightToView(-1, False)
                max_value = WeightToView(1, False)
            Else
                min_value = WeightToView(-2, False)
                max_value = WeightToView(2, False)
            End If

            ' An out-of-range entry shows the limits and reverts to the last accepted value.
            If Not Utilities.CheckMinMaxValue(value, min_value, max_value) Then
                Utilities.ShowMinMaxMsg(Language("PP_Message5"), min_value, max_value)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

        End If

        ' update the help array only if there were no errors
        help_array(row_num, col_num) = value
    End Sub

End Class
