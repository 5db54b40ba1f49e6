' Receives two bytes, Type and Unit, for table command 20 and exposes them through read-only
' properties.
Imports DalnoMex
Imports SolnoLio
Public Class ReciveOnce
    Inherits cRSC2Table

    ''' <summary>
    ''' Filled only by CopyData, so until then both bytes are zero.
    ''' </summary>
    Private m_structReceiveOnce As ReciveOnce_Struct

    Sub New()
        MyBase.New()
        m_intTableCommandID = 20
    End Sub

    Public ReadOnly Property Type() As Byte
        Get
            Return m_structReceiveOnce.Type
        End Get
    End Property

    Public ReadOnly Property Unit() As Byte
        Get
            Return m_structReceiveOnce.Unit
        End Get
    End Property


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The controller reads this table straight away, so it carries its own size.
        m_intRecordSize = Utilities.sizeof(m_structReceiveOnce)
        Me.TableSize = m_intRecordSize
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim DataSize As Integer = 1
        ' Type is converted before Unit, matching the structure's field order, and that order is
        ' the byte order in conv_buf. DataSize 1 means one byte per call.
        Utilities.ElementConverter(conv_buf, m_structReceiveOnce.Type, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structReceiveOnce.Unit, data_direction, DataSize, IsBigEndian)

    End Sub

    ''' <summary>
    ''' Its size, taken through Utilities.sizeof, becomes both the record size and the table size in
    ''' InitializeTable.
    ''' </summary>
    Structure ReciveOnce_Struct
        Dim Type As Byte
        Dim Unit As Byte
    End Structure

End Class
