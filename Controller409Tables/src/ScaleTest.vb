' Shows a read-only, two-row grid with four channel columns. The grid pairs each channel's scale
' type from the related ScaleLayout with a 16-bit A/D reading copied from the controller buffer.
' InitializeTable must find the ScaleLayout before ConvertDataFromStructureToDataTable runs,
' because the type row reads from it.
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex


Public Class ScaleTest : Inherits cPlatinumTable

    Protected m_objScaleLayout As ScaleLayout
    ''' <summary>
    ''' Upper bound 3 holds one A/D value per channel, four in all.
    ''' </summary>
    Protected a_to_d(3) As UShort


    Sub New()
        m_intTableCommandID = 90
        _ShowColumnsHeader = True
        m_boolRefreshTable = True
    End Sub


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        Dim i As Integer
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The layout is found by comparing the runtime type name with "ScaleLayout".
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects.Item(i).GetType.Name
                Case "ScaleLayout"
                    m_objScaleLayout = _RelatedObjects.Item(i)
            End Select
        Next


    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Try

            Dim index As Integer = 0
            Dim p As Integer

            ' Each value takes two bytes, so positions go 1, 3, 5, 7 while index goes 0 to 3.
            For p = 1 To m_intTotalTableDataSize Step 2
                Utilities.ElementConverter(conv_buf, a_to_d(index), data_direction, p)
                index += 1
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ScaleTest::CopyDataVer1")
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns(0).HeaderText = " "
        dg_display.TheDataGrid.ReadOnly = True
        ' Column 0 holds row labels, and columns 1 to 4 are headed with their channel number, such
        ' as "-- 2 --".
        For i = 1 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).HeaderText = "-- " & i & " --"
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intTableTotalRows = 2 ' two rows
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim I As Integer
        Try

            dg_table(0, 0) = Language("PP_Type")
            dg_table(1, 0) = Language("PP_A2D")
            For I = 1 To m_intTableTotalColumns - 1
                dg_table(0, I) = Language("PP_ScaleLayoutCombo_" & m_objScaleLayout.Item(I - 1).ToString)
                dg_table(1, I) = a_to_d(I - 1)
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ScaleTest::UpdateDataGridVer1")
        End Try

    End Sub

End Class
