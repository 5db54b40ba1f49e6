' Maps the breeder bird-weight table between the controller buffer and a grid whose shape depends
' on the curve selector read from the program setup. In Full_Auto mode the grid shows two rows:
' the female and male automatic weights. In every other mode it shows 71 curve rows of day, female
' weight and male weight, with columns locked according to the mode. CopyData always moves both
' automatic values and the whole curve, whatever the mode. ConvertDataFromStructureToDataTable and
' UpdateStruct convert between stored and shown weights, and ValueValidation checks each edit
' against per-column ranges, falling back to help_array.
Imports SolnoLio
Imports PlatinumPro.cPlatinumProTable
Imports DalnoMex
Public Class BirdWeightBreeder
    Inherits cPlatinumProTable
    Public Weight As Weight_Struct
    ''' <summary>
    ''' Serves as the upper bound of the arrays and loops, so each curve has CURVE + 1 = 71 entries,
    ''' indices 0 to 70.
    ''' </summary>
    Public Const CURVE As Integer = 70 ' Max curve size
    Private m_enumCurveSelectorBre As CurveSelectorBre
    Public Property CurveSelectorBre() As CurveSelectorBre
        Get
            ' Reads the selector from the shared program setup object, so every method below
            ' switches on that setup value.
            Return MyBase.m_objProgramSetup.CurveSelectorBre
        End Get
        Set(ByVal Value As CurveSelectorBre)
            m_enumCurveSelectorBre = Value
        End Set
    End Property

    Sub New()
        m_intTableCommandID = 311
        Weight = New Weight_Struct
        enable_send_to = True
        Me._ShowColumnsHeader = True
        Me.m_boolReadTableSizeFromController = True ' Build table dynamic according to the number of weight
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Class Weight_Struct
        Public FemaleAuto As Single
        Public MaleAuto As Single
        Public CurveDay() As Int16
        Public FemaleWeight() As UShort
        Public MaleWeight() As UShort

        Sub New()
            ' ReDim takes the upper bound, giving 71 elements per array.
            ReDim Me.CurveDay(BirdWeightBreeder.CURVE)
            ReDim Me.FemaleWeight(BirdWeightBreeder.CURVE)
            ReDim Me.MaleWeight(BirdWeightBreeder.CURVE)
        End Sub

    End Class

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim num_of_bytes As Integer = 1

        ' Buffer layout: the two Single automatic weights, then, for each day 0 to 70, the day,
        ' female weight and male weight interleaved; the same sequence serves both directions.
        Utilities.ElementConverterA(conv_buf, Weight.FemaleAuto, data_direction, num_of_bytes)
        Utilities.ElementConverterA(conv_buf, Weight.MaleAuto, data_direction, num_of_bytes)
        For day As Integer = 0 To BirdWeightBreeder.CURVE
            Utilities.ElementConverterA(conv_buf, Weight.CurveDay(day), data_direction, num_of_bytes)
            Utilities.ElementConverterA(conv_buf, Weight.FemaleWeight(day), data_direction, num_of_bytes)
            Utilities.ElementConverterA(conv_buf, Weight.MaleWeight(day), data_direction, num_of_bytes)
        Next

    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' WeightUnit 0 shows weights with three decimals and any other unit with two; the day
        ' column is always a whole number.
        If WeightUnit = 0 Then
            dg_display.ColumnFormat(0) = "{0:0}"
            dg_display.ColumnFormat(1) = "{0:0.000}"
            dg_display.ColumnFormat(2) = "{0:0.000}"
        Else
            dg_display.ColumnFormat(0) = "{0:0}"
            dg_display.ColumnFormat(1) = "{0:0.00}"
            dg_display.ColumnFormat(2) = "{0:0.00}"
        End If
        Select Case CurveSelectorBre
            Case CurveSelectorBre.Full_Auto
                dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
                dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
                dg_display.TheDataGrid.Columns(0).ReadOnly = True
                dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_Description")
                dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PP_Value")
            Case Else
                dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
                dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
                dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
                dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_Day")
                dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("HotKeyBirdScaleBreeder0")
                dg_display.TheDataGrid.Columns(2).HeaderText = Language.Item("HotKeyBirdScaleBreeder1")

                ' Write_Female locks the day and female columns and leaves male editable;
                ' Write_Male locks all three; Copy_Male locks day and male; Copy_Female locks only
                ' the day; any other mode sets no read-only flag here.
                If CurveSelectorBre = CurveSelectorBre.Write_Female Then
                    dg_display.TheDataGrid.Columns(0).ReadOnly = True
                    dg_display.TheDataGrid.Columns(1).ReadOnly = True
                ElseIf CurveSelectorBre = CurveSelectorBre.Write_Male Then
                    dg_display.TheDataGrid.Columns(0).ReadOnly = True
                    dg_display.TheDataGrid.Columns(1).ReadOnly = True
                    dg_display.TheDataGrid.Columns(2).ReadOnly = True
                ElseIf CurveSelectorBre = CurveSelectorBre.Copy_Male Then
                    dg_display.TheDataGrid.Columns(0).ReadOnly = True
                    dg_display.TheDataGrid.Columns(2).ReadOnly = True
                ElseIf CurveSelectorBre = CurveSelectorBre.Copy_Female Then
                    dg_display.TheDataGrid.Columns(0).ReadOnly = True
                End If
        End Select
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        Select Case CurveSelectorBre
            Case CurveSelectorBre.Full_Auto
                ' Two rows of two columns: the female and male automatic weights beside their
                ' labels.
                m_intTableTotalRows = 2
                m_intTableTotalColumns = 2
            Case Else
                ' One row per curve index, 71 in all, with day, female and male columns.
                m_intTableTotalRows = CURVE + 1
                m_intTableTotalColumns = 3
        End Select
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Select Case CurveSelectorBre
            Case CurveSelectorBre.Full_Auto

                dg_table(0, 0) = Language.Item("BirdWeightFemaleAuto")
                dg_table(1, 0) = Language.Item("BirdWeightMaleAuto")
                dg_table(0, 1) = WeightToView(Weight.FemaleAuto)
                dg_table(1, 1) = WeightToView(Weight.MaleAuto)

            Case Else
                For i As Integer = 0 To CURVE
                    dg_table(i, 0) = Weight.CurveDay(i)
                    ' Curve weights are stored scaled by 1000, so a stored 2500 passes 2.5 to
                    ' WeightToView; the automatic values above are not scaled.
                    dg_table(i, 1) = WeightToView(Weight.FemaleWeight(i) / 1000)
                    dg_table(i, 2) = WeightToView(Weight.MaleWeight(i) / 1000)
                Next
        End Select

        ' Called after all cells are set, whichever mode filled them.
        Me.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Select Case CurveSelectorBre
            Case CurveSelectorBre.Full_Auto
                Weight.FemaleAuto = WeightToTransmit(dg_table(0, 1))
                Weight.MaleAuto = WeightToTransmit(dg_table(1, 1))
            Case Else
                For i As Integer = 0 To CURVE
                    ' The day is narrowed to Int16 on assignment.
                    Weight.CurveDay(i) = dg_table(i, 0)
                    ' Mirrors the display path: a shown 2.5 is multiplied to 2500 before
                    ' WeightToTransmit, and the result must fit a UShort, 0 to 65535.
                    Weight.FemaleWeight(i) = WeightToTransmit(dg_table(i, 1) * 1000)
                    Weight.MaleWeight(i) = WeightToTransmit(dg_table(i, 2) * 1000)
                Next
        End Select


    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_value As Object = 0
        Dim max_value As Object = 0
        Dim original_value As Object = dg_table(row_num, col_num)

        ' An emptied cell reverts to the last accepted value held in help_array, with no message.
        If dg_table(row_num, col_num).ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        ' Check minus
        If Utilities.CheckMinus(original_value) = False Or IsNumeric(original_value) = False Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        Select Case CurveSelectorBre
            Case CurveSelectorBre.Full_Auto
                min_value = 0
                ' The limit of 30 goes through WeightToView, so the bound is in the same unit the
                ' grid shows.
                max_value = WeightToView(30)
            Case Else
                Select Case col_num
                    Case 0
                        min_value = 0
                        ' Days range from 0 to 500, and the weight columns share the
                        ' automatic-weight limit.
                        max_value = 500
                    Case 1, 2
                        min_value = 0
                        max_value = WeightToView(30)
                End Select
        End Select
        ' An accepted value also becomes the new help_array entry, so a later rejection reverts to
        ' it rather than to the value first loaded.
        If Utilities.CheckMinMaxValue(original_value, min_value, max_value) Then
            dg_table(row_num, col_num) = original_value
            help_array(row_num, col_num) = dg_table(row_num, col_num)
        Else
            Utilities.ShowMinMaxMsg(Language.Item("PP_Message5"), min_value, max_value)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        End If
    End Sub
End Class
