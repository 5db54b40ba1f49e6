
''' <summary>
''' Flock table of the broiler model, command ID 21: the growth day in column 1 of its one row.
''' </summary>
Public Class FlockBroiler
    Inherits cRSC2Table

    Public Sub New()
        m_intTableCommandID = 21
        _ShowColumnsHeader = False
        ' The byte size of the fields CopyData converts.
        m_intTotalTableDataSize = 2
    End Sub
    Protected m_intGrowthDay As Int16

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim DataSize As Integer = 1
        Utilities.ElementConverter(conv_buf, m_intGrowthDay, data_direction, DataSize, IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnWidth(0) = 150
        dg_display.ColumnWidth(1) = 250
        dg_display(0, 0) = Language("RSC2_GrowthDay")
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Try
            dg_table.AddData(m_intGrowthDay, 0, 1)
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Flock::ConvertDataFromStructureToDataTable")
        End Try
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            m_intGrowthDay = dg_display(0, 1)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Flock::UpdateStruct")
        End Try
    End Sub
    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        Dim CurValue As Object = dg_table(row_num, col_num)
        Try
            ' Only the growth day cell is checked; an empty, non-numeric or out-of-range value gets back the last accepted one.
            If col_num = 1 And row_num = 0 Then
                If Not IsNumeric(CurValue) Then
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                ElseIf Utilities.CheckMinMaxValue(CurValue, 0, 999) Then
                    help_array(row_num, col_num) = CurValue
                Else
                    Utilities.ShowMinMaxMsg(Language("PP_Message5"), 0, 999)
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Flock::ValueValidation")
        End Try
    End Sub
End Class
''' <summary>
''' Flock table of the two-scale models, command ID 21: the growth day, then what each scale
''' weighs (an eScaleType byte per scale, chosen from the female and male entries of the model).
''' </summary>
Public Class FlockBreeder
    Inherits FlockBroiler

    ''' <summary>
    ''' The female entry of the model's scale types; the male one follows it.
    ''' </summary>
    Protected m_byteFirstScaleType As Byte = MainScreen.eScaleType.BreF
    Protected m_byteScaleType1 As Byte
    Protected m_byteScaleType2 As Byte

    Public Sub New()
        m_intTotalTableDataSize = 4
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim DataSize As Integer = 1
        Utilities.ElementConverter(conv_buf, m_intGrowthDay, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_byteScaleType1, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_byteScaleType2, data_direction, DataSize, IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        MyBase.PrepareGridForDisplay(dg_display)
        dg_display(1, 0) = Language("RSC2_Scale1")
        dg_display(2, 0) = Language("RSC2_Scale2")
        For row As Integer = 1 To 2
            dg_display.CellPresentation(row, 1) = New DataGridViewComboBoxCell
            dg_display.ComboCellList(row, 1) = Language("RSC2_ScaleType" & m_byteFirstScaleType)
            dg_display.ComboCellList(row, 1) = Language("RSC2_ScaleType" & (m_byteFirstScaleType + 1))
        Next
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 3
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Try
            dg_table.AddData(m_intGrowthDay, 0, 1)
            dg_table.AddData(Language("RSC2_ScaleType" & m_byteScaleType1), 1, 1)
            dg_table.AddData(Language("RSC2_ScaleType" & m_byteScaleType2), 2, 1)
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Flock::ConvertDataFromStructureToDataTable")
        End Try
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        MyBase.UpdateStruct(dg_table, dg_display, AbortTransmit)
        Try
            ' A drop-down cell gives the index of its entry: 0 female, 1 male.
            m_byteScaleType1 = m_byteFirstScaleType + dg_display(1, 1)
            m_byteScaleType2 = m_byteFirstScaleType + dg_display(2, 1)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Flock::UpdateStruct")
        End Try
    End Sub
End Class
''' <summary>
''' System table of both models, command ID 22: the controller clock (kept and shown as in
''' WeightingTime) and the weight unit (0 KG, 1 LB).
''' </summary>
Public Class SystemBro
    Inherits cRSC2Table

    Public Sub New()
        m_intTableCommandID = 22
        _ShowColumnsHeader = False
        m_intTotalTableDataSize = 3
    End Sub
    Protected m_intTime As Int16
    Protected m_byteUnit As Byte

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim DataSize As Integer = 1
        Utilities.ElementConverter(conv_buf, m_intTime, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_byteUnit, data_direction, DataSize, IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnWidth(0) = 150
        dg_display.ColumnWidth(1) = 250
        dg_display(0, 0) = Language("RSC2_Time")
        dg_display(1, 0) = Language("RSC2_WeightUnit")
        dg_display.CellFormat(0, 1) = "{0:00:00}"
        dg_display.CellPresentation(0, 1) = New DateTimePickerCell
        dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
        ' The key carries the unit's number: WeightUnits has several names per value.
        dg_display.ComboCellList(1, 1) = Language("RSC2_Unit" & CInt(WeightUnits.KG))
        dg_display.ComboCellList(1, 1) = Language("RSC2_Unit" & CInt(WeightUnits.LB))
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 2
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Try
            dg_table.AddData(Utilities.FromNumToTime(m_intTime), 0, 1)
            dg_table.AddData(Language("RSC2_Unit" & m_byteUnit), 1, 1)
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "System::ConvertDataFromStructureToDataTable")
        End Try
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            m_intTime = Utilities.FromTimeToNum(dg_display(0, 1))
            m_byteUnit = dg_display(1, 1)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "System::UpdateStruct")
        End Try
    End Sub
End Class
''' <summary>
''' System parameters of the broiler model, command ID 23: the curve type, one eBroilerCurveTypes
''' byte (0 is Auto). Its name is the language key, as in the controller's GetCurveType.
''' </summary>
Public Class SystemParameter
    Inherits cRSC2Table

    Public Sub New()
        m_intTableCommandID = 23
        _ShowColumnsHeader = False
        m_intTotalTableDataSize = 1
    End Sub
    Protected m_byteCurveType As Byte

    ''' <summary>
    ''' The breeder curves the controller holds, set from the table preferences (RSC2CurveBreScale1
    ''' and 2) and handed back unchanged by UpdateVariables.
    ''' </summary>
    Public Property RSC2CurveBreScale1 As Byte
    Public Property RSC2CurveBreScale2 As Byte

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim DataSize As Integer = 1
        Utilities.ElementConverter(conv_buf, m_byteCurveType, data_direction, DataSize, IsBigEndian)
    End Sub

    ''' <summary>
    ''' Hands the curves to the controller in its order: curve type, scale 1, scale 2.
    ''' </summary>
    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        VariablesList.AddRange({m_byteCurveType, RSC2CurveBreScale1, RSC2CurveBreScale2})
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnWidth(0) = 150
        dg_display.ColumnWidth(1) = 250
        dg_display(0, 0) = Language("RSC2_CurveType")
        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
        For Each strCurve As String In [Enum].GetNames(GetType(eBroilerCurveTypes))
            dg_display.ComboCellList(0, 1) = Language(strCurve)
        Next
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Try
            dg_table.AddData(Language(CType(m_byteCurveType, eBroilerCurveTypes).ToString), 0, 1)
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SystemParameter::ConvertDataFromStructureToDataTable")
        End Try
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            m_byteCurveType = dg_display(0, 1)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SystemParameter::UpdateStruct")
        End Try
    End Sub
End Class
''' <summary>
''' System parameters of the two-scale models, command ID 23: the curve of scale 1, then of scale
''' 2. The turkey model names them by eTurkeyCurveTypes, the breeder by eBreederCurveTypes; in both
''' 0 and 1 are the Auto curves.
''' </summary>
Public Class SystemParameterBre
    Inherits cRSC2Table

    Public Sub New()
        m_intTableCommandID = 23
        _ShowColumnsHeader = False
        m_intTotalTableDataSize = 2
    End Sub
    Protected m_byteCurveScale1 As Byte
    Protected m_byteCurveScale2 As Byte

    ''' <summary>
    ''' The broiler curve the controller holds, set from the table preferences and handed back
    ''' unchanged by UpdateVariables.
    ''' </summary>
    Public Property RSC2Curve As Byte

    ''' <summary>
    ''' The curve names of the controller's model (RSC2Type, from the table preferences).
    ''' </summary>
    Protected ReadOnly Property CurveTypes As Type
        Get
            If m_enumRSC2Type = RSC2_TYPES.TURKEY Then Return GetType(eTurkeyCurveTypes)
            Return GetType(eBreederCurveTypes)
        End Get
    End Property

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim DataSize As Integer = 1
        Utilities.ElementConverter(conv_buf, m_byteCurveScale1, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_byteCurveScale2, data_direction, DataSize, IsBigEndian)
    End Sub

    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        VariablesList.AddRange({RSC2Curve, m_byteCurveScale1, m_byteCurveScale2})
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnWidth(0) = 150
        dg_display.ColumnWidth(1) = 250
        dg_display(0, 0) = String.Format("{0} {1}", Language("RSC2_CurveType"), Language("RSC2_Scale1"))
        dg_display(1, 0) = String.Format("{0} {1}", Language("RSC2_CurveType"), Language("RSC2_Scale2"))
        For row As Integer = 0 To 1
            dg_display.CellPresentation(row, 1) = New DataGridViewComboBoxCell
            For Each strCurve As String In [Enum].GetNames(CurveTypes)
                dg_display.ComboCellList(row, 1) = Language(strCurve)
            Next
        Next
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 2
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Try
            dg_table.AddData(Language([Enum].GetName(CurveTypes, m_byteCurveScale1)), 0, 1)
            dg_table.AddData(Language([Enum].GetName(CurveTypes, m_byteCurveScale2)), 1, 1)
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SystemParameterBre::ConvertDataFromStructureToDataTable")
        End Try
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            m_byteCurveScale1 = dg_display(0, 1)
            m_byteCurveScale2 = dg_display(1, 1)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SystemParameterBre::UpdateStruct")
        End Try
    End Sub
End Class
''' <summary>
''' The growth curve the controller follows for the broiler scale or breeder scale 1, command ID
''' 32: one weight (in thousandths, two bytes) per day for CURVE_DAYS days from day 0 (a number
''' assumed). Shown read-only.
''' </summary>
Public Class Curve
    Inherits cRSC2Table

    Public Const CURVE_DAYS As Integer = 450

    Public Sub New()
        m_intTableCommandID = 32
        _ShowColumnsHeader = True
        ' Read in blocks of whole weights.
        m_intRecordSize = 2
        m_intTotalTableDataSize = 2 * CURVE_DAYS
    End Sub
    Protected m_lstCurve As New List(Of UInt16)

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim DataSize As Integer = 1
        Dim Weight As UInt16
        If data_direction = DataDirection.Receive Then
            m_lstCurve.Clear()
            While DataSize + 2 <= conv_buf.Length
                Utilities.ElementConverter(conv_buf, Weight, data_direction, DataSize, IsBigEndian)
                m_lstCurve.Add(Weight)
            End While
        Else
            For Each Weight In m_lstCurve
                Utilities.ElementConverter(conv_buf, Weight, data_direction, DataSize, IsBigEndian)
            Next
        End If
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("RSC2_Day")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("RSC2_Weight")
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = m_lstCurve.Count
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Try
            For day As Integer = 0 To m_lstCurve.Count - 1
                dg_table.AddData(day, day, 0)
                dg_table.AddData(WeightToView(m_lstCurve(day) / 1000, False), day, 1)
            Next
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Curve::ConvertDataFromStructureToDataTable")
        End Try
    End Sub
End Class
''' <summary>
''' Same layout as Curve, for breeder scale 2. Only the command ID, 33, differs.
''' </summary>
Public Class CurveBre
    Inherits Curve

    Public Sub New()
        m_intTableCommandID = 33
    End Sub
End Class
''' <summary>
''' The reference weight of the broiler scale in Auto curve mode, command ID 28. Same layout,
''' conversion and limits as ReferenceBreScale2Auto.
''' </summary>
Public Class ReferenceBroAuto
    Inherits ReferenceBreScale2Auto

    Public Sub New()
        m_intTableCommandID = 28
    End Sub
End Class
''' <summary>
''' The reference weight of the broiler scale following a curve, command ID 29.
''' </summary>
Public Class ReferenceBroCurve
    Inherits ReferenceBreScale2Curve

    Public Sub New()
        m_intTableCommandID = 29
    End Sub
End Class
''' <summary>
''' The reference weight of breeder scale 1 in Auto curve mode, command ID 28 as for the broiler.
''' </summary>
Public Class ReferenceBreScale1Auto
    Inherits ReferenceBreScale2Auto

    Public Sub New()
        m_intTableCommandID = 28
    End Sub
End Class
''' <summary>
''' The reference weight of breeder scale 1 following a curve, command ID 29 as for the broiler.
''' </summary>
Public Class ReferenceBreScale1Curve
    Inherits ReferenceBreScale2Curve

    Public Sub New()
        m_intTableCommandID = 29
    End Sub
End Class
