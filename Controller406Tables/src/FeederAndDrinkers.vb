' Sizes and labels a table with a day column plus one column for each feeder or drinker device
' found in the relay layout. SetRowsAndColsNum must run first, because it sets the column count
' and the base-class flags feeder_position, feeder_line and drinker_line. DisplayDataGridVer7 then
' checks the same flags in the same order to title the columns that follow the day column. When no
' device is found, the table keeps a single column and do_not_open is set.
Imports SolnoLio.General.cPlatinumTable
Imports DalnoMex
Public Class FeederAndDrinkers
    Inherits Controller_405_Tables.FeederAndDrinkers

    ''' <summary>
    ''' Headers are filled left to right with the running index j, so a missing device moves the
    ''' later headers one column left; e.g. with only feeder_line and drinker_line set, their
    ''' headers land in columns 1 and 2.
    ''' </summary>
    Public Overrides Function DisplayDataGridVer7(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Day")

        Dim j As Integer = 1
        With Me

            If MyBase.feeder_position Then
                dg_display.TheDataGrid.Columns(j).HeaderText = Language("PP_Feeder_And_Drinkers0") : j += 1
            End If
            If MyBase.feeder_line Then
                ' With the feet unit the line column gets a different header text; every other
                ' unit gets the default text, and the drinker column below uses the same rule.
                If .LengthUnit = DalnoMex.LengthUnits.Feet Then
                    dg_display.TheDataGrid.Columns(j).HeaderText = Language("PP_Feeder_And_Drinkers3")
                Else
                    dg_display.TheDataGrid.Columns(j).HeaderText = Language("PP_Feeder_And_Drinkers1")
                End If
                j += 1
            End If
            If MyBase.drinker_line Then
                If .LengthUnit = DalnoMex.LengthUnits.Feet Then
                    dg_display.TheDataGrid.Columns(j).HeaderText = Language("PP_Feeder_And_Drinkers4")
                Else
                    dg_display.TheDataGrid.Columns(j).HeaderText = Language("PP_Feeder_And_Drinkers2")
                End If
                j += 1
            End If

        End With
        ' The format is chosen by comparing header text, so the day and feeder-position columns
        ' show whole numbers and every other column shows one decimal; e.g. Day, feeder line,
        ' drinker line get {0:0}, {0:0.0}, {0:0.0}.
        For i As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            If dg_display.TheDataGrid.Columns(i).HeaderText = Language("PP_Day") Or dg_display.TheDataGrid.Columns(i).HeaderText = Language("PP_Feeder_And_Drinkers0") Then
                dg_display.ColumnFormat(i) = "{0:0}"
            Else
                dg_display.ColumnFormat(i) = "{0:0.0}"
            End If

        Next
        Return True
    End Function
    ''' <summary>
    ''' The table always has ten rows, and columns are counted from the relays present.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 10
        m_intTableTotalColumns = 0

        ' Utilities.SearchedValue is the shared value the FindItemInArray predicate looks for, so
        ' it must be set before each Array.Exists call. A device counts only when both of its
        ' relays are in _RelaysLayout, and because And does not short-circuit, both searches
        ' always run.
        Utilities.SearchedValue = modConsts.Relays.FEEDER_WIN_OP
        Dim bool As Boolean = Array.Exists(_RelaysLayout, AddressOf Utilities.FindItemInArray)
        Utilities.SearchedValue = modConsts.Relays.FEEDER_WIN_CL
        bool = bool And Array.Exists(_RelaysLayout, AddressOf Utilities.FindItemInArray)
        If bool Then
            m_intTableTotalColumns += 1
            MyBase.feeder_position = True
        End If

        Utilities.SearchedValue = modConsts.Relays.FEED_LINE_UP
        ' bool is reassigned here rather than combined, so each device is judged only on its own
        ' pair of relays.
        bool = Array.Exists(_RelaysLayout, AddressOf Utilities.FindItemInArray)
        Utilities.SearchedValue = modConsts.Relays.FEED_LINE_DN
        bool = bool And Array.Exists(_RelaysLayout, AddressOf Utilities.FindItemInArray)
        If bool Then
            m_intTableTotalColumns += 1
            MyBase.feeder_line = True
        End If

        Utilities.SearchedValue = modConsts.Relays.DRINK_LINE_UP
        bool = Array.Exists(_RelaysLayout, AddressOf Utilities.FindItemInArray)
        Utilities.SearchedValue = modConsts.Relays.DRINK_LINE_DN
        bool = bool And Array.Exists(_RelaysLayout, AddressOf Utilities.FindItemInArray)
        If bool Then
            m_intTableTotalColumns += 1
            MyBase.drinker_line = True
        End If


        ' One more column is added for the day column; e.g. finding feeder position and drinker
        ' line gives 2 + 1 = 3 columns, while finding nothing leaves 1 column with do_not_open
        ' set.
        If m_intTableTotalColumns > 0 Then
            m_intTableTotalColumns += 1
            MyBase.do_not_open = False
        Else
            m_intTableTotalColumns = 1
            MyBase.do_not_open = True
        End If
    End Sub
End Class
