' Defines editable parameter tables, each backed by a grid. A humidity factor table has two
' sensors, a feed calibration table has per-silo entries and a water calibration table has four
' values; a structure with twenty-slot arrays is also declared. Each table moves its fields to and
' from conv_buf with ElementConverterA and copies them into a datagridTable for display. It writes
' edited cells back into its fields and validates each edited cell. Every grid fill ends with
' UpdateHelpArray, and validation uses that help_array snapshot both to restore a rejected cell
' and as the baseline for the next edit. InitializeTable, or the constructor for the water table,
' must size the arrays before anything copies or displays them.
Imports DalnoMex.CommonGenericFunctions


Imports DalnoMex.Utilities
Imports DalnoMex.datagridDisplay

''' <summary>
''' Holds one correction factor for each of two humidity sensors (in and out). Each factor is stored
''' as a Short in tenths and shown with one decimal.
''' </summary>
Public Class HumidityFactor
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' Factors in tenths, so a stored 15 shows as 1.5. The array stays Nothing until
    ''' InitializeTable sizes it to two entries, and every loop in this class uses its length as the
    ''' row count.
    ''' </summary>
    Protected m_arrayIntHumidityFactor() As Short
    ''' <summary>
    ''' Supplies the live humidity values for column 1. Only rows whose sensor exists read from it,
    ''' so a HumidityReading must be among the related objects whenever a sensor exists.
    ''' </summary>
    Protected m_objHumidityRead As HumidityReading
    ''' <summary>
    ''' Row labels, matched to the factor array by index.
    ''' </summary>
    Protected m_listSensorText As New List(Of String)

    Private Const FACTOR_COLUMN As Byte = 2

#Region "Init"

    Public Sub New()
        m_intTableCommandID = 16
        _ShowColumnsHeader = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Dim i As Integer = 0
        ' Matches related objects by runtime type name. If more than one HumidityReading is
        ' passed, the last one found is kept.
        For i = 0 To _RelatedObjects.Count - 1

            Select Case _RelatedObjects(i).GetType.Name

                Case "HumidityReading"
                    m_objHumidityRead = CType(_RelatedObjects(i), HumidityReading)

            End Select
        Next i

        ' An upper bound of 1 gives two zeroed elements, one for each sensor label added next.
        ReDim m_arrayIntHumidityFactor(1)

        ' AddRange appends, so calling this again lengthens the list. Only the first two labels
        ' are read, because the loops run over the two-element array.
        m_listSensorText.AddRange(New String() {Language.Item("PP_In"), Language.Item("PP_Out")})

    End Sub

#End Region

#Region "CopyData"

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' The same position variable is passed to every element, so the in factor and then the out
        ' factor are laid out in array order starting at 1.
        Dim arr_ptr As Integer = 1

        For i As Integer = 0 To m_arrayIntHumidityFactor.Length - 1
            ElementConverterA(conv_buf, m_arrayIntHumidityFactor(i), data_direction, arr_ptr)
        Next


    End Sub

#End Region

#Region "Display - Grid"

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' Leaves the grid editable as a whole; the per-column ReadOnly settings below narrow
        ' editing to the factor column.
        dg_display.TheDataGrid.ReadOnly = False

        For i As Integer = 0 To m_intTableTotalColumns - 1

            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter

        Next i

        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_Sensor")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PP_Humidity")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language.Item("PP_Factor")

        ' One decimal matches the tenths scaling of the factor and the precision of the reading.
        dg_display.ColumnFormat(1) = "{0:0.0}"
        dg_display.ColumnFormat(2) = "{0:0.0}"

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True
        dg_display.TheDataGrid.Columns(2).ReadOnly = False

        For i As Integer = 0 To m_arrayIntHumidityFactor.Length - 1
            ' Greys the factor cell of a missing sensor. This relies on _HumiditySensorsStatus
            ' having an entry for each of the two rows.
            If _HumiditySensorsStatus(i) = EXIST_STATUS.NOT_EXIST Then
                dg_display.TheDataGrid.Rows(i).Cells(FACTOR_COLUMN).Style.BackColor = Color.LightGray
            End If
        Next

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        Me.m_intTableTotalColumns = 3
        Me.m_intTableTotalRows = m_arrayIntHumidityFactor.Length

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        For i As Integer = 0 To m_arrayIntHumidityFactor.Length - 1

            dg_table.AddData((m_listSensorText.Item(i)), i, 0)

        Next

        For i As Integer = 0 To m_arrayIntHumidityFactor.Length - 1
            If _HumiditySensorsStatus(i) = EXIST_STATUS.EXIST Then

                dg_table.AddData(m_objHumidityRead.HumidityRead(i), i, 1)

                ' The / operator gives a Double, so a stored 15 enters the grid as 1.5.
                dg_table.AddData(m_arrayIntHumidityFactor(i) / 10, i, FACTOR_COLUMN)

            Else
                ' A missing sensor gets text placeholders instead of numbers. Those fail IsNumeric
                ' in UpdateStruct, so the stored factor for that sensor is left unchanged.
                dg_table.Value(i, 1) = Language.Item("PP_na")
                dg_table.Value(i, FACTOR_COLUMN) = "- - -"

            End If

        Next

        ' Snapshots the freshly filled cells so that ValueValidation can restore them or compute
        ' deltas from them.
        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        For i As Integer = 0 To m_arrayIntHumidityFactor.Length - 1

            ' Non-numeric cells are skipped and keep their previous factor. A numeric cell is
            ' scaled back to tenths, and the assignment to Short rounds to the nearest whole, so
            ' 2.3 is stored as 23.
            If IsNumeric(dg_table.Value(i, FACTOR_COLUMN)) Then

                m_arrayIntHumidityFactor(i) = Val(dg_table.Value(i, FACTOR_COLUMN)) * 10

            End If

        Next

    End Sub

#End Region

#Region "Validation"

    Public Overrides Sub ValueValidation( _
       ByVal row_num As Integer, _
       ByVal col_num As Integer, _
       ByRef dg_table As datagridTable)

        Dim minVal As Object = 0
        Dim maxVal As Object = 0
        Dim cell_val As Object

        cell_val = dg_table.Value(row_num, col_num)

        ' Only the factor column is ever edited, so every other column is ignored.
        If col_num <> FACTOR_COLUMN Then

            Exit Sub

        End If

        ' Or evaluates both checks. If either one fails, the cell reverts to its snapshot value
        ' without showing a message.
        If CheckMinus(cell_val) = False Or IsNumeric(cell_val) = False Then

            'put back the original value
            dg_table.Value(row_num, col_num) = (CType(help_array, Object(,)))(row_num, col_num)

            Exit Sub

        Else

            ' Limits are in displayed units, so -25 to 25 corresponds to -250 to 250 in the stored
            ' tenths.
            maxVal = 25

            minVal = -25

            If CheckMinMaxValue(cell_val, minVal, maxVal) Then

                ' Shifts the displayed humidity by the change in factor. For example, with
                ' humidity 60.0 and the factor changed from 1.0 to 2.5, the humidity shows 61.5.
                ' This must run before the snapshot is updated, and UpdateStruct never reads
                ' column 1 back.
                dg_table.Value(row_num, col_num - 1) = Val(dg_table.Value(row_num, col_num - 1)) + (Val(cell_val) - (CType(help_array, Object(,)))(row_num, col_num))

                ' The accepted value becomes the new baseline, so a further edit shifts humidity
                ' only by its own difference.
                CType(help_array, Object(,))(row_num, col_num) = cell_val

            Else

                ShowMinMaxMsg(Language.Item("PP_Message5"), minVal, maxVal)

                'out of min-max range, put back the original value
                dg_table.Value(row_num, col_num) = (CType(help_array, Object(,)))(row_num, col_num)

            End If

        End If


    End Sub

#End Region

End Class

''' <summary>
''' Holds a count method (System) and an amount for each silo. Only the version 5 layout is handled,
''' and it shows the first two silos as four rows.
''' </summary>
Public Class FeedCalibration
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' Sized to m_intNumberOfSilos in InitializeTable. The version 5 display reads indexes 0 and 1,
    ''' so at least two silos are needed.
    ''' </summary>
    Protected m_structFeedCalibration() As FeedCalibration_Struct



#Region "Init"

    Protected Structure FeedCalibration_Struct
        Dim System As Byte
        Dim Amount As Single
    End Structure

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 47

        _ShowColumnsHeader = False

        _ShowColumnsHeader = True

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ReDim m_structFeedCalibration(0 To m_intNumberOfSilos - 1)

    End Sub

#End Region

#Region "CopyData"

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        Dim arr_ptr As Integer = 1
        Dim i As Integer
        Dim dummy_byte As Byte

        For i = 0 To m_intNumberOfSilos - 1

            ' For each silo the buffer holds the System byte, one filler byte, then the Single
            ' amount. dummy_byte is a local, so a filler byte that is read is discarded and one
            ' that is written is always 0.
            ElementConverterA(conv_buf, m_structFeedCalibration(i).System, data_direction, arr_ptr)

            ElementConverterA(conv_buf, dummy_byte, data_direction, arr_ptr)

            ElementConverterA(conv_buf, m_structFeedCalibration(i).Amount, data_direction, arr_ptr)

        Next

    End Sub

#End Region

#Region "Display - Grid"

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.TheDataGrid.ReadOnly = True

        ' Any other version returns Nothing, which the Boolean return turns into False.
        If Me.Table_Version = 5 Then

            Return DisplayDataGridVer5(dg_display)

        Else

            'not in use
            Return Nothing

        End If

    End Function

    Private Function DisplayDataGridVer5(ByRef dg_display As datagridDisplay) As Boolean

        'set columns alignment and format
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.TheDataGrid.Columns(1).HeaderText = ""

        ' Rows 2 and 3 hold the amounts, shown with three decimals; rows 0 and 1 are the
        ' count-method text.
        dg_display.CellFormat(2, 1) = "{0:0.000}"
        dg_display.CellFormat(3, 1) = "{0:0.000}"

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        If Me.Table_Version = 5 Then

            ' Rows 0 and 1 are the count methods and rows 2 and 3 are the amounts for feeds 1 and
            ' 2.
            m_intTableTotalRows = 4

            m_intTableTotalColumns = 2

        Else

            'not in use

        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Me.Table_Version = 5 Then

            UpdateDataGridVer5(dg_table)

        Else

            'not in use

        End If

    End Sub

    Private Sub UpdateDataGridVer5(ByRef dg_table As datagridTable)

        Dim Feeds_st() As Object

        ReDim Feeds_st(1)

        Feeds_st(0) = Language.Item("PP_Pulse")

        Feeds_st(1) = Language.Item("PP_Time")

        dg_table.AddData((Language.Item("PP_Feed") & " 1 " & Language.Item("PP_CountMethod")), 0, 0)

        dg_table.AddData((Language.Item("PP_Feed") & " 2 " & Language.Item("PP_CountMethod")), 1, 0)

        ' The amount row label depends on the count method: System 0 picks the FeedWater3 text and
        ' any other value picks FeedWater4.
        If m_structFeedCalibration(0).System = 0 Then

            dg_table.AddData((Language.Item("PP_Feed") & " 1 - " & Language.Item("PP_Service_FeedWater3")), 2, 0)

        Else

            dg_table.AddData((Language.Item("PP_Feed") & " 1 - " & Language.Item("PP_Service_FeedWater4")), 2, 0)

        End If

        If m_structFeedCalibration(1).System = 0 Then

            dg_table.AddData((Language.Item("PP_Feed") & " 2 - " & Language.Item("PP_Service_FeedWater3")), 3, 0)

        Else

            dg_table.AddData((Language.Item("PP_Feed") & " 2 - " & Language.Item("PP_Service_FeedWater4")), 3, 0)

        End If

        ' Feeds_st has two entries, so System must be 0 (pulse) or 1 (time) for this lookup to
        ' succeed.
        dg_table.Value(0, 1) = Feeds_st(m_structFeedCalibration(0).System)

        dg_table.Value(1, 1) = Feeds_st(m_structFeedCalibration(1).System)

        dg_table.Value(2, 1) = WeightToViewNoFormat(m_structFeedCalibration(0).Amount)

        dg_table.Value(3, 1) = WeightToViewNoFormat(m_structFeedCalibration(1).Amount)

        UpdateHelpArray(dg_table)


    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Me.Table_Version = 5 Then

            UpdateStructVer5(dg_table, dg_display)

        Else

            'not in use

        End If

    End Sub

    Private Sub UpdateStructVer5(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As datagridDisplay)

        ' The count method is read through the display's default indexer and converted with CByte,
        ' while the amounts are read from the table.
        m_structFeedCalibration(0).System = CByte(dg_display(0, 1))

        m_structFeedCalibration(1).System = CByte(dg_display(1, 1))

        m_structFeedCalibration(0).Amount = WeightToTransmit(dg_table.Value(2, 1))

        m_structFeedCalibration(1).Amount = WeightToTransmit(dg_table.Value(3, 1))

    End Sub

#End Region

#Region "Validation"

    Public Overrides Sub ValueValidation( _
       ByVal row_num As Integer, _
       ByVal col_num As Integer, _
       ByRef dg_table As datagridTable)


        If Me.Table_Version = 5 Then

            ValueValidationVer5(row_num, col_num, dg_table)

        Else

            'not in use
        End If

    End Sub

    Private Sub ValueValidationVer5(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim minVal As Object = 0
        Dim maxVal As Object = 0
        Dim val As Object

        val = dg_table.Value(row_num, col_num)

        Select Case row_num

            ' The count-method rows are not checked here.
            Case 0, 1

            Case Else

                ' An emptied cell is restored from the snapshot without a message.
                If val.ToString() = "" Then

                    'put back the original value
                    dg_table.Value(row_num, col_num) = (CType(help_array, Object(,)))(row_num, col_num)

                    Exit Sub

                ElseIf CheckMinus(val) = False Or IsNumeric(val) = False Then

                    'put back the original value
                    dg_table.Value(row_num, col_num) = (CType(help_array, Object(,)))(row_num, col_num)

                    Exit Sub

                Else

                    Select Case row_num

                        Case 2, 3

                            ' Amount rows accept 0 to 999.
                            minVal = 0

                            maxVal = 999

                        Case Else

                    End Select

                    If CheckMinMaxValue(val, minVal, maxVal) = False Then

                        ShowMinMaxMsg(Language.Item("PB_Message5"), minVal, maxVal)


                        'out of min-max range, put back the original value
                        dg_table.Value(row_num, col_num) = (CType(help_array, Object(,)))(row_num, col_num)

                    Else

                        ' Only a value that passes becomes the new snapshot value, and later
                        ' rejections revert to it.
                        CType(help_array, Object(,))(row_num, col_num) = val


                    End If

                End If

        End Select


    End Sub

#End Region

End Class

''' <summary>
''' Four water calibration values. VBFixedArray(1) declares two Water slots, but the array is
''' Nothing until Initialize is called.
''' </summary>
Friend Structure WaterCalibration_Struct

    Dim Cool As Single

    <VBFixedArray(1)> _
    Dim Water() As Single

    Dim Fogger As Single

    Sub Initialize()

        ReDim Water(1)

    End Sub


End Structure

''' <summary>
''' Inherits cTable directly and, unlike the other tables, sizes its storage in the constructor.
''' </summary>
Public Class WaterCalibration
    Inherits SolnoLio.cTable

    Private water_calib As WaterCalibration_Struct

#Region "Init"

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 48

        _ShowColumnsHeader = False

        ' Allocates Water before CopyData or any grid code indexes it.
        water_calib.Initialize()

        _ShowColumnsHeader = True

    End Sub


#End Region

#Region "CopyData"
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)


        If Me.Table_Version = 5 Then

            CopyDataVer5(data_direction)


        Else


        End If

    End Sub

    Private Sub CopyDataVer5(ByVal data_direction As DalnoMex.DataDirection)

        Dim arr_ptr As Integer = 1

        ' The buffer order is Cool, Water(0), Water(1), Fogger, which differs from the grid order
        ' of Water(0), Water(1), Cool, Fogger.
        ElementConverterA(conv_buf, water_calib.Cool, data_direction, arr_ptr)

        ElementConverterA(conv_buf, water_calib.Water(0), data_direction, arr_ptr)

        ElementConverterA(conv_buf, water_calib.Water(1), data_direction, arr_ptr)

        ElementConverterA(conv_buf, water_calib.Fogger, data_direction, arr_ptr)

    End Sub

#End Region

#Region "Display - Grid"

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.TheDataGrid.ReadOnly = True

        If Me.Table_Version() = 5 Then

            Return DisplayDataGridVer5(dg_display)

        Else

        End If

    End Function

    Private Function DisplayDataGridVer5(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.TheDataGrid.Columns(1).HeaderText = ""

        'set columns alignment and format
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        ' All four value rows use three decimals, matching the 99.999 upper limit in validation.
        dg_display.CellFormat(0, 1) = "{0:0.000}" ' 0.000 
        dg_display.CellFormat(1, 1) = "{0:0.000}" ' 0.000 
        dg_display.CellFormat(2, 1) = "{0:0.000}" ' 0.000 
        dg_display.CellFormat(3, 1) = "{0:0.000}" ' 0.000 

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        Return True

    End Function


    Public Overrides Sub SetRowsAndColsNum()

        If Me.Table_Version = 5 Then

            m_intTableTotalRows = 4
            m_intTableTotalColumns = 2

        Else

        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If Me.Table_Version = 5 Then

            UpdateDataGridVer5(dg_table)

        Else

        End If

    End Sub

    Private Sub UpdateDataGridVer5(ByRef dg_table As DalnoMex.datagridTable)

        For row As Integer = 0 To m_intTableTotalRows - 1

            ' Each label key is the common prefix plus the row index from 0 to 3, so the grid
            ' order decides which label each value gets.
            dg_table.Value(row, 0) = Language.Item("PP_service_Water_Com" & CStr(row))

        Next

        dg_table.Value(0, 1) = water_calib.Water(0)

        dg_table.Value(1, 1) = water_calib.Water(1)

        dg_table.Value(2, 1) = water_calib.Cool

        dg_table.Value(3, 1) = water_calib.Fogger

        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Me.Table_Version = 5 Then

            UpdateStructVer5(dg_table, dg_display)

        Else

        End If

    End Sub

    Private Sub UpdateStructVer5(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        ' The cell's Object value is converted implicitly to Single. Validation has already
        ' reverted any cell that failed IsNumeric.
        water_calib.Water(0) = dg_table.Value(0, 1)

        water_calib.Water(1) = dg_table.Value(1, 1)

        water_calib.Cool = dg_table.Value(2, 1)

        water_calib.Fogger = dg_table.Value(3, 1)


    End Sub

#End Region

#Region "Validation"

    Public Overrides Sub ValueValidation( _
       ByVal row_num As Integer, _
       ByVal col_num As Integer, _
       ByRef dg_table As datagridTable)

        If Me.Table_Version = 5 Then

            ValueValidationVer5(row_num, col_num, dg_table)

        Else

        End If


    End Sub

    Private Sub ValueValidationVer5(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim minVal As Object = 0
        Dim maxVal As Object = 0
        Dim val As Object

        val = dg_table.Value(row_num, col_num)

        ' An emptied cell is restored from the snapshot without a message.
        If val.ToString() = "" Then

            'put back the original value
            dg_table.Value(row_num, col_num) = (CType(help_array, Object(,)))(row_num, col_num)

            Exit Sub

        ElseIf CheckMinus(val) = False Or IsNumeric(val) = False Then

            'put back the original value
            dg_table.Value(row_num, col_num) = (CType(help_array, Object(,)))(row_num, col_num)

            Exit Sub

        Else

            minVal = 0

            ' Every row shares the same 0 to 99.999 range.
            maxVal = 99.999

            If CheckMinMaxValue(val, minVal, maxVal) = False Then

                ShowMinMaxMsg(Language.Item("PB_Message5"), minVal, maxVal)

                'out of min-max range, put back the original value
                dg_table.Value(row_num, col_num) = (CType(help_array, Object(,)))(row_num, col_num)

            Else

                ' An accepted value becomes the new snapshot value, so a later rejection reverts
                ' to it.
                CType(help_array, Object(,))(row_num, col_num) = val


            End If

        End If


    End Sub

#End Region

End Class

''' <summary>
''' Three parallel arrays of twenty entries each, indexes 0 to 19; Initialize must be called before
''' use because the arrays start as Nothing.
''' </summary>
Friend Structure NippleFlush_Struct

    <VBFixedArray(19)> _
    Dim From_T() As Short

    <VBFixedArray(19)> _
    Dim On_T() As Byte

    <VBFixedArray(19)> _
    Dim Status() As Byte

    Sub Initialize()

        ReDim From_T(0 To 19)

        ReDim On_T(0 To 19)

        ReDim Status(0 To 19)

    End Sub

End Structure
