' Wraps a feed record with a single field, the active silo. It converts that field to and from
' conv_buf when Table_Version is 6 and exposes it through the ActiveFeedBin property. The grid
' overrides have empty bodies, so this table shows and validates nothing, and
' PrepareGridForDisplay returns False by default.
Imports DalnoMex
Imports SolnoLio
Imports SolnoLio.cTable

Public Class Sys_FeedInv
    Inherits cTable

    Private feed As Sys_FeedInv_Struct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 112
        _ShowColumnsHeader = False
    End Sub

    Public Property ActiveFeedBin() As ActiveFeedBin
        Get
            Return feed.Active_Silo
        End Get
        Set(ByVal value As ActiveFeedBin)
            feed.Active_Silo = value
        End Set
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        'Memory copy which handles also the BigEndian conversion
        If Table_Version = 6 Then
            CopyDataVer6(data_direction)
        Else

        End If
    End Sub

    Private Sub CopyDataVer6(ByVal data_direction As DataDirection)
        Dim idx As Int32 = 1

        'Memory copy which handles BigEndian conversion
        Dim tmp As Object = feed.Active_Silo
        ' This is the only call, with idx starting at 1, so the silo value is the only field read
        ' from or written to conv_buf.
        Utilities.ElementConverter(conv_buf, tmp, data_direction, idx, IsBigEndian)
        feed.Active_Silo = tmp

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
    End Function

    Public Overrides Sub SetRowsAndColsNum()
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Int32, ByVal col_num As Int32, ByRef dg_table As datagridTable)
    End Sub


End Class
