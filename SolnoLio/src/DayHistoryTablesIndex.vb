''' <summary>
''' Sets the history index from the growth day instead of from controller data. After the base
''' initialization, a negative m_intGrowthDay is raised to zero and copied into the Integer index
''' that HistoryTableIndex declares and returns through CurrentControllerTableIndex. The three
''' ReadData overloads return True without reading anything, and CopyData leaves the buffer
''' untouched.
''' </summary>
Public Class DayHistoryTablesIndex
    Inherits HistoryTableIndex

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        If m_intGrowthDay < 0 Then m_intGrowthDay = 0
        m_intCurrentControllerTableIndex = m_intGrowthDay
    End Sub

    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal Secondery As Byte, ByVal offset As System.UInt16) As Boolean
        Return True
    End Function

    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal bytes_to_read As System.UInt16, ByVal offset As System.UInt16) As Boolean
        Return True
    End Function

    Public Overrides Function ReadData(ByRef buffer() As Byte, ByVal Primary As Byte, ByVal TableCommand As Byte, ByVal TableSize As System.UInt16, ByVal Offset As System.UInt16, ByVal TableVersion As DalnoMex.TableVersion) As Boolean
        Return True
    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

    End Sub

End Class
