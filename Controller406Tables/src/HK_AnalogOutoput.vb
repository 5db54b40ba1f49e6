Public Class HK_AnalogOutoput
    Inherits Controller_403_Tables.HK_AnalogOutoput
 
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Adds one localized name per output from VARIABLE_HEAT_1 through FOGGERS_OP_5, keyed by
        ' the output's integer value.
        For item As modConsts.Analog_Outputs = modConsts.Analog_Outputs.VARIABLE_HEAT_1 To modConsts.Analog_Outputs.FOGGERS_OP_5
            Me.m_listStrAnalogOutput.Add(CInt(item), CStr(Language("PP_AnalogOutput" & item.ToString)))
        Next

    End Sub
End Class
