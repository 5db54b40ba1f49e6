' Edits a six-row settings table holding a begin time, an end time, two female range values and
' two male range values, and sends it together with a companion ScaleTimes object. InitializeTable
' picks the ScaleTimes instance out of the related objects. The ranges live in scale_mixed and the
' times live in that ScaleTimes object. Data moves from conv_buf through CopyData into the
' structure, then into the grid via ConvertDataFromStructureToDataTable, and back through
' UpdateStruct before TransmitData sends this table followed by the ScaleTimes table. Each
' versioned entry point acts only when Table_Version is 6.
Partial Public Class BirdScaleSetting_MIXED
    Inherits SolnoLio.cTable

    Dim scale_mixed As BirdScaleSetting_MIXED_Struct
    Dim m_objScaleTimes As Belrirel.ScaleTimes
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 134
        _ShowColumnsHeader = False
        ' Prepares the structure before CopyData or the grid code index its Male_Range and
        ' Female_Range arrays.
        scale_mixed.Initialize()
        enable_send_to = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Matches on the runtime type name, so a later ScaleTimes in the list replaces an earlier
        ' one; with none, m_objScaleTimes stays Nothing and TransmitData sends only this table.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects.Item(i).GetType.Name
                Case "ScaleTimes"
                    m_objScaleTimes = CType(_RelatedObjects.Item(i), ScaleTimes)
            End Select
        Next
    End Sub
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        If Not (MyBase.TransmitData(Primery, Secondery, offset)) Then
            Return False
        End If
        If Not m_objScaleTimes Is Nothing Then
            ' The times are edited on the ScaleTimes object, so its buffer is refreshed from its
            ' fields before it is sent with the same Primery, Secondery and offset as this table.
            m_objScaleTimes.CopyData(DalnoMex.DataDirection.WriteToBuffer)
            ' A False here is returned even though this table's own data has already been sent by
            ' the base call.
            If Not m_objScaleTimes.TransmitData(Primery, Secondery, offset) Then
                Return False
            End If
        End If

        Return True

    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 6 Then
            CopyDataVer6(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer6(ByVal data_direction As DalnoMex.DataDirection)

        Try

            ' Buffer layout starts at offset 1 as Male_Range(0), Male_Range(1), Female_Range(0),
            ' Female_Range(1); the same index variable is carried through each call so reads and
            ' writes follow this order.
            Dim index As Integer = 1
            DalnoMex.Utilities.ElementConverter(conv_buf, scale_mixed.Male_Range(0), data_direction, index, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, scale_mixed.Male_Range(1), data_direction, index, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, scale_mixed.Female_Range(0), data_direction, index, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, scale_mixed.Female_Range(1), data_direction, index, IsBigEndian)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdScaleSetting_MIXED::CopyDataVer5")
        End Try

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' For any other version nothing is returned, so the function yields the Boolean default
        ' False.
        If Table_Version = 6 Then
            Return (DisplayDataGridVer6(dg_display))
        End If
    End Function

    Private Function DisplayDataGridVer6(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Try
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(0).ReadOnly = True

            ' Rows 0 and 1 hold times and use a two-pair pattern; rows 2 to 5 hold the range
            ' values as whole numbers.
            dg_display.RowFormat(0) = "{0:00:00}"
            dg_display.RowFormat(1) = "{0:00:00}"
            dg_display.RowFormat(2) = "{0:0}"
            dg_display.RowFormat(3) = "{0:0}"
            dg_display.RowFormat(4) = "{0:0}"
            dg_display.RowFormat(5) = "{0:0}"
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdScaleSetting_MIXED::DisplayDataGrid5")
            Return False
        End Try
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        ' Six rows: begin time, end time, two female values, two male values.
        m_intTableTotalRows = 6
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 6 Then
            UpdateDataGridVer6(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer6(ByRef dg_table As DalnoMex.datagridTable)

        Try

            For x As Integer = 0 To m_intTableTotalRows - 1
                ' Labels come from keys PPE_Scale_Mixed0 through PPE_Scale_Mixed5.
                dg_table(x, 0) = Language("PPE_Scale_Mixed" & x)
            Next


            ' Needs InitializeTable to have found a ScaleTimes object; otherwise this throws and
            ' the Catch reports it.
            dg_table(0, 1) = DalnoMex.Utilities.FromNumToTime(m_objScaleTimes.BeginTime)
            dg_table(1, 1) = DalnoMex.Utilities.FromNumToTime(m_objScaleTimes.EndTime)
            ' The grid shows female before male, the reverse of the buffer order in CopyDataVer6.
            dg_table(2, 1) = scale_mixed.Female_Range(0)
            dg_table(3, 1) = scale_mixed.Female_Range(1)
            dg_table(4, 1) = scale_mixed.Male_Range(0)
            dg_table(5, 1) = scale_mixed.Male_Range(1)
            UpdateHelpArray(dg_table)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdScaleSetting_MIXED::UpdateDataGridVer5")
        End Try

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Table_Version = 6 Then
            UpdateStructVer6(dg_table, dg_display, AbortTransmit)
        End If

    End Sub
    Private Sub UpdateStructVer6(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay, ByRef AbortTransmit As Boolean)

        Try
            ' Times are converted back to numbers from the grid table, while the ranges are read
            ' from dg_display; each value returns to the same field it was shown from.
            m_objScaleTimes.BeginTime = DalnoMex.Utilities.FromTimeToNum(dg_table(0, 1))
            m_objScaleTimes.EndTime = DalnoMex.Utilities.FromTimeToNum(dg_table(1, 1))
            scale_mixed.Female_Range(0) = dg_display.Item(2, 1)
            scale_mixed.Female_Range(1) = dg_display.Item(3, 1)
            scale_mixed.Male_Range(0) = dg_display.Item(4, 1)
            scale_mixed.Male_Range(1) = dg_display.Item(5, 1)
        Catch ex As Exception
            ' Any conversion failure flags the caller to cancel sending.
            AbortTransmit = True
            MessageBox.Show(ex.Message, "BirdScaleSetting_MIXED::UpdateStructVer5")

        End Try
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 6 Then
            ValueValidationVer6(row_num, col_num, dg_table)
        End If
    End Sub
End Class
