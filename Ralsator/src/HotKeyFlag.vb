' Holds a single flag byte for table command &H78 and packs it into or out of conv_buf, with
' nothing shown in a grid. ReadData reads nothing from the controller: it only records the
' controller and secondary IDs and sizes the buffer. UpdateStruct always sets the flag to 1.
Imports SolnoLio

Public Class HotKeyFlag
    Inherits cTable

    Friend flag As Byte
    '-----------------------------------

    Sub New()
        m_intTableCommandID = &H78
        Me._ShowColumnsHeader = False
    End Sub


    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        m_intControllerID = Primery
        curr_secondery = Secondery
        ReDim conv_buf(m_intTotalTableDataSize)
        Return True
    End Function


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim offset As Integer = 1
        ' Only table version 1 carries the byte, at offset 1; other versions leave both the buffer
        ' and the flag unchanged.
        If Table_Version = 1 Then
            DalnoMex.Utilities.ElementConverterA(conv_buf, flag, data_direction, offset)
        End If
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

    End Function

    Public Overrides Sub SetRowsAndColsNum()

    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        flag = &H1
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub
End Class
