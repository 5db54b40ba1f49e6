' Maps the broiler bird-weight table between the controller buffer and a two-column grid whose
' rows and editability follow the ScaleModeBro property. Full_Auto mode shows a single automatic
' weight. Every other mode shows 71 curve rows of day and weight, and the curve is editable only
' in Weight_Subtraction_Add. CopyData always moves the automatic weight and the whole curve.
' ConvertDataFromStructureToDataTable and UpdateStruct convert between stored and shown weights,
' and ValueValidation checks edits against per-column ranges, falling back to help_array.
Imports SolnoLio
Imports PlatinumPro.cPlatinumProTable
Imports DalnoMex
Public Class BirdWeightBroiler
    Inherits cPlatinumProTable
    Public Weight As Weight_Struct
    Public Const CURVE As Integer = 70 ' Max curve size
    Private m_enumScaleModeBro As ScaleModeBro
    ''' <summary>
    ''' The mode is kept in a local field, so callers must set it before SetRowsAndColsNum and the
    ''' grid methods run, since all of them switch on it.
    ''' </summary>
    Public Property ScaleModeBro As ScaleModeBro
        Get
            Return m_enumScaleModeBro
        End Get
        Set(ByVal Value As ScaleModeBro)
            m_enumScaleModeBro = Value
        End Set
    End Property

    Sub New()
        m_intTableCommandID = 308
        Weight = New Weight_Struct
        enable_send_to = True
        Me.m_boolReadTableSizeFromController = True ' Build table dynamic according to the number of weight
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Class Weight_Struct
        Public Weight As Single
        Public CurveDay() As UShort
        Public CurveWeight() As UShort

        Sub New()
            ' An upper bound of 70 gives 71 entries per array.
            ReDim Me.CurveDay(BirdWeightBroiler.CURVE)
            ReDim Me.CurveWeight(BirdWeightBroiler.CURVE)
        End Sub

    End Class

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim num_of_bytes As Integer = 1

        ' Layout: the Single automatic weight, then day and weight pairs for days 0 to 70; the
        ' same sequence serves both directions.
        Utilities.ElementConverterA(conv_buf, Weight.Weight, data_direction, num_of_bytes)
        For day As Integer = 0 To BirdWeightBroiler.CURVE
            Utilities.ElementConverterA(conv_buf, Weight.CurveDay(day), data_direction, num_of_bytes)
            Utilities.ElementConverterA(conv_buf, Weight.CurveWeight(day), data_direction, num_of_bytes)
        Next

    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If WeightUnit = 0 Then
            ' Only the weight column gets a format: three decimals for WeightUnit 0, two
            ' otherwise.
            dg_display.ColumnFormat(1) = "{0:0.000}"
        Else
            dg_display.ColumnFormat(1) = "{0:0.00}"
        End If
        Select Case m_enumScaleModeBro
            Case ScaleModeBro.Full_Auto
                dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_Description")
                dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PP_Value")
                dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
                dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
                dg_display.TheDataGrid.Columns(0).ReadOnly = True
            ' In this curve mode the weight column stays editable and only the day column is
            ' locked.
            Case ScaleModeBro.Weight_Subtraction_Add
                dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
                dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
                dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_Day")
                dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PP_Weight")
                dg_display.TheDataGrid.Columns(0).ReadOnly = True
            Case Else
                dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
                dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
                dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_Day")
                dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PP_Weight")
                ' Any other mode makes the whole grid read-only.
                dg_display.TheDataGrid.ReadOnly = True
        End Select

        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        Select Case m_enumScaleModeBro
            Case ScaleModeBro.Full_Auto
                ' One row: a label and the automatic weight.
                m_intTableTotalRows = 1
            Case Else
                m_intTableTotalRows = CURVE + 1
        End Select
        m_intTableTotalColumns = 2
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Select Case m_enumScaleModeBro
            Case ScaleModeBro.Full_Auto

                dg_table(0, 0) = Language.Item("BirdScaleWeightAuto")
                dg_table(0, 1) = WeightToView(Weight.Weight)
            Case Else
                For i As Integer = 0 To CURVE
                    dg_table(i, 0) = Weight.CurveDay(i)
                    ' Stored curve weights are 1000 times the value given to WeightToView, so a
                    ' stored 1500 is shown as WeightToView(1.5).
                    dg_table(i, 1) = WeightToView(Weight.CurveWeight(i) / 1000)
                Next
        End Select

        Me.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Select Case m_enumScaleModeBro
            Case ScaleModeBro.Full_Auto
                Weight.Weight = WeightToTransmit(dg_table(0, 1))
            Case Else
                For i As Integer = 0 To CURVE
                    Weight.CurveDay(i) = dg_table(i, 0)
                    ' The grid weight is multiplied by 1000 before WeightToTransmit, and the
                    ' result must fit a UShort; the day above is narrowed to UShort too.
                    Weight.CurveWeight(i) = WeightToTransmit(dg_table(i, 1) * 1000)
                Next
        End Select

    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_value As Object = 0
        Dim max_value As Object = 0
        Dim original_value As Object = dg_table(row_num, col_num)

        ' An emptied cell reverts to help_array silently.
        If dg_table(row_num, col_num).ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        ' Check minus
        If Utilities.CheckMinus(original_value) = False Or IsNumeric(original_value) = False Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        Select Case m_enumScaleModeBro
            Case ScaleModeBro.Full_Auto
                min_value = 0
                max_value = WeightToView(30)
            Case Else
                Select Case col_num
                    Case 0
                        min_value = 0
                        ' Broiler days are limited to 0 through 150.
                        max_value = 150
                    Case 1
                        min_value = 0
                        ' The limit of 30 passes through WeightToView so it matches the displayed
                        ' unit.
                        max_value = WeightToView(30)
                End Select
        End Select
        ' On success the value becomes the new help_array baseline; on failure the message shows
        ' the bounds and the cell reverts.
        If Utilities.CheckMinMaxValue(original_value, min_value, max_value) Then
            dg_table(row_num, col_num) = original_value
            help_array(row_num, col_num) = dg_table(row_num, col_num)
        Else
            Utilities.ShowMinMaxMsg(Language.Item("PP_Message5"), min_value, max_value)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        End If
    End Sub
End Class
