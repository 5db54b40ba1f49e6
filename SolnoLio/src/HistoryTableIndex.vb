' Defines index tables that each report one controller history index. HistoryTableIndex hides the
' base UInt32 index behind an Integer field and returns that field. The alarm (command 87), events
' (91, reusing the alarm logic) and view (80) classes read the index from conv_buf in CopyData.
' HistoryViewIndex can also reset the index to zero on the controller.
Imports DalnoMex.Utilities
Imports DalnoMex

Public Class HistoryTableIndex
    Inherits HistoryPropertyBaseTable

    ''' <summary>
    ''' Shadows hides the UInt32 field, so HistoryPropertyBaseTable's own code still uses that one,
    ''' while members here and in subclasses use this Integer.
    ''' </summary>
    Protected Shadows m_intCurrentControllerTableIndex As Integer

    Public Overrides ReadOnly Property CurrentControllerTableIndex() As Long
        Get
            Return m_intCurrentControllerTableIndex
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' The direction is fixed at SendData, whatever data_direction is passed.
        ElementConverter(conv_buf, m_intCurrentControllerTableIndex, DataDirection.SendData, 1, IsBigEndian)
    End Sub
End Class

Public Class HistoryAlarmIndex
    Inherits HistoryTableIndex

    Public Sub New()
        m_intTableCommandID = 87
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Two bytes, because the index arrives as one Short.
        m_intTotalTableDataSize = 2
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim shortTempVal As Short

        ElementConverter(conv_buf, shortTempVal, DataDirection.SendData, 1)
        m_intCurrentControllerTableIndex = shortTempVal

        ' A negative reading such as -1 is stored as 0.
        If m_intCurrentControllerTableIndex < 0 Then m_intCurrentControllerTableIndex = 0

    End Sub

End Class

Public Class HistoryEventsIndex
    Inherits HistoryAlarmIndex

    Public Sub New()
        m_intTableCommandID = 91
    End Sub
End Class

Public Class HistoryViewIndex
    Inherits HistoryTableIndex

    Public Function ResetControllerIndex() As Boolean
        Dim conversion_result As Int32

        Try
            ' The field is zeroed, copied into an Int32, and written to conv_buf with ReceiveData
            ' before TransmitData sends it to the controller. Any exception gives False.
            m_intCurrentControllerTableIndex = 0
            conversion_result = m_intCurrentControllerTableIndex
            ElementConverter(conv_buf, conversion_result, DataDirection.ReceiveData, 1)
            ResetControllerIndex = TransmitData(CByte(m_intControllerID), 0, 0)

        Catch e As System.Exception
            ResetControllerIndex = False
            Exit Function

        End Try
    End Function

    Public Sub New()
        m_intTableCommandID = 80
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim intTempVal As Integer

        ElementConverter(conv_buf, intTempVal, DataDirection.SendData, 1)
        m_intCurrentControllerTableIndex = intTempVal
    End Sub
End Class
