' Routes cell validation for the system-parameters grid to a routine chosen by table version and
' vent mode. It also supplies grid helpers: display text for the second pressure fan, a matcher
' against SearchedValue, and a list refill. Every validation routine here ends in
' ValueValidationVer5P.
Option Explicit On

Partial Public Class SystemParameters
    Inherits SolnoLio.cPlatinumTable

#Region "Validate Functions - (Public: : ValidationFunctionsP.vb  Secondary::ValidationFunctionsS.vb)"


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        ' Versions 5 and 6 share ValueValidationVer5S outside primary mode. Version 7 and above
        ' use the Ver7 pair, and versions below 5 get no validation.
        If Me.Table_Version = 5 Then
            If m_enumVentMode = DalnoMex.VentMode.PRIMARY Then
                ValueValidationVer5P(row_num, col_num, dg_table)
            Else
                ValueValidationVer5S(row_num, col_num, dg_table)
            End If
        ElseIf Me.Table_Version = 6 Then


            If m_enumVentMode = DalnoMex.VentMode.PRIMARY Then
                ValueValidationVer6P(row_num, col_num, dg_table)
            Else
                ValueValidationVer5S(row_num, col_num, dg_table)
            End If

        ElseIf Me.Table_Version >= 7 Then

            If m_enumVentMode = DalnoMex.VentMode.PRIMARY Then
                ValueValidationVer7P(row_num, col_num, dg_table)
            Else
                ValueValidationVer7S(row_num, col_num, dg_table)
            End If

        End If
    End Sub
    ''' <summary>
    ''' The set point rows name no ranges: a value cell that held a number must keep one, and
    ''' combo and time cells are left to their controls. Every layout uses this rule.
    ''' </summary>
    Private Sub ValueValidationVer5P(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If col_num = 1 Then CheckKeepsNumber(dg_table, help_array, row_num, col_num)
    End Sub
    Private Sub ValueValidationVer5S(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ValueValidationVer5P(row_num, col_num, dg_table)
    End Sub
    Private Sub ValueValidationVer6P(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ValueValidationVer5P(row_num, col_num, dg_table)
    End Sub
    Private Sub ValueValidationVer7P(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ValueValidationVer5P(row_num, col_num, dg_table)
    End Sub
    Private Sub ValueValidationVer7S(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ValueValidationVer5P(row_num, col_num, dg_table)
    End Sub
#End Region

#Region "Helper Functions"
    Private Function Get2ndPressureString() As String
        ' 0 gives the None text. 1 to 20 gives the tunnel-fan text followed by the number, so 5
        ' gives that text plus "5". 21 to 30 gives the exhaust-fan text with the number. Any other
        ' value reaches End Function and returns Nothing.
        Dim temp_2ndPressure = m_objSystemParameters.Pressure.SecondPressureFan
        If temp_2ndPressure = 0 Then
            Return CStr(Me.Language("Relay_layout_None"))
        ElseIf temp_2ndPressure >= 1 AndAlso temp_2ndPressure <= 20 Then
            Return CStr(Me.Language("Relay_layout_TunnelFan") & m_objSystemParameters.Pressure.SecondPressureFan)
        ElseIf temp_2ndPressure >= 21 AndAlso temp_2ndPressure <= 30 Then
            Return CStr(Me.Language("Relay_layout_ExhFan") & m_objSystemParameters.Pressure.SecondPressureFan)
        End If
    End Function

    Private Function FindValueIndexInArray(ByVal s As Object) As Boolean
        Dim temp_type = s.GetType().Name  '*PROBLEM* I HAVE TO CONVERT TO TYPE AND NOT USE GENERIC SINCE I DON"T KNOW WHAT TYPE IS "S"

        ' The comparison depends on the runtime type name of s. Strings match SearchedValue
        ' ignoring case, combo_def entries match on grid_row, and any other type uses late-bound
        ' equality.
        Select Case temp_type
            Case "String"

                If s.ToLower = SearchedValue.ToLower Then Return True
            Case "combo_def"
                Dim temp_val As DalnoMex.combo_def
                temp_val = s
                If temp_val.grid_row = SearchedValue Then Return True
            Case Else
                If s = SearchedValue Then Return True
        End Select


        Return False
    End Function

    Private Sub change_array_content(ByRef target_array As List(Of String), ByVal ParamArray new_elements() As String)

        ' The list is emptied and refilled in place in argument order, so every holder of the same
        ' list sees the new contents; with no new elements it ends empty.
        target_array.RemoveRange(0, target_array.Count)
        For i = 0 To new_elements.Length - 1
            target_array.Insert(i, new_elements(i))
        Next

    End Sub
#End Region
End Class
