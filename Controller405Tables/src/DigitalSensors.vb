' Shows digital sensor inputs as a grid with a read-only, one-based input number and a combo box
' of localized sensor function names. PrepareGridForDisplay sets the headers and fills each row's
' combo list. ConvertDataFromStructureToDataTable writes each row's current code using the same
' language key. Both methods use m_intTableTotalRows for the row count.
Imports SolnoLio
Imports Ralsator
Imports DalnoMex

Public Class DigitalSensors
    Inherits Ralsator.DigitalSensors
#Region "Methods"

    ''' <summary>
    ''' This method populates the provided datagridDisplay with specific cell presenetation or cell list
    ''' </summary>
    ''' <param name="dg_display">The DataGridDisplay object thats needs be populated</param>
    ''' <returns>True on success false otherwise</returns>
    ''' ----------------------------------------------------------------------------------------------------------------------------
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer

        Dim de As modConsts.DigitalSensorsCodes

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_In").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_in_fun").ToString
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell

        For i = 0 To m_intTableTotalRows - 1

            de = modConsts.DigitalSensorsCodes.None
            ' An entry is added for every integer from None through LowWaterPressure, so only
            ' codes in that range can be picked from the list.
            While (de <= modConsts.DigitalSensorsCodes.LowWaterPressure)
                dg_display.ComboCellList(i, 1) = Language("DigitalSensorsCodes_" & de.ToString)
                de += 1
            End While
        Next

        Return True
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim i As Integer
        For i = 0 To m_intTableTotalRows - 1


            dg_table.AddData(i + 1, i, 0)
            ' digital_sensors is read from index 1, so row 0 shows input 1. The code is cast to
            ' DigitalSensorsCodes to build the same "DigitalSensorsCodes_" key the combo items
            ' use, so the text matches a list entry.
            dg_table.AddData(Language("DigitalSensorsCodes_" & CType(digital_sensors(i + 1), modConsts.DigitalSensorsCodes).ToString), i, 1)


        Next
    End Sub
#End Region
End Class
