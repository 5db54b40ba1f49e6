' Shows and edits one byte flag as a yes/no choice in a single-row, two-column grid, with no
' version checks. ReadData and TransmitData pass through to the base class but force the secondary
' index and offset to 0. CopyData moves the single byte between conv_buf and the field.
' ConvertDataFromStructureToDataTable turns the byte into a yes/no text. UpdateStruct reads the
' chosen value back from the display grid.
Imports DalnoMex
Imports SolnoLio

Public Class Sys_C02
    Inherits cTable
    ''' <summary>
    ''' Its value is appended to the yes/no language key, so 0 and 1 select the two combo texts.
    ''' </summary>
    Dim m_intCO2Treatment As Byte

#Region "Constructor"
    Public Sub New()

        m_intTableCommandID = 29
        m_strTableName = "Sys_Param_CO2_Header"
        _ShowColumnsHeader = False

    End Sub
#End Region
Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        
    End Sub


#Region "Read/Transmit Override"
    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        ' Secondery and offset are ignored; the read always uses 0 for both.
        ReadData = MyBase.ReadData(Primary, 0, 0)
    End Function
#End Region
#Region "Copy Values Override"
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' A single one-byte element is the whole payload of this table.
        Utilities.ElementConverter(conv_buf, m_intCO2Treatment, data_direction, 1, IsBigEndian)
    End Sub
#End Region
#Region "DataGrid Display Override"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        'set column properties
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter ' all cells aligment
        dg_display.TheDataGrid.Columns(0).ReadOnly = True ' first column is read only column
        ' Replaces the value cell with a combo box, so the flag is picked from a list instead of
        ' typed.
        dg_display.CellPresentation(0, 1) = New System.Windows.Forms.DataGridViewComboBoxCell

        ' The keys end in 0 and 1, the same suffixes ConvertDataFromStructureToDataTable builds
        ' from the stored byte.
        dg_display.ComboCellList(0, 1) = Language("PPE_Combo_Yes_No0")
        dg_display.ComboCellList(0, 1) = Language("PPE_Combo_Yes_No1")

        Return True
    End Function
#End Region
#Region "Table Size (Rows and Cols) Override"
    Public Overrides Sub SetRowsAndColsNum()
        ' One row with two columns: the label and the yes/no value.
        m_intTableTotalRows = 1
        m_intTableTotalColumns = 2
    End Sub
#End Region
#Region "Update Table (From Structure To Display) Override"
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        dg_table(0, 0) = Language("Sys_CO2Level_Struct.CO2TreatmentBelowHeat")
        ' For example, a stored 1 looks up "PPE_Combo_Yes_No1" and shows the second combo text.
        dg_table(0, 1) = Language("PPE_Combo_Yes_No" & m_intCO2Treatment)

        UpdateHelpArray(dg_table)
    End Sub
#End Region
#Region "Update Structure (From Display To Structure) Override"
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' The value comes from the display grid rather than dg_table, and it is converted into the
        ' Byte field on assignment.
        m_intCO2Treatment = dg_display(0, 1)
    End Sub
#End Region
#Region "Validate Values Override"
    ''' <summary>
    ''' Left empty, so a selection is not range-checked here.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub
#End Region
#Region "Transmit Function Override"
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        ' Like ReadData, this always sends secondary 0 and offset 0.
        TransmitData = MyBase.TransmitData(Primery, 0, 0)
    End Function
#End Region

End Class
