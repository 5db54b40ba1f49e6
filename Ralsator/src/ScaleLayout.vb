' Keeps one scale type per channel in a fixed four-slot array and moves those values between the
' table's raw buffer, a two-column grid and back. CopyData fills the array from the buffer and
' raises the silo flag, ConvertDataFromStructureToDataTable and PrepareGridForDisplay show it as
' channel numbers with type combo boxes, and UpdateStruct reads the edited choices back.
' SetRowsAndColsNum must run before the grid methods, since their loops use its row count.
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex

Public Class ScaleLayout
    Inherits cTable

    Private m() As Installed_Scales
    Private m_boolSiloSelected As Boolean

    Public Sub New()
        m_intTableCommandID = 56
        ' Four slots, indexes 0 to 3; this length also sets the grid row count.
        ReDim m(3)
        m_boolSiloSelected = False
    End Sub

    Default Public ReadOnly Property Item(ByVal i As Integer) As Installed_Scales
        Get
            ' An index past the end yields NONE instead of throwing, so index 4 returns NONE.
            If i > m.Length - 1 Then
                Return Installed_Scales.NONE
            End If
            Return m(i)
        End Get
    End Property

    Public ReadOnly Property SiloSelected As Boolean
        Get
            Return m_boolSiloSelected
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Byte
        Try
            ' Buffer elements are numbered from 1, so slot 0 maps to element 1 in
            ' ElementConverter.
            For scale_num = 0 To m.Length - 1
                ' Only in this direction is i seeded from the array; in the other direction the
                ' converter supplies it, and both directions store i back into the slot.
                If data_direction = DataDirection.WINDOW_TO_STRUCT Then i = m(scale_num)
                Utilities.ElementConverter(conv_buf, i, data_direction, scale_num + 1)
                m(scale_num) = i
                ' The flag is only ever raised here, so once any slot holds a type above 2 it
                ' stays True until a new instance is made.
                If m(scale_num) > 2 Then m_boolSiloSelected = True

            Next
        Catch ex As Exception
            Utilities.WriteErrorToFile("SacleLayout", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "")
            Throw New Exception("In SacleLayout,CopyData" & vbCrLf & ex.ToString)
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Try
            dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Channel")
            dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Type")
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

            dg_display.TheDataGrid.Columns(0).ReadOnly = True
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter

            dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell

            For num_loop = 0 To m_intTableTotalRows - 1
                Dim i As Installed_Scales = Installed_Scales.NONE
                ' Offers every type from NONE through 6, keyed by the enum's string form, so the
                ' list matches the texts written by ConvertDataFromStructureToDataTable.
                For j = i To CType(6, Installed_Scales)
                    dg_display.ComboCellList(num_loop, 1) = Language("PP_ScaleLayoutCombo_" & j.ToString)
                Next
            Next
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("SacleLayout", "PrepareGridForDisplay", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "")
            Return False
        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = m.Length
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Try
            For i = 0 To m_intTableTotalRows - 1
                ' Channel numbers are shown from 1, so row 0 reads 1.
                dg_table.Item(i, 0, -1) = i + 1
                dg_table.Item(i, 1, -1) = Language("PP_ScaleLayoutCombo_" & m(i).ToString)
            Next
        Catch ex As Exception
            Utilities.WriteErrorToFile("SacleLayout", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "")
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            For i = 0 To m_intTableTotalRows - 1
                m(i) = dg_display.Item(i, 1)
            Next
        Catch ex As Exception
            ' Errors here are shown to the user, not written to the error file.
            MessageBox.Show(ex.Message, "ScaleLayout::UpdateStructVer1")
        End Try

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub

    Public Overrides Sub UpdateVariables(ByRef VariablesList As System.Collections.Generic.List(Of Object))
        ' Passes the silo flag to the shared list.
        VariablesList.Add(m_boolSiloSelected)
    End Sub


End Class
