' Holds four integer weight pointers that are read from or written to the controller byte buffer
' under command ID 99, with an indexer so other code can read or set them. Only CopyData does any
' work, and only for table version 1. The grid-related overrides do nothing, so this table has no
' displayed or editable content.
Imports SolnoLio
Imports DalnoMex
Public Class WeightPointer
    Inherits cTable
    ''' <summary>
    ''' An upper bound of 3 gives four elements, at indexes 0 to 3.
    ''' </summary>
    Dim weight_pointer(3) As Integer

    Public Sub New()
        m_intTableCommandID = 99
        _ShowColumnsHeader = True
    End Sub
    Default Public Property Item(ByVal i As Integer) As Integer
        Get
            ' An invalid index shows the exception in a message box; the getter then ends without
            ' a Return and so yields 0.
            Try
                Return weight_pointer(i)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "WeightPointer::Property Item")
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                weight_pointer(i) = value
            Catch ex As Exception
                MessageBox.Show(ex.Message, "WeightPointer::Property Item")
            End Try
        End Set
    End Property
    ''' ----------------------------------------------------------------------------------------------------------------------
    '''  <summary>
    ''' Implementation of CopyData mustoverriding function of  cTable 
    '''   </summary>
    ''' ----------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then CopyDataVer1(data_direction)
    End Sub
    ''' ----------------------------------------------------------------------------------------------------------------------
    '''  <summary>
    ''' CopyData with Table_Version =1
    '''   </summary>
    ''' ----------------------------------------------------------------------------------------------------------------------
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim index As Integer
        Dim array_index As Integer
        Try
            index = 0
            ' Len of an Integer is 4, so positions run 1, 5, 9 and so on up to the end of the
            ' buffer; a 17-byte buffer fills exactly the four pointers at 1, 5, 9 and 13.
            For array_index = 1 To Me.conv_buf.Length - 1 Step Len(weight_pointer(0))
                Utilities.ElementConverter(Me.conv_buf, weight_pointer(index), data_direction, array_index)
                index = index + 1
            Next
        Catch ex As Exception
            ' Any exception, such as the buffer having more positions than there are pointers, is
            ' shown in a message box and ends the copy.
            MessageBox.Show(ex.Message, "WeightPointer::CopyDataVer1")
        End Try
    End Sub
    ''' ----------------------------------------------------------------------------------------------------------------------
    '''  <summary>
    ''' Implementation of PrepareGridForDisplay mustoverriding function of  cTable 
    '''   </summary>
    ''' ----------------------------------------------------------------------------------------------------------------------
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' No grid setup is done, since SetRowsAndColsNum and ConvertDataFromStructureToDataTable
        ' add no rows, columns or data.
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        
    End Sub
    ''' ----------------------------------------------------------------------------------------------------------------------
    '''  <summary>
    ''' Implementation of ConvertDataFromStructureToDataTable mustoverriding function of  cTable 
    '''   </summary>
    ''' ----------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        
    End Sub
   
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        
    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        
    End Sub
End Class
