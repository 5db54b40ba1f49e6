
''' <summary>
''' The two reference weights of the sexed bird scale (command 79), shown and edited by
''' BirdScaleSetting_SEXED; this table has no grid of its own.
''' </summary>
Public Class ReferenceWeight
    Inherits cTable

    Private m_sngReference(1) As Single

    Public Sub New()
        m_intTableCommandID = 79
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    ''' <summary>Weights are numbered 1 and 2.</summary>
    Public Property ReferenceWeight(ByVal index As Integer) As Single
        Get
            Return m_sngReference(index - 1)
        End Get
        Set(ByVal value As Single)
            m_sngReference(index - 1) = value
        End Set
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim j As Integer = 1
        ElementConverter(conv_buf, m_sngReference(0), data_direction, j, IsBigEndian)
        ElementConverter(conv_buf, m_sngReference(1), data_direction, j, IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub
End Class
