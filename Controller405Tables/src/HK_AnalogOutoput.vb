' Extends the 403 analog output table so that, after base initialization, the name list also gets
' a localized name for each analog output from the first cycle heating fan to the fourth cycle
' cooling fan.
Imports DalnoMex
Imports Ralsator

Public Class HK_AnalogOutoput
    Inherits Controller_403_Tables.HK_AnalogOutoput

    Public Sub New()

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The language key is built from the enum member name, for example "PP_AnalogOutput"
        ' followed by "AnalogCycleHeatingFan1Output".
        For m As modConsts.Analog_Outputs = modConsts.Analog_Outputs.AnalogCycleHeatingFan1Output To modConsts.Analog_Outputs.AnalogCycleCoolingFan4Output

            ' Loads all Analog Output Names into the local list
            m_listStrAnalogOutput.Add(m, Language.Item("PP_AnalogOutput" & m.ToString))
        Next

    End Sub


End Class
