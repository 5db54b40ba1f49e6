' Table holding one byte, flag, which UpdateStruct sets to 1 and CopyData moves between conv_buf
' and the field only for INITIAL_VERSION; ReadData records the controller and secondary IDs and
' sizes the buffer without contacting the controller.
Option Explicit On

Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Public Class HotKeyFlag
    Inherits cTable
    ''' <summary>
    ''' Declared Friend, so other code in the same assembly can read or set it directly.
    ''' </summary>
    Friend flag As Byte

    Public Sub New()
        'vs.1.99.1
        m_intTableCommandID = 121
        _ShowColumnsHeader = False
    End Sub
    ''' <summary>
    ''' Performs no communication: stores the IDs, gives conv_buf m_intTotalTableDataSize + 1
    ''' elements and always returns True.
    ''' </summary>
    Public Overrides Function ReadData(Primery As Byte, Secondery As Byte, offset As UShort) As Boolean
        m_intControllerID = Primery
        curr_secondery = Secondery
        ReDim conv_buf(m_intTotalTableDataSize)
        Return True
    End Function

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim buffer_index As Integer = 1

        ' For any other table version, neither the buffer nor flag is touched.
        If Table_Version = TableVersion.INITIAL_VERSION Then
            ElementConverter(conv_buf, flag, data_direction,
                             buffer_index, IsBigEndian)
        End If
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

    End Function

    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable,
                                      ByRef dg_display As DalnoMex.datagridDisplay,
                                      Optional ByRef AbortTransmit As Boolean = False)
        flag = 1        'flag = 1 --> send hold command while in Panel Test
    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer,
                                         ByRef dg_table As DalnoMex.datagridTable)

    End Sub
End Class
