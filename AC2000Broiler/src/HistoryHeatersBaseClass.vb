' Holds one Short heater active-time value per growth day and exposes it through the indexed
' default property. InitializeTable sizes the array from m_intGrowthDay after the base setup, and
' CopyData then passes each of those entries to ElementConverter with conv_buf, so InitializeTable
' has to run first.
Imports SolnoLio
Imports DalnoMex.Utilities

Public Class HistoryHeatersBaseClass
    Inherits cEmptyTable

    Private m_arrayIntHeaterActiveTime() As Short
    Default Public ReadOnly Property HeaterActiveTime(Index As Integer) As Short
        Get
            Return m_arrayIntHeaterActiveTime(Index)
        End Get
    End Property

    Public ReadOnly Property NumberOfRowData As Short
        Get
            Return m_arrayIntHeaterActiveTime.Length
        End Get
    End Property
    Public Sub New()

        struct_size = 2


        m_intRecordSize = struct_size

    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


        ' ReDim takes the upper bound, so an m_intGrowthDay of 40 gives indexes 0 to 39, and 0
        ' gives an empty array.
        ReDim m_arrayIntHeaterActiveTime(m_intGrowthDay - 1)

    End Sub

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)

        Dim size As Integer = 1
        Dim currentRecordSize As Integer = 0

        For index = 0 To m_intGrowthDay - 1
            ElementConverter(conv_buf, m_arrayIntHeaterActiveTime(index), data_direction, size, IsBigEndian)
        Next


    End Sub


End Class
