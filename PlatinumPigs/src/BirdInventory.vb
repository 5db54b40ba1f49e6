Public Class BirdInventory
    Inherits Controller_403_Tables.BirdInventory

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        ' Base fills the rows first; the labels below then overwrite column 0.
        MyBase.ConvertDataFromStructureToDataTable(dg_table)
        Dim i As Int16
        ' Rows 0 to 8 take keys "PP_ANIMAL_INVENTORY0" to "PP_ANIMAL_INVENTORY8".
        For i = 0 To 8
            dg_table(i, 0) = Language("PP_ANIMAL_INVENTORY" & i.ToString)
        Next
    End Sub

End Class
