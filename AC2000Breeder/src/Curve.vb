' Holds a 16-point curve of Single values for one bird sex and moves it between the PC and the
' device as Short values scaled by 1000. CurveFemale and CurveMale each own one curve and differ
' only in the command ID they send with. MaleFemaleCurve is the female table, and it reaches the
' male table through the related objects passed to InitializeTable. Its grid shows both curves
' side by side, UpdateStruct writes edits back into both arrays, and TransmitData sends the female
' buffer and then packs and sends the male one. InitializeTable must run before the grid and
' transmit methods, because they all use the linked male object.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

Public Class Curve
    Inherits cAC2000Table
    Protected _BirdSex As BirdSex
    ''' <summary>
    ''' Sixteen entries, indexes 0 to 15, matching the 16 grid rows set in MaleFemaleCurve; values
    ''' are kept in device units divided by 1000.
    ''' </summary>
    Protected _Curve(15) As Single

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Only table version 1 has a layout; for any other version CopyData leaves both the array
        ' and the buffer untouched.
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim start_index As Integer = 1
        Dim l_Value As Short

        If conv_buf Is Nothing Then
            ' The buffer is created once and reused on later calls; ReDim with an upper bound of
            ' m_intTotalTableDataSize gives one element more than that number.
            ReDim conv_buf(m_intTotalTableDataSize)
        End If

        ' l_Value is taken from the curve times 1000 only when sending. When receiving, ElementConverter
        ' fills it and it is divided, so device 1234 becomes 1.234.
        For i = 0 To _Curve.Length - 1
            If data_direction = DalnoMex.DataDirection.WindowsToDevice Then
                ' Converting the product to Short rounds to the nearest whole number and fails
                ' past 32767, which is why ValueValidation caps entries at 32.766, or 32766 once
                ' scaled.
                l_Value = _Curve(i) * 1000
            End If

            Utilities.ElementConverter(conv_buf, l_Value, data_direction, start_index, IsBigEndian)

            If data_direction = DalnoMex.DataDirection.DeviceToWindows Then
                _Curve(i) = l_Value / 1000
            End If
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

    End Function

    ''' <summary>
    ''' Default indexer, so other tables can read and write a curve point as obj(i); an index
    ''' outside 0 to 15 raises an out-of-range exception.
    ''' </summary>
    Public Default Property b(ByVal index As Integer) As Single
        Get
            Return _Curve(index)
        End Get
        Set(value As Single)
            _Curve(index) = value
        End Set
    End Property

    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim min_value As Object = 0
        Dim max_value As Object = 0
        Dim cell_value As Object = dg_table.Item(row_num, col_num)
        Try
            ' Negative or non-numeric input, or an exception from either check, restores the last
            ' accepted value held in help_array.
            If Utilities.CheckMinus(cell_value) And IsNumeric(cell_value) Then
            Else 'the cell value is minus or not numeric
                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
        Catch ex As Exception
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End Try

        ' Only the two curve columns get a range; any other column keeps 0 to 0.
        Select Case col_num
            Case 1, 2
                min_value = 0.0
                max_value = 32.766
        End Select

        If Not Utilities.CheckMinMaxValue(cell_value, min_value, max_value) Then
            Utilities.ShowMinMaxMsg(Language("Ac2_Msg0"), min_value, max_value)
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
        Else
            ' An accepted value becomes the fallback for later rejected edits of the same cell.
            help_array(row_num, col_num) = cell_value
        End If


    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean

        ' Sends conv_buf as it stands, so CopyData must have filled it beforehand.
        Return TransmitData(conv_buf, Primery, Secondery, m_intTableCommandID, Table_Version, m_intTotalTableDataSize, offset, 2)

    End Function
End Class
Public Class CurveMale
    Inherits Curve
    Public Sub New()
        _BirdSex = BirdSex.Male
        ' The command ID, 32 here and 29 in CurveFemale, is the only thing that sets the two curve
        ' tables apart when sending.
        MyBase.m_intTableCommandID = 32
        m_strTableName = "Male Female Curve"
    End Sub

End Class
Public Class CurveFemale
    Inherits Curve

    Public Sub New()
        _BirdSex = BirdSex.Female
        m_intTableCommandID = 29
        m_strTableName = "Male Female Curve"
    End Sub


End Class
''' <summary>
''' Female table whose own _Curve fills grid column 1, paired with a separate CurveMale object for
''' column 2.
''' </summary>
Public Class MaleFemaleCurve
    Inherits CurveFemale
    Private m_objCurveMale As CurveMale

    Public Sub New()
        m_strTableName = "Male Female Curve"
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i = 0 To _RelatedObjects.Count - 1
            Dim ClassName = _RelatedObjects.Item(i).GetType.Name
            ' Matching is by exact runtime type name, so a subclass of CurveMale is not picked up;
            ' if none is found, the male reference stays Nothing.
            If ClassName = "CurveMale" Then
                m_objCurveMale = _RelatedObjects.Item(i)
            End If
        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnFormat(1) = "{0:0.000}"
        dg_display.ColumnFormat(2) = "{0:0.000}"
        dg_display.TheDataGrid.Columns.Item(0).HeaderText = CStr(Language("Day"))
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = CStr(Language("Female"))
        dg_display.TheDataGrid.Columns.Item(2).HeaderText = CStr(Language("Male"))
        Return True
    End Function


    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 16
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        For i = 0 To Me.m_intTableTotalRows - 1
            dg_table.Item(i, 0) = Language("BreederCurve" & CStr(i))
            ' Both curve columns are written as text with three decimals, e.g. 1.2 shows as 1.200.
            dg_table.Item(i, 1) = String.Format("{0:0.000}", _Curve(i))
            dg_table.Item(i, 2) = String.Format("{0:0.000}", m_objCurveMale(i))
        Next
        ' Seeds help_array with the displayed values, so the first rejected edit has a value to
        ' fall back to.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        For i = 0 To Me.m_intTableTotalRows - 1
            ' Val returns 0 for text it cannot read. Entries are stored unscaled, and CopyDataVer1
            ' scales them by 1000 when sending, e.g. 1.234 becomes 1234.
            _Curve(i) = Val(dg_table.Item(i, 1))
            ' The male column is written through the default property of the linked CurveMale, not
            ' into this object's own array.
            m_objCurveMale.b(i) = Val(dg_table.Item(i, 2))
        Next
    End Sub
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        ' Both the female and the male send results decide the return value.
        Dim l_FemaleSent As Boolean = MyBase.TransmitData(Primery, Secondery, offset)
        ' Only the male buffer is refreshed here; the female conv_buf is sent as it already stood.
        m_objCurveMale.CopyData(DalnoMex.DataDirection.WindowsToDevice)
        ' The male send runs even when the female send failed, since the female result is captured
        ' first.
        Return m_objCurveMale.TransmitData(Primery, Secondery, offset) And l_FemaleSent

    End Function

End Class
