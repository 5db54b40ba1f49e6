' Holds one STD_Struct, exposed through STDData, and converts it to or from conv_buf when CopyData
' runs. Only table version 2 is handled, and any other version leaves the data unchanged.
Imports DalnoMex.Utilities

Public Class STD
    Inherits SolnoLio.cPlatinumTable

    Friend m_structSTD As STD_Struct
    Public Property STDData As STD_Struct
        Get
            Return m_structSTD
        End Get
        Set(value As STD_Struct)
            m_structSTD = value
        End Set
    End Property

    Sub New()
        m_intTableCommandID = &H1C
    End Sub

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        If (Table_Version = 2) Then
            ' Copy Data ver 2.
            CopyDataVer2(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer2(data_direction As DalnoMex.DataDirection)
        ' buf_len starts at 1 and is handed to each converter call in turn, so the order of the
        ' five fields fixes their layout in conv_buf.
        Dim buf_len As Integer = 1

        If conv_buf Is Nothing Then
            ' The buffer is created only on first use; ReDim gives it m_intTotalTableDataSize + 1
            ' elements.
            ReDim conv_buf(m_intTotalTableDataSize)
        End If
        ElementConverterA(conv_buf, m_structSTD.Set_Temperature, data_direction, buf_len)
        ElementConverterA(conv_buf, m_structSTD.Tunnel_On, data_direction, buf_len)
        ElementConverterA(conv_buf, m_structSTD.Tunnel_Off, data_direction, buf_len)
        ElementConverterA(conv_buf, m_structSTD.Natural_On, data_direction, buf_len)
        ElementConverterA(conv_buf, m_structSTD.Natural_Off, data_direction, buf_len)


    End Sub


End Class
