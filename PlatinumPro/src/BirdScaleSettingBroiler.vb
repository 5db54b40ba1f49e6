' Holds one broiler scale-mode byte and shows it as a single combo cell beside a fixed label;
' CopyData moves the byte through conv_buf, and UpdateStruct takes it back from the grid.
Imports DalnoMex
Imports SolnoLio
Public Class BirdScaleSettingBroiler
    Inherits cPlatinumProTable
    ''' <summary>
    ''' The only field exchanged with the controller; its number selects the ScaleModeBro language
    ''' key shown in the grid.
    ''' </summary>
    Dim ScaleSetting As Byte

    Sub New()
        m_intTableCommandID = 58
        Me._ShowColumnsHeader = False
        Me.enable_send_to = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim num_of_bytes As Integer = 1
        Utilities.ElementConverterA(conv_buf, ScaleSetting, data_direction, num_of_bytes)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
        ' Lists modes from 0 up to the value of Weight_Subtraction_Add_Chick, in key-suffix order,
        ' so a mode whose value lies past that member gets no combo entry.
        For i As Byte = 0 To DalnoMex.ScaleModeBro.Weight_Subtraction_Add_Chick
            dg_display.ComboCellList(0, 1) = Language.Item("ScaleModeBro" & i)
        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 1
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        dg_table(0, 0) = Language.Item("BirdScaleSettingBroilerRow")
        dg_table(0, 1) = Language.Item("ScaleModeBro" & CStr(ScaleSetting))
        Me.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' The display value is narrowed to Byte on assignment.
        ScaleSetting = dg_display.Item(0, 1)
    End Sub
End Class
