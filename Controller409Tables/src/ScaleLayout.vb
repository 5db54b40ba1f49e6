' Keeps one scale-type code for each of four channels and moves it between the controller byte
' buffer, an editable two-column grid and the rest of the program. CopyData fills or empties the
' array from the buffer, ConvertDataFromStructureToDataTable and PrepareGridForDisplay show it
' with one combo per channel, and UpdateStruct reads the grid choices back. Both CopyData and
' UpdateStruct recompute the feed-scale and silo flags from the whole array. UpdateVariables then
' hands those flags to other tables.
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex

Public Class ScaleLayout : Inherits cPlatinumTable
    ''' <summary>
    ''' Upper bound 3 gives four channels, and row counts and loop limits elsewhere in this class
    ''' come from its Length.
    ''' </summary>
    Private m_arrScaleLayout(3) As Installed_Scales

    ''' <summary>
    ''' True when any channel holds a code from 3 to 6, as tested in CopyData and UpdateStruct.
    ''' </summary>
    Private m_boolSiloSelected As Boolean = False
    Private m_enumFeedScale As FeedScale = FeedScale.NONE

    Public Sub New()
        m_intTableCommandID = 56
    End Sub

    ''' <summary>
    ''' Any index above 3 returns NONE instead of failing, so callers can probe past the last
    ''' channel.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal i As Integer) As Installed_Scales
        Get
            If (i > m_arrScaleLayout.Length - 1) Then
                Return Installed_Scales.NONE
            Else
                Return m_arrScaleLayout(i)

            End If
        End Get
    End Property

    Public ReadOnly Property SiloSelected() As Boolean
        Get
            Return m_boolSiloSelected
        End Get
    End Property

#Region "Table Interface"
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim element_value As Byte
        Dim index As Integer
        Try
            ' Both flags are cleared before the loop, so they describe only the array as it now
            ' stands.
            m_enumFeedScale = FeedScale.NONE
            m_boolSiloSelected = False
            For index = 0 To m_arrScaleLayout.Length - 1
                ' When writing, the stored code is loaded first and the converter packs it. When
                ' reading, the converter fills element_value. Either way the array ends up holding
                ' the buffer value.
                If (data_direction = DataDirection.WriteToTable) Then
                    element_value = m_arrScaleLayout(index)
                End If
                ' Buffer positions are 1-based with one byte per channel, so channel index 2 uses
                ' byte 3.
                Utilities.ElementConverter(conv_buf, element_value, data_direction, index + 1)
                m_arrScaleLayout(index) = element_value
                If m_arrScaleLayout(index) = Installed_Scales.FEED_SCALE Then m_enumFeedScale = FeedScale.FEEDSCALE
                ' Codes 3, 4, 5 and 6 mark a silo channel. Code 2 or code 7 does not.
                If (m_arrScaleLayout(index) > 2 And m_arrScaleLayout(index) < 7) Then m_boolSiloSelected = True
            Next
        Catch ex As Exception
            ' The error is logged and then thrown again, so the caller sees the failure.
            Utilities.WriteErrorToFile("SacleLayout", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
            Throw (New Exception("In SacleLayout,CopyData" & vbCrLf & ex.ToString))
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean 'ver 4.09 
        Dim row_index As Integer
        Dim type As Installed_Scales
        Try
            dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Channel")
            dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Type")
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
            dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell

            ' Each row's combo gets the same labels, one for every code from NONE through 7, in
            ' numeric order.
            For row_index = 0 To m_intTableTotalRows - 1
                type = Installed_Scales.NONE
                Do
                    dg_display.ComboCellList(row_index, 1) = Language("PP_ScaleLayoutCombo_" & type.ToString)
                    type += 1
                Loop Until type > 7
            Next
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("SacleLayout", "PrepareGridForDisplay", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return False
        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = m_arrScaleLayout.Length
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim i As Integer
        Try
            For i = 0 To m_intTableTotalRows - 1
                dg_table(i, 0) = i + 1
                dg_table(i, 1) = Language("PP_ScaleLayoutCombo_" & m_arrScaleLayout(i).ToString)
            Next
        Catch ex As Exception
            Utilities.WriteErrorToFile("SacleLayout", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Column 1 of each display row is taken as the channel's code. Errors are only shown in a
    ''' message box, so the array and flags may stay partly updated.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim I As Integer
        Try
            m_enumFeedScale = FeedScale.NONE
            m_boolSiloSelected = False
            For I = 0 To m_intTableTotalRows - 1
                m_arrScaleLayout(I) = dg_display(I, 1)
                If m_arrScaleLayout(I) = Installed_Scales.FEED_SCALE Then m_enumFeedScale = FeedScale.FEEDSCALE
                If m_arrScaleLayout(I) > 2 And m_arrScaleLayout(I) < 7 Then m_boolSiloSelected = True
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ScaleLayout::UpdateStructVer1")
        End Try
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub
    ''' <summary>
    ''' The feed-scale value is added first and the silo flag second.
    ''' </summary>
    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        VariablesList.Add(m_enumFeedScale)
        VariablesList.Add(m_boolSiloSelected)
    End Sub

#End Region
End Class
