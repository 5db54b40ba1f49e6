' Holds a two-byte active range for table command 35 and moves it between the controller buffer
' and a two-row grid. CopyData exchanges the two bytes with conv_buf,
' ConvertDataFromStructureToDataTable writes them into column 1, and UpdateStruct reads that
' column back into the list. ActiveRangeBroiler and ActiveRangeBreeder keep this data handling and
' differ only in the labels they put in column 0.
Imports DalnoMex
Imports SolnoLio

Public Class ActiveRange
    Inherits cRSC2Table

    ''' <summary>
    ''' Index 0 is the row 0 value and index 1 is the row 1 value. CopyData and
    ''' ConvertDataFromStructureToDataTable index the list directly, so it must never hold fewer
    ''' than two entries.
    ''' </summary>
    Protected m_lstActiveRange As List(Of Byte)

    Sub New()
        MyBase.m_intTableCommandID = 35
        _ShowColumnsHeader = False
        m_intTotalTableDataSize = 2
        ' New Byte(1) {} has upper bound 1, so the list starts as two zero bytes and indexes 0 and
        ' 1 exist before any data arrives.
        m_lstActiveRange = New List(Of Byte)(New Byte(1) {})
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim DataSize As Integer = 1
        ' Each call converts one element (DataSize 1), and index 0 goes before index 1. The list
        ' item is passed ByRef through its indexer, so Visual Basic writes the converted value
        ' back into the list after the call.
        Utilities.ElementConverter(conv_buf, m_lstActiveRange(0), data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_lstActiveRange(1), data_direction, DataSize, IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnWidth(0) = 150
        dg_display.ColumnWidth(1) = 250
        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Try
            ' Rows 0 and 1 of column 1 hold the bytes. These are the same cells that UpdateStruct
            ' reads back.
            dg_table.AddData(m_lstActiveRange(0), 0, 1)
            dg_table.AddData(m_lstActiveRange(1), 1, 1)
            UpdateHelpArray(dg_table)
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "ActiveRange::UpdateDataGrid")
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim lByte As Byte = Nothing
        Try
            ' The list is rebuilt in row order. It must end with exactly two entries, because
            ' CopyData reads indexes 0 and 1.
            ' A cell value that cannot convert to Byte raises an exception. The exception is
            ' reported in the message box below.
            lByte = dg_display(0, 1)
            Dim lByte2 As Byte = dg_display(1, 1)
            ' The list is cleared only after both cells have converted, so a failed read leaves
            ' the old pair intact.
            m_lstActiveRange.Clear()
            m_lstActiveRange.Add(lByte)
            m_lstActiveRange.Add(lByte2)
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "ActiveRange::UpdateStruct")
            AbortTransmit = True
        End Try
    End Sub

End Class

''' <summary>
''' Row 0 is labelled as the lower bound and row 1 as the upper bound, so m_lstActiveRange(0) is the
''' lower value and m_lstActiveRange(1) is the upper value.
''' </summary>
Public Class ActiveRangeBroiler
    Inherits ActiveRange

    Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' The base call sets alignment, widths and read-only before the labels are written.
        MyBase.PrepareGridForDisplay(dg_display)
        dg_display.Item(1, 0) = Language("ActiveRangeUpper")
        dg_display.Item(0, 0) = Language("ActiveRangeLower")
        Return True
    End Function
End Class

''' <summary>
''' Both rows are labelled as upper values, one for each scale: row 0 for scale 1 and row 1 for
''' scale 2.
''' </summary>
Public Class ActiveRangeBreeder
    Inherits ActiveRange

    Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        MyBase.PrepareGridForDisplay(dg_display)
        dg_display.Item(0, 0) = String.Format("{0} {1}", Language("ActiveRangeUpper"), Language("RSC2_Scale1"))
        dg_display.Item(1, 0) = String.Format("{0} {1}", Language("ActiveRangeUpper"), Language("RSC2_Scale2"))
        Return True
    End Function
End Class
