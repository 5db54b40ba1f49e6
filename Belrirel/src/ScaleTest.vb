' Reads four unsigned A/D readings from the shared conversion buffer and shows them in a read-only
' grid of two rows and five columns, acting only when Table_Version is 1. Column 0 holds the row
' captions. Row 0 holds each scale's layout label from the ScaleLayout related object, and row 1
' holds the raw reading. Nothing is edited or written back.
Imports DalnoMex


Public Class ScaleTest
    Inherits SolnoLio.cTable

    Private m_objScaleLayout As ScaleLayout
    Private a_to_d(3) As UShort

#Region "Public Function"

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 91

        ' Indicaties if to show unit Identifier and serial number in the table caption
        _ShowColumnsHeader = True

        m_boolRefreshTable = True
    End Sub

   
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        For i As Int32 = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "ScaleLayout"
                    m_objScaleLayout = _RelatedObjects(i)
            End Select
        Next
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Enter here the code for copying from/to a byte() array

        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        '18.6-Getting Real Values from A/D Readouts
        Dim str_index As Integer = 1
        Dim j As Int32

        Try
            j = 0
            ' Each UShort takes two bytes, so j counts readings: a data size of 8 gives j from 0
            ' to 3 and fills a_to_d. Any exception here is shown in a message box and not
            ' rethrown.
            For i As Integer = 1 To m_intTotalTableDataSize Step 2
                Utilities.ElementConverter(conv_buf, a_to_d(j), data_direction, str_index, IsBigEndian)
                j += 1
            Next i
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ScaleTest::CopyDataVer1")
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns.Item(0).HeaderText = " "
        dg_display.TheDataGrid.ReadOnly = True

        '' Prepare the Table columns for display
        For i As Integer = 1 To m_intTableTotalColumns - 1
            ' Data columns are headed by number only, giving -- 1 -- through -- 4 --.
            dg_display.TheDataGrid.Columns.Item(i).HeaderText = "-- " & i & " --"
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intTableTotalRows = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        'Scale_Test
        '------------

        Try
            dg_table(0, 0, -1) = Language("PPE_Test_Scale0")
            dg_table(1, 0, -1) = Language("PPE_Test_Scale1")

            ' Column i shows scale i - 1, so columns 1 to 4 map to layout entries and readings 0
            ' to 3.
            For i As Integer = 1 To m_intTableTotalColumns - 1
                dg_table(0, i, -1) = Language("PPE_Scale_Combo" & m_objScaleLayout(i - 1).ToString)
                dg_table(1, i, -1) = a_to_d(i - 1)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ScaleTest::UpdateDataGridVer1")
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        'There is no update structure option here
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Int32, ByVal col_num As Int32, ByRef dg_table As datagridTable)
        'There is no value validation option here
    End Sub


#End Region

End Class
