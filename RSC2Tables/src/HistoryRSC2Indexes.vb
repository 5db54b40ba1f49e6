' Reads one Short from the controller for table command 24 and stores it as the base class's
' current controller table index.
Imports DalnoMex
Imports SolnoLio

Public Class HistoryRSC2Indexes
    Inherits HistoryTableIndex

    Sub New()
        MyBase.New()
        MyBase.m_intTableCommandID = 24
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The size is set after the base call, so this value stays in place whatever the base
        ' initialization set.
        MyBase.m_intTotalTableDataSize = 2
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim TotalnDX As Short = Nothing
        Dim DataSize As Short = 1
        ' DataDirection.Receive is passed whatever data_direction holds, so this table only reads
        ' from conv_buf.
        Utilities.ElementConverter(conv_buf, TotalnDX, DataDirection.Receive, DataSize, IsBigEndian)
        MyBase.m_intCurrentControllerTableIndex = TotalnDX
    End Sub

End Class
