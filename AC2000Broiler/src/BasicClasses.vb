' Defines controller tables that hold settings in memory and pack them into, or unpack them from,
' the byte buffer conv_buf in a fixed field order. The wind chill table also moves its settings
' between memory and a two-column grid. Each table's CopyData picks a layout by table version,
' starts after the buffer's first position, and calls ElementConverter field by field in one
' direction. For wind chill, ConvertDataFromStructureToDataTable fills the view, ValueValidation
' checks each edited cell against per-row limits and keeps the last accepted value in help_array,
' and UpdateStruct reads the grid back with the inverse scaling. The curve tables store sixteen
' scaled points and are sent through their own TransmitData.
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex

#Region "InstCurtainLevel"

''' <summary>
''' Holds a 20 by 5 grid of bytes under table command 20 and serializes it only for Version2 tables.
''' </summary>
Public Class InstCurtainLevel

    Inherits cAC2000Table

#Region "Structure"

    ''' <summary>
    ''' VB array bounds are inclusive, so this is 20 rows (0-19) by 5 columns (0-4); indexes outside
    ''' that range throw.
    ''' </summary>
    Private p_Curt(19, 4) As Byte

#End Region

    ''' <summary>
    ''' Default indexer, so a caller can write obj(x, y) to read or set one byte; x selects the row
    ''' and y the column.
    ''' </summary>
    Default Public Property Curt(ByVal x As Short, ByVal y As Short) As Byte
        Get
            Curt = p_Curt(x, y)
        End Get
        Set(ByVal value As Byte)
            p_Curt(x, y) = value
        End Set
    End Property

    Public ReadOnly Property TableVersion() As Integer
        Get
            Return (MyBase.Table_Version)
        End Get
    End Property

    ''' <summary>
    ''' Returns the buffer array itself, so changes made through it affect what CopyData reads and
    ''' writes.
    ''' </summary>
    Public ReadOnly Property Buff() As Byte()
        Get
            Return conv_buf
        End Get
    End Property

    Sub New()

        MyBase.New()

        Me.m_intTableCommandID = 20

        enable_send_to = True

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' For any other version the buffer and the grid are left untouched.
        If Table_Version = DalnoMex.TableVersion.Version2 Then

            CopyDataVer2(data_direction)

        End If

    End Sub

    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)

        'initialize var with a start offset because the first 2 bytes are the sending IP
        Dim offset As Integer = 1

        Dim reg As Integer = 19

        ' Allocated once on first use; ReDim with TableSize gives TableSize + 1 bytes, and an
        ' existing buffer is reused as is.
        If conv_buf Is Nothing Then
            ReDim conv_buf(TableSize)
        End If

        ' Five bytes per row in column order, so the 100 values are laid out row-major: row 0
        ' columns 0-4, then row 1, and so on.
        For i As Integer = 0 To 19

            ElementConverter(conv_buf, p_Curt(i, 0), data_direction, offset, IsBigEndian)
            ElementConverter(conv_buf, p_Curt(i, 1), data_direction, offset, IsBigEndian)
            ElementConverter(conv_buf, p_Curt(i, 2), data_direction, offset, IsBigEndian)
            ElementConverter(conv_buf, p_Curt(i, 3), data_direction, offset, IsBigEndian)
            ElementConverter(conv_buf, p_Curt(i, 4), data_direction, offset, IsBigEndian)

            reg -= 1

        Next

    End Sub

End Class

#End Region

#Region "WindChillControl"
''' <summary>
''' Wind chill settings: an enable flag, the house dimension, 12 fan air capacities, a limit and,
''' from Version2, an RH effect, shown as one label column and one value column.
''' </summary>
Public Class WindChillControl

    Inherits cAC2000Table

    Private Const TOTAL_FANS As Integer = 12
    ''' <summary>
    ''' Divisor for fan capacity on display and multiplier on entry; it is 10000 by default and 1000
    ''' from Version3 on, as set in InitializeTable.
    ''' </summary>
    Private m_intWindChillFactor As Short = 10000
#Region "Structure"

    Private Structure WindChillControl_Struct

        Dim EnableWindChill As Byte
        Dim Housedimension As UInteger
        Dim FansAirCapacity() As UInteger
        Dim WindChillLimit As Single

        ''' <summary>
        ''' NumberOfFans is the upper bound, so the 10 + 1 passed below yields 12 elements (0-11),
        ''' matching TOTAL_FANS and the 0 To 11 loops.
        ''' </summary>
        Public Sub New(ByVal NumberOfFans)

            ReDim FansAirCapacity(NumberOfFans)


        End Sub


    End Structure

    Private Structure WindChillControl_StructVER2

        Dim EnableWindChill As Byte
        Dim Housedimension As UInteger
        Dim FansAirCapacity() As UInteger
        Dim WindChillLimit As Single
        Dim RHEffect As Single

        Public Sub New(ByVal NumberOfFans)

            ReDim FansAirCapacity(NumberOfFans)


        End Sub


    End Structure

    ''' <summary>
    ''' Both layouts are kept; the table version decides which one CopyData, the grid methods and
    ''' UpdateStruct use.
    ''' </summary>
    Dim m_structWindCillControl As New WindChillControl_Struct(10 + 1)
    Dim m_structWindCillControlVer2 As New WindChillControl_StructVER2(10 + 1)

#End Region
    Public Sub New()

        MyBase.New()

        Me.m_intTableCommandID = 39

        enable_send_to = True

        _ShowColumnsHeader = False

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Runs after the base initialization, which sets m_enumTableVersion. Example: a capacity
        ' of 25 entered on a Version3 table is sent as CapacityToTransmit(25000) instead of
        ' CapacityToTransmit(250000).
        If m_enumTableVersion >= TableVersion.Version3 Then

            m_intWindChillFactor = 1000

        End If

    End Sub

    ''' <summary>
    ''' Field order is the wire layout: enable byte, house dimension, 12 capacities, limit, then
    ''' RHEffect for Version2 and later. The older layout stops after the limit. Unlike the other
    ''' tables here, this method does not allocate conv_buf.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim offset As Integer = 1

        If MyBase.Table_Version >= TableVersion.Version2 Then

            ElementConverter(conv_buf, m_structWindCillControlVer2.EnableWindChill, data_direction, offset, IsBigEndian)
            ElementConverter(conv_buf, m_structWindCillControlVer2.Housedimension, data_direction, offset, IsBigEndian)

            For i As Integer = 0 To m_structWindCillControlVer2.FansAirCapacity.Length - 1

                ElementConverter(conv_buf, m_structWindCillControlVer2.FansAirCapacity(i), data_direction, offset, IsBigEndian)

            Next

            ElementConverter(conv_buf, m_structWindCillControlVer2.WindChillLimit, data_direction, offset, IsBigEndian)
            ElementConverter(conv_buf, m_structWindCillControlVer2.RHEffect, data_direction, offset, IsBigEndian)

        Else

            ElementConverter(conv_buf, m_structWindCillControl.EnableWindChill, data_direction, offset, IsBigEndian)
            ElementConverter(conv_buf, m_structWindCillControl.Housedimension, data_direction, offset, IsBigEndian)

            For i As Integer = 0 To m_structWindCillControl.FansAirCapacity.Length - 1

                ElementConverter(conv_buf, m_structWindCillControl.FansAirCapacity(i), data_direction, offset, IsBigEndian)

            Next

            ElementConverter(conv_buf, m_structWindCillControl.WindChillLimit, data_direction, offset, IsBigEndian)

        End If

    End Sub

    Public Overloads Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' Column 0 holds the labels, so only column 1 is editable.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        For i As Integer = 0 To CInt(m_intTableTotalColumns - 1)

            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter

        Next

        For i As Integer = 0 To (m_intTableTotalRows - 1)

            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter

        Next

        ' Row 0 is the enable flag, shown as a combo box with the two localized choices
        ' Ac2_No_Yes0 and Ac2_No_Yes1. UpdateStruct reads this row from dg_display rather than
        ' from the text table.
        Dim combo_cell As New DataGridViewComboBoxCell
        dg_display.CellPresentation(0, 1) = combo_cell

        For i As Integer = 0 To 1

            dg_display.ComboCellList(0, 1) = Language("Ac2_No_Yes" & i)

        Next

        ' Formats start at row 1 (house dimension, one decimal), rows 2-13 hold the fans, then
        ' come the limit and the Version2 RH effect, the same layout ValueValidation checks.
        Dim row_index As Integer = 1

        dg_display.CellFormat(row_index.increase, 1) = "{0:0.0}"

        For i As Integer = 1 To TOTAL_FANS

            dg_display.CellFormat(row_index.increase, 1) = "{0:0}"

        Next
        'WindChill Limit
        dg_display.CellFormat(row_index, 1) = "{0:0.0}"

        If MyBase.Table_Version >= TableVersion.Version2 Then

            dg_display.CellFormat(row_index + 1, 1) = "{0:0.00}"

        End If

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        ' Version2 adds one row for RHEffect, giving 16 rows instead of 15 (enable, dimension, 12
        ' fans, limit).
        Me.m_intTableTotalColumns = 2

        If MyBase.Table_Version >= TableVersion.Version2 Then

            Me.m_intTableTotalRows = 16

        Else

            Me.m_intTableTotalRows = 15

        End If

    End Sub

    ''' <summary>
    ''' Fills labels in column 0 first, then resets j and fills values in column 1 in the same row
    ''' order. House dimension is divided by 10000 before LengthConvert, and fan capacities by
    ''' m_intWindChillFactor before CapacityToView. For example, a stored capacity of 50000 with the
    ''' default factor of 10000 is shown from 5.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim j As Integer

        If MyBase.Table_Version >= TableVersion.Version2 Then

            dg_table(j.increase, 0) = Language("WindChill_Enable")

            dg_table(j.increase, 0) = Language("WindChill_HouseDimention")

            For i As Integer = 0 To 11

                ' The "#" in the localized label is replaced by the fan number, 1 through 12.
                dg_table(j.increase, 0) = Language("WindChill_FanCapity").replace("#", i + 1)

            Next

            dg_table(j.increase, 0) = Language("WindChill_Limit")
            dg_table(j.increase, 0) = Language("WindChill_RHEffect")

            j = 0

            dg_table(j.increase, 1) = Language("Ac2_No_Yes" & m_structWindCillControlVer2.EnableWindChill)
            dg_table(j.increase, 1) = LengthConvert(m_structWindCillControlVer2.Housedimension / 10000, DataDirection.TransmitToView, True)

            For i As Integer = 0 To 11

                dg_table(j.increase, 1) = CapacityToView(m_structWindCillControlVer2.FansAirCapacity(i) / m_intWindChillFactor)

            Next

            dg_table(j.increase, 1) = DiffToView(m_structWindCillControlVer2.WindChillLimit)
            dg_table(j.increase, 1) = DiffToView(m_structWindCillControlVer2.RHEffect)

        Else

            dg_table(j.increase, 0) = Language("WindChill_Enable")

            dg_table(j.increase, 0) = Language("WindChill_HouseDimention")

            For i As Integer = 0 To 11

                dg_table(j.increase, 0) = Language("WindChill_FanCapity").replace("#", i + 1)

            Next

            dg_table(j.increase, 0) = Language("WindChill_Limit")

            j = 0

            dg_table(j.increase, 1) = Language("Ac2_No_Yes" & m_structWindCillControl.EnableWindChill)
            dg_table(j.increase, 1) = LengthConvert(m_structWindCillControl.Housedimension / 10000, DataDirection.TransmitToView, True)

            For i As Integer = 0 To 11

                dg_table(j.increase, 1) = CapacityToView(m_structWindCillControl.FansAirCapacity(i) / m_intWindChillFactor)

            Next

            dg_table(j.increase, 1) = DiffToView(m_structWindCillControl.WindChillLimit)

        End If

        ' Called after both columns are filled, so it works from the final values.
        UpdateHelpArray(dg_table)


    End Sub

    ''' <summary>
    ''' Reverses ConvertDataFromStructureToDataTable row by row: values are multiplied by 10000 or
    ''' m_intWindChillFactor before the transmit conversion. The last field is read at j without
    ''' advancing, which is the last row once the preceding reads are done.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim j As Integer

        If MyBase.Table_Version >= TableVersion.Version2 Then

            m_structWindCillControlVer2.EnableWindChill = dg_display.Item(j.increase, 1)
            m_structWindCillControlVer2.Housedimension = LengthConvert((Val(dg_table(j.increase, 1)) * 10000), DataDirection.ViewToTransmit, True)

            For i As Integer = 0 To 11

                m_structWindCillControlVer2.FansAirCapacity(i) = CapacityToTransmit(Val(dg_table(j.increase, 1)) * m_intWindChillFactor)

            Next

            m_structWindCillControlVer2.WindChillLimit = DiffToTransmit(Val(dg_table(j.increase, 1)))
            m_structWindCillControlVer2.RHEffect = DiffToTransmit(dg_table(j, 1))

        Else

            m_structWindCillControl.EnableWindChill = dg_display.Item(j.increase, 1)
            m_structWindCillControl.Housedimension = LengthConvert((Val(dg_table(j.increase, 1)) * 10000), DataDirection.ViewToTransmit, True)

            For i As Integer = 0 To 11

                m_structWindCillControl.FansAirCapacity(i) = CapacityToTransmit(Val(dg_table(j.increase, 1)) * m_intWindChillFactor)

            Next

            m_structWindCillControl.WindChillLimit = DiffToTransmit(dg_table(j, 1))

        End If

    End Sub

    ''' <summary>
    ''' Row 0 is the combo-box flag and is not checked. Non-numeric or rejected entries, and values
    ''' outside the row's limits, are replaced by the value in help_array. An accepted value is
    ''' stored there, so the next rejection reverts to it. Rows not listed keep min and max of 0.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min, max As Object
        Dim new_value As Object

        'abort empty row
        If row_num = 0 Then

            Exit Sub

        End If

        min = 0
        max = 0

        new_value = dg_table(row_num, col_num) 'to check if we can convert it to a number

        If CheckMinus(new_value) = False Or IsNumeric(new_value) = False Then

            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub

        End If

        If MyBase.Table_Version >= TableVersion.Version2 Then
            Select Case row_num

                Case 1

                    min = Format(0, "0.0")
                    max = Format(900.0, "0.0")

                ' The fan capacity limit is 999000 for Version2 and later but 99999 for the older
                ' layout.
                Case 2 To 13

                    min = CapacityToView(0)
                    max = CapacityToView(999000)

                Case 14

                    min = ACTempToView(0, True)
                    max = ACTempToView(20, True)

                Case 15

                    min = DiffToView(0)
                    max = DiffToView(2)

            End Select

        Else


            Select Case row_num

                Case 1

                    min = Format(0, "0.0")
                    max = Format(900.0, "0.0")

                Case 2 To 13

                    min = CapacityToView(0)
                    max = CapacityToView(99999)

                Case 14

                    min = ACTempToView(0, True)
                    max = ACTempToView(20, True)

            End Select

        End If

        If CheckMinMaxValue(new_value, min, max) = False Then
            ShowMinMaxMsg(Language("Ac2_Msg0"), min, max)

            dg_table(row_num, col_num) = help_array(row_num, col_num)

            Exit Sub

        End If


        help_array(row_num, col_num) = new_value

    End Sub

End Class


#End Region

#Region "Curve"
''' <summary>
''' Sixteen-point curve of Single values, sent as 16-bit integers scaled by 1000; the grid-building
''' methods are left empty.
''' </summary>
Public Class Curve

    Inherits cAC2000Table

#Region "Structure"

    Protected _Curve(15) As Single

    Default Public Property m(ByVal index As Integer) As Single
        Get
            Return _Curve(index)
        End Get
        Set(ByVal d As Single)
            _Curve(index) = d
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Sixteen day labels, one per point of _Curve (indexes 0-15): day 1, then every 7 days up to
    ''' 105.
    ''' </summary>
    Protected m_strListDays As List(Of String) = New List(Of String)(New String() {"1", "7", "14", "21", "28", "35", "42", "49", "56", "63", "70", "77", "84", "91", "98", "105"})

#Region "Methods"
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        If MyBase.Table_Version = TableVersion.Version1 Then

            CopyDataVer1(data_direction)

        End If

    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        'initialize var with a start offset because the first 2 bytes are the sending IP
        Dim offset As Integer = 1

        If conv_buf Is Nothing Then
            ReDim conv_buf(m_intTotalTableDataSize)
        End If

        ' Used in both directions. On send it is filled from the curve before conversion; on
        ' receive, the value from ElementConverter is divided afterward, so the order of the three
        ' steps matters. Example: 1.234 is sent as 1234, and a received 1234 becomes 1.234.
        Dim temp_var As Short = 0

        For i As Integer = 0 To _Curve.Length - 1

            If data_direction = DataDirection.ViewToTransmit Then

                ' CShort rounds to the nearest integer and throws beyond the Short range;
                ' ValueValidation's 32.766 cap keeps the product within it.
                temp_var = CShort(_Curve(i) * 1000)

            End If

            ElementConverter(conv_buf, temp_var, data_direction, offset, IsBigEndian)

            If data_direction = DataDirection.TransmitToView Then

                _Curve(i) = temp_var / 1000

            End If

        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        'We are using another way to create this table , we have to override this function

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        'We are using another way to create this table , we have to override this function


    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min, max As Object
        Dim new_value As Object

        min = 0
        max = 0

        new_value = dg_table(row_num, col_num) 'to check if we can convert it to a number

        ' Any exception from the numeric checks is handled like a non-numeric entry, and the
        ' previous value is restored.
        Try

            If CheckMinus(new_value) = False Or IsNumeric(new_value) = False Then

                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub

            End If

        Catch ex As Exception

            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub

        End Try

        ' Only columns 1 and 2 get a real range; other columns keep min and max of 0.
        Select Case col_num

            Case 1 To 2

                min = 0.0
                max = 32.766

        End Select

        If CheckMinMaxValue(new_value, min, max) = False Then
            ShowMinMaxMsg(Language("Ac2_Msg0"), min, max)

            dg_table(row_num, col_num) = help_array(row_num, col_num)

            Exit Sub

        End If

        help_array(row_num, col_num) = new_value

    End Sub

    ''' <summary>
    ''' Sends conv_buf with this table's command ID, version and total data size, so the buffer has
    ''' to be packed by CopyData beforehand.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean

        ' transmit data to the main manager (internal function)

        Return MyBase.TransmitData(conv_buf, Primery, m_intTableCommandID, CType(MyBase.Table_Version, TableVersion), CType(m_intTotalTableDataSize, UShort), offset, CByte(2))

    End Function


#End Region

End Class

#End Region

#Region "CurveMale-CurveFemale"
''' <summary>
''' Male curve under command ID 32; it differs from CurveFemale only in its command ID.
''' </summary>
Public Class CurveMale

    Inherits Curve

    Public Sub New()

        Me.m_intTableCommandID = 32
        Me.m_strTableName = "Male Female Curve"

    End Sub

End Class

''' <summary>
''' Female curve under command ID 29, with the same table name as CurveMale.
''' </summary>
Public Class CurveFemale

    Inherits Curve

    Public Sub New()

        Me.m_intTableCommandID = 29
        Me.m_strTableName = "Male Female Curve"

    End Sub


End Class
#End Region
