' Reads a controller-side table index from the conversion buffer as a Short and stores it in the
' inherited current-index field, clamping negatives to 0. It always reads in the controller-to-PC
' direction, whatever direction is passed.
Imports DalnoMex
Imports SolnoLio
Imports DalnoMex.Utilities
Public Class HistoryAlarmIndex
    Inherits HistoryTableIndex
    Public Sub New()


        m_intTableCommandID = 88

    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' This runs after the base initialisation, so the two-byte size, matching the single
        ' Short, overrides any size the base set.
        m_intTotalTableDataSize = 2

    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        Dim ind_tmp As Short
        ElementConverter(conv_buf, ind_tmp, DataDirection.ControllerToPC, 1)
        m_intCurrentControllerTableIndex = ind_tmp
        If m_intCurrentControllerTableIndex < 0 Then
            m_intCurrentControllerTableIndex = 0
        End If

    End Sub



End Class
