' Holds one table's settings (a set temperature plus tunnel and natural on/off values) and moves
' them between its structure and the shared conversion buffer for table command 28. Only layout
' version 1 is converted. The grid-related overrides do nothing, so this table is not edited
' through a grid.
Imports SolnoLio
Imports DalnoMex.Utilities

Public Class STD
    Inherits cTable

    'Structure data for this specific table
    Friend m_structSTD As STD_Struct
    Public Property STDData() As STD_Struct
        Get
            Return m_structSTD
        End Get
        Set(ByVal value As STD_Struct)
            m_structSTD = value
        End Set
    End Property

    Public Sub New()
        m_intTableCommandID = 28
    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        ' Any other Table_Version leaves both the structure and the buffer unchanged.
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

#Region " STD CopyData "

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)

        ' Position starts at 1 and each ElementConverterA call advances it, so the five fields sit
        ' back to back in exactly this order; reordering the calls changes the buffer layout.
        Dim int_position As Integer = 1

        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)

        ElementConverterA(conv_buf, m_structSTD.Set_Temperature, data_direction, int_position)
        ElementConverterA(conv_buf, m_structSTD.Tunnel_On, data_direction, int_position)
        ElementConverterA(conv_buf, m_structSTD.Tunnel_Off, data_direction, int_position)
        ElementConverterA(conv_buf, m_structSTD.Natural_On, data_direction, int_position)
        ElementConverterA(conv_buf, m_structSTD.Natural_Off, data_direction, int_position)

    End Sub

#End Region 'STD CopyData 


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Return True

    End Function


    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, _
                                      ByRef dg_display As DalnoMex.datagridDisplay, _
                                      Optional ByRef AbortTransmit As Boolean = False)
    End Sub

  
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        'Do Nothing
    End Sub

End Class
