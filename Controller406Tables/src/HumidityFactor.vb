' Shows one row for each of three humidity sensors, two inside and one outside, with the current
' reading and factor in a read-only grid. InitializeTable must run first, because it sizes
' m_arrayIntHumidityFactor to three entries and that length drives the row loops of the other two
' methods. A sensor whose status is not EXIST shows text instead of numbers, and its factor cell
' is grayed when it does not exist.
Imports SolnoLio, DalnoMex
Imports DalnoMex.Utilities

Public Class HumidityFactor
    Inherits Ralsator.HumidityFactor

    Public Sub New()

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' ReDim without Preserve runs after the base setup and leaves three zeroed entries,
        ' indices 0 to 2, in place of whatever the base created.
        ReDim m_arrayIntHumidityFactor(3 - 1)
        m_listSensorText.Clear()
        ' The label order must match the sensor order of _HumiditySensorsStatus and HumidityRead:
        ' index 0 is In - 1, index 1 is In - 2 and index 2 is Out.
        m_listSensorText.AddRange({Language("PP_In") & " - 1", Language("PP_In") & " - 2", Language("PP_Out")})

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.TheDataGrid.ReadOnly = True

        For i = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Sensor")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Humidity")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_Factor")
        dg_display.ColumnFormat(1) = "{0:0}"
        dg_display.ColumnFormat(2) = "{0:0}"

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True
        dg_display.TheDataGrid.Columns(2).ReadOnly = True


        For i As Integer = 0 To m_arrayIntHumidityFactor.Length - 1
            ' Only the DOES_NOT_EXIST status grays the factor cell.
            If _HumiditySensorsStatus(i) = DalnoMex.EXIST_STATUS.DOES_NOT_EXIST Then
                dg_display.TheDataGrid.Rows(i).Cells(2).Style.BackColor = Color.LightGray
            End If
        Next

        Return True

    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        For i As Integer = 0 To m_arrayIntHumidityFactor.Length - 1
            dg_table.AddData(m_listSensorText(i), i, 0)
        Next
        ' A row whose status is not EXIST gets the PP_na text in column 1 and dashes in column 2
        ' instead of the reading and the factor.
        For i As Integer = 0 To m_arrayIntHumidityFactor.Length - 1
            If _HumiditySensorsStatus(i) = DalnoMex.EXIST_STATUS.EXIST Then
                dg_table.AddData(m_objHumidityRead.HumidityRead(i), i, 1)
                dg_table.AddData(m_arrayIntHumidityFactor(i), i, 2)
            Else
                dg_table(i, 1) = Language("PP_na")
                dg_table(i, 2) = "- - -"

            End If

        Next
        UpdateHelpArray(dg_table)

    End Sub
 
End Class
