' Builds the feeder and drinker grid, showing a column only for equipment whose relays appear in
' the relay layout. SetRowsAndColsNum scans _RelaysLayout, sets the feeder_position, feeder_line
' and drinker_line flags and counts columns. DisplayDataGridVer7 then uses those flags to label
' columns in the same order, so it must run after the count. Column 0 is the day, and the table is
' marked not to open when no equipment is found.
Option Explicit On
Imports DalnoMex
Public Class FeederAndDrinkers
    Inherits Ralsator.FeederAndDrinkers

    Public Sub New()
    End Sub

    Public Overrides Function DisplayDataGridVer7(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Dim column_indx, column_index As Integer

        ' The column index advances only for flagged features, keeping headers in step with the
        ' column count.
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Day")
        column_index = 1

        If feeder_position = True Then
            dg_display.TheDataGrid.Columns(column_index).HeaderText = Language("PP_Feeder_And_Drinkers0")
            column_index += 1
        End If

        If feeder_line = True Then
            ' Line headers switch wording by length unit, meters against any other unit.
            If Me.LengthUnit = DalnoMex.LengthUnits.Meter Then
                dg_display.TheDataGrid.Columns(column_index).HeaderText = Language("PP_Feeder_And_Drinkers3")
            Else
                dg_display.TheDataGrid.Columns(column_index).HeaderText = Language("PP_Feeder_And_Drinkers1")
            End If
            column_index += 1
        End If

        If drinker_line = True Then
            If Me.LengthUnit = DalnoMex.LengthUnits.Meter Then
                dg_display.TheDataGrid.Columns(column_index).HeaderText = Language("PP_Feeder_And_Drinkers4")
            Else
                dg_display.TheDataGrid.Columns(column_index).HeaderText = Language("PP_Feeder_And_Drinkers2")
            End If
            column_index += 1
        End If

        For column_indx = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(column_indx) = DataGridViewContentAlignment.MiddleCenter

            ' Formats are picked by comparing header text, so the day and feeder position columns
            ' get whole numbers and every other column gets one decimal.
            If dg_display.TheDataGrid.Columns(column_indx).HeaderText = Language("PP_Day") Or dg_display.TheDataGrid.Columns(column_indx).HeaderText = Language("PP_Feeder_And_Drinkers0") Then
                dg_display.ColumnFormat(column_indx) = "{0:0}" 'Day and overlap display with no decimals for best view
            Else
                dg_display.ColumnFormat(column_indx) = "{0:0.0}"
            End If
        Next


        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        Dim relays_exist As Boolean

        m_intTableTotalRows = 10

        m_intTableTotalColumns = 0
        ' SearchedValue is read by the FindItemInArray predicate, so it must be set before each
        ' Array.Exists call.
        SearchedValue = Relays.FEEDER_WIN_OP
        relays_exist = Array.Exists(Of Object)(_RelaysLayout, AddressOf FindItemInArray)
        SearchedValue = Relays.FEEDER_WIN_CL
        ' A feature counts only when both of its relays are present, here both open and close.
        relays_exist = relays_exist And Array.Exists(Of Object)(_RelaysLayout, AddressOf FindItemInArray)
        If relays_exist = True Then
            m_intTableTotalColumns = m_intTableTotalColumns + 1
            feeder_position = True
        End If

        SearchedValue = Relays.FEED_LINE_UP
        relays_exist = Array.Exists(Of Object)(_RelaysLayout, AddressOf FindItemInArray)
        SearchedValue = Relays.FEED_LINE_DN
        relays_exist = relays_exist And Array.Exists(Of Object)(_RelaysLayout, AddressOf FindItemInArray)
        If relays_exist = True Then
            m_intTableTotalColumns = m_intTableTotalColumns + 1
            feeder_line = True
        End If

        SearchedValue = Relays.DRINK_LINE_UP
        relays_exist = Array.Exists(Of Object)(_RelaysLayout, AddressOf FindItemInArray)
        SearchedValue = Relays.DRINK_LINE_DN
        relays_exist = relays_exist And Array.Exists(Of Object)(_RelaysLayout, AddressOf FindItemInArray)
        If relays_exist = True Then
            m_intTableTotalColumns = m_intTableTotalColumns + 1
            drinker_line = True
        End If


        ' Adds the day column: with feeder position and drinker line relays present but no feed
        ' line relays, this gives 3 columns. With nothing found, one column remains and
        ' do_not_open is set.
        If m_intTableTotalColumns > 0 Then
            m_intTableTotalColumns = m_intTableTotalColumns + 1
            do_not_open = False
        Else
            m_intTableTotalColumns = 1
            do_not_open = True
        End If
    End Sub


End Class
