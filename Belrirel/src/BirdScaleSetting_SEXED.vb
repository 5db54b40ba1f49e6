' Implements the sexed bird scale mode as a six-row table: begin and end times, two range bytes
' and two reference weights, of which only the range bytes are stored here. Times and weights live
' in shared ScaleTimes and ScaleReference objects found by type name in InitializeTable. Each
' public override dispatches on Table_Version and acts only for version 6. Transmitting sends this
' table first, then each shared object after packing its data.
Imports DalnoMex
Imports SolnoLio

''' <summary>
''' Range has two bytes, index 0 and 1; VBFixedArray only describes the size, so Initialize must
''' allocate it before use, as the constructor does.
''' </summary>
Structure BirdScale_Struct
    <VBFixedArray(1)> Dim Range() As Byte
    Sub Initialize()
        ReDim Range(1)
    End Sub
End Structure
Partial Public Class BirdScaleSetting_SEXED
    Inherits cTable
    Private scale_sexed As BirdScale_Struct
    Private m_objRefWeight As ScaleReference
    Private m_objScaleTimes As ScaleTimes

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 135
        _ShowColumnsHeader = False
        scale_sexed.Initialize()
        enable_send_to = True   'Send to unit supported
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' A type listed more than once keeps its last instance; a missing one leaves its field
        ' Nothing, which TransmitData skips but the grid and struct update methods do not.
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "ScaleReference"
                    m_objRefWeight = _RelatedObjects(i)
                Case "ScaleTimes"
                    m_objScaleTimes = _RelatedObjects(i)
            End Select
        Next
    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        ' Stops at the first failed send: this table, then the reference weights, then the times;
        ' each shared object is packed with DataDirection.Write just before its send.
        If Not MyBase.TransmitData(Primery, Secondery, offset) Then Return False
        If Not m_objRefWeight Is Nothing Then
            m_objRefWeight.CopyData(DataDirection.Write)
            If Not m_objRefWeight.TransmitData(Primery, Secondery, offset) Then Return False
        End If
        If Not m_objScaleTimes Is Nothing Then
            m_objScaleTimes.CopyData(DataDirection.Write)
            If Not m_objScaleTimes.TransmitData(Primery, Secondery, offset) Then Return False
        End If
        Return True
    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Only version 6 has a layout; any other version leaves the buffer and struct untouched.
        Select Case Table_Version
            Case 6 : CopyDataVer6(data_direction)
        End Select
    End Sub
    Private Sub CopyDataVer6(ByVal data_direction As DataDirection)
        Try
            ' Each range is one byte, converted in order Range(0) then Range(1), matching their
            ' order in the buffer.
            Dim num_bytes As Integer = 1
            Utilities.ElementConverter(conv_buf, scale_sexed.Range(0), data_direction, num_bytes, IsBigEndian)
            Utilities.ElementConverter(conv_buf, scale_sexed.Range(1), data_direction, num_bytes, IsBigEndian)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdScaleSetting_SEXED::CopyDataVer5")
        End Try

    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' For other versions the function ends without Return, so it yields the default False.
        Select Case Table_Version
            Case 6 : Return DisplayDataGridVer6(dg_display)
            Case Else
        End Select
    End Function
    Private Function DisplayDataGridVer6(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Try
            ' Column 0 holds read-only labels, column 1 the editable values.
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(0).ReadOnly = True
            ' Rows 0 and 1 are times, 2 and 3 whole-number ranges, 4 and 5 weights.
            dg_display.RowFormat(0) = "{0:00:00}"
            dg_display.RowFormat(1) = "{0:00:00}"
            dg_display.RowFormat(2) = "{0:0}"
            dg_display.RowFormat(3) = "{0:0}"
            ' Weights show three decimals in kg and two otherwise, so 1.5 displays as 1.500 in kg
            ' and 1.50 in other units.
            If weight_unit = WeightUnits.kg Then
                dg_display.RowFormat(4) = "{0:0.000}"
                dg_display.RowFormat(5) = "{0:0.000}"
            Else
                dg_display.RowFormat(4) = "{0:0.00}"
                dg_display.RowFormat(5) = "{0:0.00}"
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdScaleSetting_SEXED::DisplayDataGrid5")
        End Try
        ' Returns True even when a formatting step threw.
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        Select Case Table_Version
            Case 6
                ' Version 6 is 2 columns by 6 rows; other versions keep the previous counts.
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 6
        End Select
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Select Case Table_Version
            Case 6 : UpdateDataGridVer6(dg_table)
            Case Else
        End Select
    End Sub
    Private Sub UpdateDataGridVer6(ByRef dg_table As DalnoMex.datagridTable)
        Try
            For row_num As Integer = 0 To m_intTableTotalRows - 1
                ' Labels use language keys PPE_Scale_Sexed0 through PPE_Scale_Sexed5, one per row.
                dg_table(row_num, 0) = Language("PPE_Scale_Sexed" & CStr(row_num))
            Next

            dg_table(0, 1) = Utilities.FromNumToTime(m_objScaleTimes.BeginTime)
            dg_table(1, 1) = Utilities.FromNumToTime(m_objScaleTimes.EndTime)
            dg_table(2, 1) = scale_sexed.Range(0)
            dg_table(3, 1) = scale_sexed.Range(1)
            ' Indexes 0 and 1 of the reference object fill rows 4 and 5 through WeightToView;
            ' UpdateStructVer6 writes them back through WeightToTransmit.
            dg_table(4, 1) = WeightToView(m_objRefWeight(0))
            dg_table(5, 1) = WeightToView(m_objRefWeight(1))
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdScaleSetting_SEXED::UpdateDataGridVer5")
        End Try
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Other versions leave the struct and shared objects unchanged and AbortTransmit as
        ' passed.
        Select Case Table_Version
            Case 6 : UpdateStructVer6(dg_table, dg_display, AbortTransmit)
            Case Else
        End Select
    End Sub
    Private Sub UpdateStructVer6(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay, ByRef AbortTransmit As Boolean)
        Try
            ' Ranges come from the display grid, the rest from the table. A range outside 0 to 255
            ' throws on the Byte assignment; the error is shown and the send stopped, though the
            ' values assigned above it are already kept.
            m_objScaleTimes.BeginTime = Utilities.FromTimeToNum(dg_table(0, 1))
            m_objScaleTimes.EndTime = Utilities.FromTimeToNum(dg_table(1, 1))
            scale_sexed.Range(0) = dg_display.Item(2, 1)
            scale_sexed.Range(1) = dg_display.Item(3, 1)
            m_objRefWeight(0) = WeightToTransmit(dg_table(4, 1))
            m_objRefWeight(1) = WeightToTransmit(dg_table(5, 1))
        Catch ex As Exception
            AbortTransmit = True
            MessageBox.Show(ex.Message, "BirdScaleSetting_SEXED::UpdateStructVer2")
        End Try
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ' Validation likewise acts only for version 6.
        Select Case Table_Version
            Case 6 : ValueValidationVer6(row_num, col_num, dg_table)
            Case Else
        End Select
    End Sub
End Class
