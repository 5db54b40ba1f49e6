Imports DalnoMex
Imports Ralsator
''' <summary>
''' Relay function grid: row i shows relay i + 1 and its function name. In vent mode 1 it also shows
''' three mode flag columns.
''' </summary>
Public Class RelayLayout
    Inherits Ralsator.RelayLayout_PCI
    ''' ----------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Get the relay value from relay number
    ''' </summary>
    ''' <param name="index">The class index == the control relay</param>
    ''' <value>Short</value>
    ''' ----------------------------------------------------------------------------------------------------------------------------
    Default Overloads ReadOnly Property Relay(ByVal index As Integer) As modConsts.Relays
        Get
            ' Relays 1 to 80 are read from P_Relay_Layout. Index 0 and anything above 80 fall back
            ' to the base class.
            If (index > 0 And index < 81) Then
                Return CShort(P_Relay_Layout(index).Func)
            Else
                Return MyBase.Relay(index)
            End If
        End Get
    End Property
    ''' ----------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' This method populates the provided datagridDisplay with specific cell presenetation or cell list
    ''' </summary>
    ''' <param name="dg_display">The DataGridDisplay object thats needs be populated</param>
    ''' <returns>True on success false otherwise</returns>
    ''' ----------------------------------------------------------------------------------------------------------------------------
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language("PP_R_Layout0"))
        dg_display.TheDataGrid.Columns(1).HeaderText = CStr(Language("PP_R_Layout1"))

        dg_display.TheDataGrid.Columns(0).ReadOnly = True


        'first two columns are already dsiplayed, so skipping to 3rd column
        If m_enumVentMode = DalnoMex.VentMode.STANDARD Then
            ' Only vent mode 1 gets the mode flag columns. Their headers continue the PP_R_Layout
            ' keys from 2 upward.
            For i As Integer = 2 To m_intTableTotalColumns - 1
                dg_display.TheDataGrid.Columns(i).HeaderText = CStr(Language("PP_R_Layout" & i.ToString))
                dg_display.ColumnPresentation(i) = New DataGridViewCheckBoxCell()
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next
        End If
        ' The lower grid's first cell shows the card type of relay 1.
        m_objDtForDownGrid.Rows(0)(0) = GetCardTypeByRelayNumber(1)
        ' The whole grid is view-only. UpdateRelayArray takes its values from the structure, not
        ' from the grid.
        dg_display.TheDataGrid.ReadOnly = True

        Return True
    End Function

    ''' ----------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' This method converts the data from the data structure to the data table
    ''' </summary>
    ''' <param name="dg_table">The DataTable that provides the format to be filled</param>
    ''' ----------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)


        For i As Integer = 0 To m_intTableTotalRows - 1
            'First column
            dg_table.AddData(i + 1, i, 0)
            'second column
            dg_table.AddData(GetRelayLanguageString(CInt(Me.Relay(i + 1))), i, 1)
            '3rd column if not primco or onoffonly
            If m_enumVentMode = DalnoMex.VentMode.STANDARD Then
                ' Mode is a bit set: bit 0 goes to column 2, bit 1 to column 3 and bit 2 to column
                ' 4. For example, Mode = 5 gives 1, 0, 1. The / division yields a Double of 0 or 1
                ' in columns 3 and 4.
                dg_table.AddData(P_Relay_Layout(i + 1).Mode And 1, i, 2)
                dg_table.AddData((P_Relay_Layout(i + 1).Mode And 2) / 2, i, 3)
                dg_table.AddData((P_Relay_Layout(i + 1).Mode And 4) / 4, i, 4)
            End If
        Next
        UpdateHelpArray(dg_table)
    End Sub

    ''' ----------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' This method converts the data from the data table to the relay array
    ''' </summary>
    ''' <param name="relay_array">The relay array to convert into</param>
    ''' ----------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub UpdateRelayArray(ByRef relay_array As Object())

        ' relay_array must hold at least 81 items. Slots 1 to 80 are written and slot 0 is left
        ' untouched.
        For i As Integer = 1 To 80
            relay_array(i) = Relay(i)
        Next
    End Sub

End Class
