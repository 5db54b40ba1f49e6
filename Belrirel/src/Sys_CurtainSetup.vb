' Holds twelve curtain mode bytes, moves them through conv_buf and shows them as a twelve-row grid
' where each row picks one of seven labelled setups, for Table_Version 4 only. Stored modes are
' one-based label numbers: UpdateStruct adds one to the display value, and
' ConvertDataFromStructureToDataTable builds the label key straight from the stored byte.
' SetRowsAndColsNum must run before PrepareGridForDisplay, because that method's loops use
' m_intTableTotalRows.
Imports DalnoMex

Friend Structure Sys_CurtainSetup_Struct
    ''' <summary>
    ''' VBFixedArray(11) and the ReDim in Initialize both give indexes 0 to 11, which is twelve
    ''' entries.
    ''' </summary>
    <VBFixedArray(11)> _
    Public mode() As Byte
    Public Sub Initialize()
        ReDim mode(11)
    End Sub
End Structure
Public Class Sys_CurtainSetup
    Inherits SolnoLio.cTable
    Private curtain_setup As Sys_CurtainSetup_Struct

    Sub New()
        MyBase.New()
        m_intTableCommandID = 116
        ' This must run before any access, since mode is Nothing until the ReDim.
        curtain_setup.Initialize()
        Me._ShowColumnsHeader = False
        Me.m_strTableName = ""

    End Sub

    Default Public ReadOnly Property Mode(ByVal index As Integer) As String
        Get
            ' index is one-based, so Mode(1) reads mode(0); a stored 3 there gives the key
            ' "PPE_Set_Curtain_Setup3".
            Return Language("PPE_Set_Curtain_Setup" & curtain_setup.mode(index - 1))
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        If Table_Version = 4 Then
            CopyDataVer4(data_direction)
        End If
    End Sub

#Region "Table_Version = 4"
    Private Sub CopyDataVer4(ByVal data_direction As DalnoMex.DataDirection)
        Dim offset As Integer = 1

        For i = 0 To 11
            ' Twelve bytes, one per mode, are converted in array order after index 0 of conv_buf.
            ElementConverter(conv_buf, Me.curtain_setup.mode(i), data_direction, offset, IsBigEndian)
        Next

    End Sub 'CopyDataVer4


#End Region

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 4 Then
            Return Me.DisplayDataGridVer4(dg_display)
        End If
    End Function

#Region "Table_Version = 4"
    Private Function DisplayDataGridVer4(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        ' m_intTableTotalRows is 12 only after SetRowsAndColsNum has run for version 4.
        For i = 0 To m_intTableTotalRows - 1
            dg_display.CellPresentation(i, 1) = New DataGridViewComboBoxCell
        Next

        For i = 0 To m_intTableTotalRows - 1
            ' Keys 1 to 7 are offered, the same numbers stored modes hold after UpdateStructVer4
            ' adds one.
            For j = 1 To 7
                dg_display.ComboCellList(i, 1) = Language("PPE_Set_Curtain_Setup" & j)
            Next
        Next

        Return True
    End Function 'DisplayDataGridVer4
#End Region

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 4 Then
            Me.m_intTableTotalColumns = 2
            Me.m_intTableTotalRows = 12
        End If
    End Sub 'SetRowsAndColsNum

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 4 Then
            UpdateDataGridVer4(dg_table)
        End If
    End Sub

#Region "Table_Version = 4"
    Private Sub UpdateDataGridVer4(ByRef dg_table As DalnoMex.datagridTable)

        For i = 0 To 11
            ' Row labels use keys PPE_Set_Point89 to PPE_Set_Point100.
            dg_table.Item(i, 0) = Language(("PPE_Set_Point" & (i + 89)))
            dg_table.Item(i, 1) = Language(("PPE_Set_Curtain_Setup" & (curtain_setup.mode(i))))
        Next

        UpdateHelpArray(dg_table)
    End Sub 'UpdateDataGridVer4

#End Region

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 4 Then
            Me.UpdateStructVer4(dg_table, dg_display)
        End If
    End Sub


#Region "Table_Version = 4"

    Private Sub UpdateStructVer4(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        For i = 0 To 11
            ' The display value is zero-based; for example, 2 becomes stored mode 3, which is
            ' labelled Setup3. A value of 255 would give 256, which does not fit in a Byte.
            curtain_setup.mode(i) = CByte(dg_display(i, 1)) + 1
        Next
    End Sub 'UpdateStructVer4

#End Region


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 4 Then
        End If
    End Sub

End Class
