''' <summary>
''' The ValueValidationVerN cell checks of the Belrirel tables, on the cell rules of Ralsator's
''' TableValidation: a refused entry gets the cell's last accepted value (help_array) back.
''' </summary>
Friend Module BelrirelValidation
    ''' <summary>
    ''' A cell keeps its kind: one that held a time (hh:mm) must get a valid time, one that held a
    ''' number must get a number; text cells (combo, date, check box) are left to their controls.
    ''' </summary>
    Friend Function CheckKeptCell(ByRef dg_table As datagridTable, ByVal help_array(,) As Object, ByVal row_num As Integer, ByVal col_num As Integer) As Boolean
        Dim old_value As Object = help_array(row_num, col_num)
        If Not IsDBNull(old_value) AndAlso old_value IsNot Nothing AndAlso CStr(old_value) Like "*#:##" Then
            Return CheckTimeCell(dg_table, help_array, row_num, col_num)
        End If
        Return CheckKeepsNumber(dg_table, help_array, row_num, col_num)
    End Function
End Module

Partial Public Class AlarmSetting
    Private Sub ValueValidationVer6(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If col_num = 1 Then CheckKeptCell(dg_table, help_array, row_num, col_num)
    End Sub
End Class

Partial Public Class BirdScaleSetting_MIXED
    ''' <summary>Rows 0 and 1 are times, rows 2 to 5 the female and male ranges in percent.</summary>
    Private Sub ValueValidationVer6(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case row_num
            Case 0, 1 : CheckTimeCell(dg_table, help_array, row_num, col_num)
            Case 2 To 5 : CheckNumberCell(dg_table, help_array, row_num, col_num, 0, 100, CStr(Language.Item("PPE_Message3")))
        End Select
    End Sub
End Class

Partial Public Class BirdScaleSetting_SEXED
    ''' <summary>Rows 0 and 1 are times, 2 and 3 the range in percent, 4 and 5 the reference weights.</summary>
    Private Sub ValueValidationVer6(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case row_num
            Case 0, 1 : CheckTimeCell(dg_table, help_array, row_num, col_num)
            Case 2, 3 : CheckNumberCell(dg_table, help_array, row_num, col_num, 0, 100, CStr(Language.Item("PPE_Message3")))
            Case 4, 5 : CheckNumberCell(dg_table, help_array, row_num, col_num, 0, 99.999, CStr(Language.Item("PPE_Message3")))
        End Select
    End Sub
End Class

Partial Public Class CoolPad
    ''' <summary>Column 0 is the day (0 to 999); the start and end times and the values keep their kind.</summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If col_num = 0 Then
            CheckNumberCell(dg_table, help_array, row_num, col_num, 0, 999, CStr(Language.Item("PPE_Message3")))
        Else
            CheckKeptCell(dg_table, help_array, row_num, col_num)
        End If
    End Sub
End Class

Partial Public Class Time
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If col_num = 1 Then CheckKeptCell(dg_table, help_array, row_num, col_num)
    End Sub
End Class

Partial Public Class ExtraSystems
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        CheckKeptCell(dg_table, help_array, row_num, col_num)
    End Sub
End Class

Partial Public Class Foggers
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        CheckKeptCell(dg_table, help_array, row_num, col_num)
    End Sub
End Class

Partial Public Class Light
    ''' <summary>Column 0 is the day (0 to 999); times and dimmer values keep their kind, relay check boxes are left alone.</summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If col_num = 0 Then
            CheckNumberCell(dg_table, help_array, row_num, col_num, 0, 999, CStr(Language.Item("PPE_Message3")))
        ElseIf Not IsCheckBoxValue(dg_table.Item(row_num, col_num)) Then
            CheckKeptCell(dg_table, help_array, row_num, col_num)
        End If
    End Sub
End Class

Partial Public Class MinMaxLevelByTime
    ''' <summary>Column 0 is the start time; the min and max levels run from 1 to 30 with max not below min.</summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case col_num
            Case 0 : CheckTimeCell(dg_table, help_array, row_num, col_num)
            Case 1 : CheckNumberCell(dg_table, help_array, row_num, col_num, 1, 30, CStr(Language.Item("PPE_Message3")))
            Case 2 : CheckNumberCell(dg_table, help_array, row_num, col_num, CSng(Val(dg_table.Item(row_num, 1))), 30, CStr(Language.Item("PPE_Message3")))
        End Select
    End Sub
End Class

Partial Public Class NaturalConditions
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        CheckKeptCell(dg_table, help_array, row_num, col_num)
    End Sub
End Class

Partial Public Class NippleFlush
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        CheckKeptCell(dg_table, help_array, row_num, col_num)
    End Sub
End Class

Partial Public Class Sys_StirFanProgram
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        CheckKeptCell(dg_table, help_array, row_num, col_num)
    End Sub
End Class

Partial Public Class Sys_CoolPad
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        CheckKeptCell(dg_table, help_array, row_num, col_num)
    End Sub
End Class

Partial Public Class WaterAndFeed
    Private Sub ValueValidationVer6(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        CheckKeptCell(dg_table, help_array, row_num, col_num)
    End Sub
End Class
