' Maps one controller table of breeder scale settings between the controller buffer and a
' two-column grid. Row 0 holds the weight method, and each following row holds the gender assigned
' to one scale. InitializeTable picks two or four scales from the controller type and allocates
' ScaleSetting, so it must run before CopyData or any grid method touches the scale array.
' CopyData moves the fields through conv_buf. ConvertDataFromStructureToDataTable fills the grid
' from those fields, and UpdateStruct reads the edited values back from the display.
Imports DalnoMex
Imports PlatinumPro.cPlatinumProTable
Public Class BirdScaleSettingBreeder
    Inherits PlatinumPro.cPlatinumProTable

    Public ScaleSetting As ScaleSetting_Struct
    ''' <summary>
    ''' Scale count chosen in InitializeTable; it bounds every per-scale loop below and must agree
    ''' with the row count that SetRowsAndColsNum picks.
    ''' </summary>
    Dim TotalScale As Byte

    Sub New()
        m_intTableCommandID = 99
        Me._ShowColumnsHeader = False
        Me.enable_send_to = True
        Me.m_boolReadTableSizeFromController = True ' Build table dynamic according to the number of scales
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


        ' The controller types listed here must match the list in SetRowsAndColsNum, otherwise the
        ' grid could get 3 rows while the loops cover 4 scales, or the reverse.
        Select Case Me.m_enumPlatinumType
            Case DalnoMex.ControllerType.COMBOX_BN,
                        DalnoMex.ControllerType.Platinum_B_Pro,
                        DalnoMex.ControllerType.CX_Pro,
                        DalnoMex.ControllerType.HydraulicSystem,
                        DalnoMex.ControllerType.CLT_Litening,
                        DalnoMex.ControllerType.ComboxS,
                        DalnoMex.ControllerType.COMBOX_BNA,
                        DalnoMex.ControllerType.COMBOX_IO16,
                        DalnoMex.ControllerType.STG_3C,
                        DalnoMex.ControllerType.STG_MC
                TotalScale = 2 ' Breeder 2 Scales
            Case Else
                TotalScale = 4 ' Breeder 4 Scales
        End Select
        ' Created here, once the scale count is known, so ScaleSetting stays Nothing until
        ' InitializeTable has run.
        ScaleSetting = New ScaleSetting_Struct(TotalScale)
    End Sub
    Class ScaleSetting_Struct
        Public WeightMethod As Byte
        Public ScaleGender() As Byte

        Sub New(ByVal TotalScale As Byte)
            ' ReDim takes the upper bound, so TotalScale 2 gives ScaleGender indices 0 and 1.
            ReDim ScaleGender(TotalScale - 1)
        End Sub
    End Class

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim num_of_bytes As Integer = 1
        ' Buffer order is the weight method byte first, then one gender byte per scale; the same
        ' call sequence serves both data directions, so reordering it changes the layout for
        ' reading and writing alike.
        Utilities.ElementConverterA(conv_buf, ScaleSetting.WeightMethod, data_direction, num_of_bytes)
        Dim scale_num As Byte
        For scale_num = 0 To TotalScale - 1
            Utilities.ElementConverterA(conv_buf, ScaleSetting.ScaleGender(scale_num), data_direction, num_of_bytes)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' The entries follow the order of the numeric key suffixes, WeightMethod0 then
        ' WeightMethod1, which is how ConvertDataFromStructureToDataTable names the stored value.
        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
        dg_display.ComboCellList(0, 1) = Language.Item("WeightMethod0")
        dg_display.ComboCellList(0, 1) = Language.Item("WeightMethod1")

        ' The offset of one skips the weight-method row; with TotalScale 2 the gender combos land
        ' in rows 1 and 2, and the PP_Female entry comes first.
        For row As Byte = 0 To TotalScale - 1
            dg_display.CellPresentation(row + 1, 1) = New DataGridViewComboBoxCell
            dg_display.ComboCellList(row + 1, 1) = Language.Item("PP_Female")
            dg_display.ComboCellList(row + 1, 1) = Language.Item("PP_Male")
        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        Select Case Me.m_enumPlatinumType
            Case DalnoMex.ControllerType.COMBOX_BN,
                DalnoMex.ControllerType.Platinum_B_Pro,
                DalnoMex.ControllerType.CX_Pro,
                DalnoMex.ControllerType.HydraulicSystem,
                DalnoMex.ControllerType.CLT_Litening,
                DalnoMex.ControllerType.ComboxS,
                DalnoMex.ControllerType.COMBOX_BNA,
                DalnoMex.ControllerType.COMBOX_IO16,
                DalnoMex.ControllerType.STG_3C,
                DalnoMex.ControllerType.STG_MC

                m_intTableTotalRows = 3 ' 2 scales + 1 header
            Case Else
                m_intTableTotalRows = 5 ' 4 scales + 1 header
        End Select
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        dg_table(0, 0) = Language.Item("WeightMethod")
        For row As Byte = 0 To TotalScale - 1
            ' Because + binds tighter than &, row 0 gives the PP_Scale text followed by " 1".
            dg_table(row + 1, 0) = Language.Item("PP_Scale") & " " & row + 1
        Next

        ' The stored number picks the language key, so a WeightMethod of 1 shows the text of key
        ' WeightMethod1.
        dg_table(0, 1) = Language.Item("WeightMethod" & ScaleSetting.WeightMethod)
        For row As Byte = 0 To TotalScale - 1
            dg_table(row + 1, 1) = Language.Item("HotKeyBirdScaleBreeder" & CStr(ScaleSetting.ScaleGender(row)))
        Next
        ' Called only after every cell is set, so it sees the complete table.
        Me.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        ' Values come from dg_display, not dg_table, and each is narrowed to Byte on assignment,
        ' so it must convert to a number from 0 to 255.
        ScaleSetting.WeightMethod = dg_display.Item(0, 1)
        For row As Byte = 0 To TotalScale - 1
            ScaleSetting.ScaleGender(row) = dg_display.Item(row + 1, 1)
        Next

    End Sub
End Class
