' Builds a read-only two-column grid of temperature, CO2 and humidity readings held in one private
' structure. CopyData moves each structure field through conv_buf in a fixed sequence.
' SetRowsAndColsNum sizes the grid. ConvertDataFromStructureToDataTable then writes labels into
' column 0 and values into column 1, following the same row order. m_boolShowWindChill decides
' whether the wind chill row exists, and both the row count and the fill read it, so they stay in
' step.
Imports System.Windows.Forms

#If 1 Then
Public Class HK_TempAndHumidity
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' Temperatures are shown through TempToView_Int, CO2 as a whole number, and the three humidity
    ''' fields are stored in hundredths and divided by 100 for display.
    ''' </summary>
    Private Structure HK_TempAndHumidity_Struct
        Public AvgTemp As Short
        Public OutTemp As Short
        Public AtticTemp As Short
        Public TunnelTemp As Short
        Public WindChillTemp As Short
        Public BroodTemp() As Short
        Public CO2 As Short
        Public InsideRH_1 As Short
        Public InsideRH_2 As Short
        Public OutsideRH As Short

        ''' <summary>
        ''' A structure cannot declare a parameterless constructor, so this one takes an unused
        ''' argument only to size BroodTemp to four entries, indices 0 to 3.
        ''' </summary>
        Public Sub New(ByVal dummy As Integer)
            ReDim BroodTemp(3)
        End Sub
    End Structure

    Private m_structHK As HK_TempAndHumidity_Struct
    ''' <summary>
    ''' When False, the wind chill row is dropped from the row count and from both columns of the
    ''' fill, so those methods must see the same value.
    ''' </summary>
    Protected m_boolShowWindChill As Boolean


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Every element is exchanged with range 1, one after another in a fixed sequence;
        ' reordering these calls changes which buffer element each field is paired with.
        Dim range As Integer = 1
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structHK.AvgTemp, data_direction, range)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structHK.OutTemp, data_direction, range)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structHK.AtticTemp, data_direction, range)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structHK.TunnelTemp, data_direction, range)
        ' WindChillTemp is exchanged even when its row is hidden, so the buffer sequence does not
        ' depend on m_boolShowWindChill.
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structHK.WindChillTemp, data_direction, range)
        ' The four BroodTemp entries sit between WindChillTemp and CO2 in the sequence.
        For i As Integer = 0 To Me.m_structHK.BroodTemp.Length - 1
            DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structHK.BroodTemp(i), data_direction, range)
        Next
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structHK.CO2, data_direction, range)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structHK.InsideRH_1, data_direction, range)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structHK.InsideRH_2, data_direction, range)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structHK.OutsideRH, data_direction, range)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.TheDataGrid.Columns(1).HeaderText = ""
        ' Headers are blank and the whole grid is read-only; only the value column is centered.
        dg_display.TheDataGrid.ColumnHeadersHeight = 27
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        ' Fourteen rows are the thirteen readings plus one blank separator row; hiding wind chill
        ' leaves thirteen.
        m_intTableTotalRows = 14
        If Me.m_boolShowWindChill = False Then

            m_intTableTotalRows -= 1
        End If
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim col As Integer = 0

        ' col is advanced through increase on every write, so each label lands on the row below
        ' the previous one.
        dg_table(DalnoMex.Utilities.increase(col), 0, -1) = Language("HK_TempAndRHAvgTemperature")
        dg_table(DalnoMex.Utilities.increase(col), 0, -1) = Language("HK_TempAndRHOutTemperature")
        dg_table(DalnoMex.Utilities.increase(col), 0, -1) = Language("HK_TempAndRHAtticTemperature")
        dg_table(DalnoMex.Utilities.increase(col), 0, -1) = Language("HK_TempAndRHTunnelTemperature")
        If Me.m_boolShowWindChill Then

            dg_table(DalnoMex.Utilities.increase(col), 0, -1) = Language("HK_TempAndRHWindChillTemperature")
        End If
        ' The blank row separates the house readings from the brood readings.
        dg_table(DalnoMex.Utilities.increase(col), 0, -1) = ""
        ' These four labels pair in order with BroodTemp(0) to BroodTemp(3): full house, then
        ' first, second and third brood.
        dg_table(DalnoMex.Utilities.increase(col), 0, -1) = Language("HK_TempAndRHFullHouseTemperature")
        dg_table(DalnoMex.Utilities.increase(col), 0, -1) = Language("HK_TempAndRH1stBroodTemperature")
        dg_table(DalnoMex.Utilities.increase(col), 0, -1) = Language("HK_TempAndRH2ndBroodTemperature")
        dg_table(DalnoMex.Utilities.increase(col), 0, -1) = Language("HK_TempAndRH3rdBroodTemperature")
        dg_table(DalnoMex.Utilities.increase(col), 0, -1) = Language("HK_TempAndRHCO2Level")
        dg_table(DalnoMex.Utilities.increase(col), 0, -1) = Language("HK_TempAndRHInsideRH_1")
        dg_table(DalnoMex.Utilities.increase(col), 0, -1) = Language("HK_TempAndRHInsideRH_2")
        dg_table(DalnoMex.Utilities.increase(col), 0, -1) = Language("HK_TempAndRHOutsideRH")
        col = 0
        dg_table(DalnoMex.Utilities.increase(col), 1, -1) = Me.TempToView_Int(Me.m_structHK.AvgTemp)
        ' 10000 marks a temperature with no reading and is shown as "----"; AvgTemp is always
        ' shown without this check.
        If Me.m_structHK.OutTemp = 10000 Then

            dg_table(DalnoMex.Utilities.increase(col), 1, -1) = "----"
        Else
            dg_table(DalnoMex.Utilities.increase(col), 1, -1) = Me.TempToView_Int(Me.m_structHK.OutTemp)
        End If
        If Me.m_structHK.AtticTemp = 10000 Then
            dg_table(DalnoMex.Utilities.increase(col), 1, -1) = "----"
        Else
            dg_table(DalnoMex.Utilities.increase(col), 1, -1) = Me.TempToView_Int(Me.m_structHK.AtticTemp)
        End If
        If Me.m_structHK.TunnelTemp = 10000 Then
            dg_table(DalnoMex.Utilities.increase(col), 1, -1) = "----"
        Else
            dg_table(DalnoMex.Utilities.increase(col), 1, -1) = Me.TempToView_Int(Me.m_structHK.TunnelTemp)
        End If
        If Me.m_boolShowWindChill Then

            If Me.m_structHK.WindChillTemp = 10000 Then
                dg_table(DalnoMex.Utilities.increase(col), 1, -1) = "----"
            Else
                dg_table(DalnoMex.Utilities.increase(col), 1, -1) = Me.TempToView_Int(Me.m_structHK.WindChillTemp)
            End If
        End If
        ' This bare advance skips the blank separator row, so the brood values line up with their
        ' labels.
        DalnoMex.Utilities.increase(col)
        For i As Integer = 0 To Me.m_structHK.BroodTemp.Length - 1

            If Me.m_structHK.BroodTemp(i) = 10000 Then
                dg_table(DalnoMex.Utilities.increase(col), 1, -1) = "----"
            Else
                dg_table(DalnoMex.Utilities.increase(col), 1, -1) = Me.TempToView_Int(Me.m_structHK.BroodTemp(i))
            End If
        Next
        ' For CO2 the no-reading marker is -1.
        If Me.m_structHK.CO2 = -1 Then
            dg_table(DalnoMex.Utilities.increase(col), 1, -1) = "----"

        Else
            dg_table(DalnoMex.Utilities.increase(col), 1, -1) = String.Format("{0:0}", Me.m_structHK.CO2)
        End If
        If Me.m_structHK.InsideRH_1 = -100 Then
            dg_table(DalnoMex.Utilities.increase(col), 1, -1) = "----"

        Else
            ' The humidity marker is -100. Otherwise, a stored 4520 becomes 45.2 and is formatted
            ' with no decimals as "45".
            dg_table(DalnoMex.Utilities.increase(col), 1, -1) = String.Format("{0:0}", (Me.m_structHK.InsideRH_1 / 100))
        End If
        If Me.m_structHK.InsideRH_2 = -100 Then
            dg_table(DalnoMex.Utilities.increase(col), 1, -1) = "----"

        Else
            dg_table(DalnoMex.Utilities.increase(col), 1, -1) = String.Format("{0:0}", (Me.m_structHK.InsideRH_2 / 100))
        End If
        If Me.m_structHK.OutsideRH = -100 Then
            dg_table(DalnoMex.Utilities.increase(col), 1, -1) = "----"

        Else
            dg_table(DalnoMex.Utilities.increase(col), 1, -1) = String.Format("{0:0}", (Me.m_structHK.OutsideRH / 100))
        End If
    End Sub
End Class
#End If
