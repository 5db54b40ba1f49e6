Imports SolnoLio
Imports DalnoMex
Imports Ralsator
''' <summary>
''' Analog output grid: each row shows the output number, function name, and minimum and maximum
''' output volts.
''' </summary>
Public Class AnalogOutput
    Inherits Ralsator.AnalogOutput

#Region "Methods"
    ''' <summary>
    ''' This method initializes internal object for later use
    ''' </summary>
    ''' <param name="TablePreferncesSet">The object that contains properties (UniqueTableName,related_form_text,FileNameToUpload)</param>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The base call runs first so the function name list and vent mode are ready before the
        ' extra entries are added.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        'Init CV_Options
        If Me.m_enumVentMode = DalnoMex.VentMode.PRECISION Then
            ' Functions 11 and 12 join the name list only in vent mode 0, so outputs set to them
            ' are named only in that mode.
            For i As Ralsator.modConsts.Analog_Outputs = Ralsator.modConsts.Analog_Outputs.VARIABLE_STIR_FAN_3 To Ralsator.modConsts.Analog_Outputs.VARIABLE_STIR_FAN_4
                m_listStrAnalogOutput.Add(i, CStr(Language("PP_AnalogOutput" & i.ToString)))
            Next
        End If
    End Sub
    ''' ----------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Virtual function that converts the data from a specific object into a target DataGrid
    ''' </summary>
    ''' <param name="dg_table">The target datagrid to update</param>
    ''' ----------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim analog_output_enum As Ralsator.modConsts.Analog_Outputs
        ' The output array is 0-based here, while the shown output number is indx + 1.
        For indx As Integer = 0 To m_intTableTotalRows - 1
            analog_output_enum = m_objArrayAnalogOutput(indx).Func
            'First column
            dg_table.AddData(indx + 1, indx, 0)
            'Second column
            dg_table.AddData(m_listStrAnalogOutput(analog_output_enum), indx, 1)
            'Third column
            dg_table.AddData(m_objArrayAnalogOutput(indx).MinimumVolt_Out, indx, 2)
            'fourth column
            dg_table.AddData(m_objArrayAnalogOutput(indx).MaxsimumVolt_Out, indx, 3)

        Next
        UpdateHelpArray(dg_table)
    End Sub


#End Region
End Class
