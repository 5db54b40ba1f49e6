' Reads the controller's current alarm-history position under command 88 as a two-byte value.
Imports DalnoMex
Imports SolnoLio

Public Class HistoryAlarmIndex
    Inherits HistoryTableIndex


  
    Public Sub New()
        MyBase.m_intTableCommandID = 88


    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Set after the base call, so the two-byte size replaces whatever the base initialization
        ' set.
        MyBase.m_intTotalTableDataSize = 2
    End Sub


    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim ControllerIndex As Short
        ' Always reads a Short from buffer position 1, whatever data_direction asks for.
        ElementConverter(conv_buf, ControllerIndex, DataDirection.BufferToStruct, 1)
        m_intCurrentControllerTableIndex = ControllerIndex

    End Sub


End Class
