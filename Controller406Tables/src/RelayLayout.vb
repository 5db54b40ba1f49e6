' Shows the relay layout as a read-only grid. Each row holds the relay number and its localized
' function name. In the standard vent mode, three check-box columns follow, holding bits 0 to 2 of
' the relay's Mode. The Relay property serves relays 1 to 80 from P_Relay_Layout and passes any
' other index to the base class. ConvertDataFromStructureToDataTable and UpdateRelayArray both
' read relays through it.
Imports System.Windows.Forms

#Region " RelayLayout"
Public Class RelayLayout
    Inherits Controller_405_Tables.RelayLayout




#Region " Properties "


    Public Overloads ReadOnly Property Relay(ByVal index As Integer) As modConsts.Relays
        Get
            ' Index 0 and anything above 80 fall back to the base class lookup.
            If index > 0 And index < 81 Then
                Return CType(P_Relay_Layout(index).Func, modConsts.Relays)
            Else
                Return MyBase.Relay(index)
            End If
        End Get
    End Property
#End Region

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language("PP_R_Layout0"))
        dg_display.TheDataGrid.Columns(1).HeaderText = CStr(Language("PP_R_Layout1"))
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' Only in the standard vent mode do columns 2 onward become check box columns showing the mode
        ' bits.
        If Me.m_enumVentMode = DalnoMex.VentMode.STANDARD Then

            For i As Integer = 2 To Me.m_intTableTotalColumns - 1

                dg_display.TheDataGrid.Columns(i).HeaderText = CStr(Language("PP_R_Layout" & i))

                dg_display.ColumnPresentation(i) = New DataGridViewCheckBoxCell
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next
        End If


        ' The first cell of the lower grid's table gets the card type of relay 1.
        Me.m_objDtForDownGrid.Rows(0).Item(0) = Me.GetCardTypeByRelayNumber(1)
        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        For i As Integer = 0 To Me.m_intTableTotalRows - 1
            ' Relays are numbered from 1, so grid row i shows relay i + 1.
            dg_table.AddData(i + 1, i, 0)
            dg_table.AddData(Me.GetRelayLanguageString(CInt(Me.Relay(i + 1))), i, 1)
            If Me.m_enumVentMode = DalnoMex.VentMode.STANDARD Then

                dg_table.AddData(Me.P_Relay_Layout(i + 1).Mode And modConsts.BIT_0, i, 2)
                ' Masking and then dividing turns each bit into 0 or 1. For Mode 6 (binary 110),
                ' column 2 gets 0, (6 And 2) / 2 = 1 and (6 And 4) / 4 = 1.
                dg_table.AddData((Me.P_Relay_Layout(i + 1).Mode And modConsts.BIT_1) / 2, i, 3)
                dg_table.AddData((Me.P_Relay_Layout(i + 1).Mode And modConsts.BIT_2) / 4, i, 4)
            End If
        Next
        Me.UpdateHelpArray(dg_table)
    End Sub


#Region " Update functions "
    Public Overrides Sub UpdateRelayArray(ByRef relay_array() As Object)
        ' Slots 1 to 80 are filled and slot 0 is left as it was, so relay_array needs at least 81
        ' elements.
        For i As Integer = 1 To 80

            relay_array(i) = Me.Relay(i)
        Next
    End Sub
#End Region

End Class
#End Region
