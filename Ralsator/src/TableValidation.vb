''' <summary>
''' The cell rules the tables' ValueValidationVerN use. A refused entry gets the last accepted
''' value (help_array) back; an accepted one becomes the new fallback.
''' </summary>
Public Module TableValidation

    ''' <summary>
    ''' A number from min to max. Empty or non-numeric text is refused silently; a number outside
    ''' the range is refused after the range message.
    ''' </summary>
    Public Function CheckNumberCell(ByRef dg_table As datagridTable, ByVal help_array(,) As Object, ByVal row_num As Integer, ByVal col_num As Integer, ByVal min As Single, ByVal max As Single, ByVal range_message As String) As Boolean
        Dim cell_value As Object = dg_table.Item(row_num, col_num)
        If IsDBNull(cell_value) OrElse cell_value Is Nothing OrElse Not IsNumeric(cell_value) OrElse Not Utilities.CheckMinus(cell_value) Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Return False
        End If
        If Not Utilities.CheckMinMaxValue(cell_value, min, max) Then
            Utilities.ShowMinMaxMsg(range_message, min, max)
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Return False
        End If
        help_array(row_num, col_num) = cell_value
        Return True
    End Function

    ''' <summary>A time of day as hh:mm, 00:00 to 23:59.</summary>
    Public Function CheckTimeCell(ByRef dg_table As datagridTable, ByVal help_array(,) As Object, ByVal row_num As Integer, ByVal col_num As Integer) As Boolean
        Dim cell_value As Object = dg_table.Item(row_num, col_num)
        Dim parts() As String = If(IsDBNull(cell_value) OrElse cell_value Is Nothing, "", CStr(cell_value)).Split(":"c)
        If parts.Length <> 2 OrElse Not IsNumeric(parts(0)) OrElse Not IsNumeric(parts(1)) _
           OrElse Val(parts(0)) < 0 OrElse Val(parts(0)) > 23 OrElse Val(parts(1)) < 0 OrElse Val(parts(1)) > 59 Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Return False
        End If
        help_array(row_num, col_num) = cell_value
        Return True
    End Function

    ''' <summary>
    ''' A cell that held a number must keep holding one; text cells (combo and check box values)
    ''' are left to their controls.
    ''' </summary>
    Public Function CheckKeepsNumber(ByRef dg_table As datagridTable, ByVal help_array(,) As Object, ByVal row_num As Integer, ByVal col_num As Integer) As Boolean
        Dim old_value As Object = help_array(row_num, col_num)
        If IsDBNull(old_value) OrElse old_value Is Nothing OrElse Not IsNumeric(old_value) Then Return True
        Dim cell_value As Object = dg_table.Item(row_num, col_num)
        If IsDBNull(cell_value) OrElse cell_value Is Nothing OrElse Not IsNumeric(cell_value) Then
            dg_table.Item(row_num, col_num) = old_value
            Return False
        End If
        help_array(row_num, col_num) = cell_value
        Return True
    End Function

    ''' <summary>True for the value of a check box cell.</summary>
    Public Function IsCheckBoxValue(ByVal value As Object) As Boolean
        If IsDBNull(value) OrElse value Is Nothing Then Return False
        Return TypeOf value Is Boolean OrElse CStr(value) = "True" OrElse CStr(value) = "False"
    End Function
End Module
