' Holds one integer reading per water meter and shows them as a read-only grid of two
' label-and-quantity pairs per row. InitializeTable must run first, because it sizes the reading
' array from the group's write-read meter count, sets the record size and builds the meter labels.
' CopyData then moves readings between that array and conv_buf in meter order. SetRowsAndColsNum
' and ConvertDataFromStructureToDataTable lay the readings out as four columns, with half the
' meters on each side of a row.
Imports DalnoMex

Public Class HK_WaterMeter
    Inherits cPlatinumProTable
    Protected Structure HK_WaterMeter_Struct

        Dim WaterMeter() As Integer
        Public Sub New(ByVal TotalWaterMeter As Integer)
            ' ReDim takes an upper bound, so the array gets one more slot than there are meters;
            ' only the first count slots are copied or shown.
            ReDim WaterMeter(TotalWaterMeter)
        End Sub
    End Structure

    Protected m_structHK As HK_WaterMeter_Struct
    Protected m_strListWaterMeter As New List(Of String)
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 258
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_structHK = New HK_WaterMeter_Struct(m_objDevicesGroupsManager.MaxDevicesInGroup("WaterMeter", TypeOfIO.WriteRead))

        m_intRecordSize = struct_size

        ' Labels are numbered from 1, so list index i-1 names meter i; a second initialization (the hot key's) starts them over.
        m_strListWaterMeter.Clear()
        For i As Short = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("WaterMeter", TypeOfIO.WriteRead)
            m_strListWaterMeter.Add(Language("History_Water") & " " & i)
        Next

    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim idx As Integer = 1
        ' Meters are visited from index 0 upward, and the same idx, starting at 1, goes to every
        ' conversion, so the buffer layout follows meter order.
        For i As Integer = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("WaterMeter", TypeOfIO.WriteRead) - 1
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_structHK.WaterMeter(i), data_direction, idx)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Columns 0 and 2 hold meter labels and columns 1 and 3 hold their quantities, so the
        ' header texts repeat for each pair.
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.ColumnHeadersHeight = 27

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_R_Layout1")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("Sys_WaterAndFeed_Struct.Quantity")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_R_Layout1")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("Sys_WaterAndFeed_Struct.Quantity")

        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        ' Each row holds two meters, so 20 meters give 10 rows; CInt rounds an exact half to even,
        ' so 21 meters also give 10.
        m_intTableTotalRows = CInt(m_objDevicesGroupsManager.MaxDevicesInGroup("WaterMeter", TypeOfIO.WriteRead) / 2)
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        ' The loop walks only the left half of the meters, converting i back to an integer index
        ' at each use.
        For i As Double = 0 To (m_strListWaterMeter.Count / 2) - 1

            dg_table(CInt(i), 0) = m_strListWaterMeter.Item(CInt(i))
            dg_table(CInt(i), 1) = String.Format("{0:0}", m_structHK.WaterMeter(CInt(i)))

            ' The right pair starts at half the meter count, so with 20 meters row 0 shows meters 1 and
            ' 11.
            dg_table(CInt(i), 2) = m_strListWaterMeter.Item(CInt(i + (m_strListWaterMeter.Count \ 2)))
            dg_table(CInt(i), 3) = String.Format("{0:0}", m_structHK.WaterMeter(CInt(i + (m_strListWaterMeter.Count \ 2))))
        Next
    End Sub
End Class
