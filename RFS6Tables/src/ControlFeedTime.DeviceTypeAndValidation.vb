Partial Public Class ControlFeedTime
    ''' <summary>
    ''' Device type and number of feed lines, handed on by the table preferences (see ReciveOnce,
    ''' which reads both from the device).
    ''' </summary>
    Protected m_enumRFS6Type As RFS6_TYPES
    Protected m_ByteRFS6LineQty As Byte
    Public Property RFS6Type As RFS6_TYPES
        Get
            Return m_enumRFS6Type
        End Get
        Set(ByVal value As RFS6_TYPES)
            m_enumRFS6Type = value
        End Set
    End Property
    Public Property RFS6LineQty As Byte
        Get
            Return m_ByteRFS6LineQty
        End Get
        Set(ByVal value As Byte)
            m_ByteRFS6LineQty = value
        End Set
    End Property

    ''' <summary>
    ''' Columns 1 and 2 hold times, the rest hopper amounts that must fit their Short field. A
    ''' rejected entry goes back to the last accepted value; column 0 is the row number.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim cur_val As Object = dg_table(row_num, col_num, -1)
        Select Case col_num
            Case 0
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                Exit Sub
            Case 1, 2
                dg_table(row_num, col_num, -1) = DalnoMex.Utilities.Check_Time(cur_val, help_array(row_num, col_num))
            Case Else
                If Not IsNumeric(cur_val) OrElse Not DalnoMex.Utilities.CheckMinMaxValue(cur_val, 0, Short.MaxValue) Then
                    dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                    Exit Sub
                End If
        End Select
        help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
    End Sub
End Class
