Partial Public Class HistoryViewItemsDefinition
    ''' <summary>
    ''' Writes the item map back in the layout CopyData_ForReceive reads: per item a primary byte
    ''' (1 when the item is selected) and a secondary byte, in column order.
    ''' </summary>
    Private Sub CopyData_ForTransmit()
        Dim Primary As Byte
        Dim Secondary As Byte = 0
        Dim param_index As Integer = 1
        For item_index As HISTORY_VIEW_ITEMS = 0 To CType(m_strListDBTableColumnsNames.Count - 1, HISTORY_VIEW_ITEMS)
            Primary = CByte(m_objHistoryViewItemsDefinition(item_index).ItemSelected)
            ElementConverterA(conv_buf, Primary, DataDirection.DATA_TO_CONTROLLER, param_index)
            ElementConverterA(conv_buf, Secondary, DataDirection.DATA_TO_CONTROLLER, param_index)
        Next
    End Sub
End Class
