' Fills a read-only grid of ten rows and three columns from related device objects.
' InitializeTable picks the PlugAndPlay, PressureTest and SwitchCards objects out of the
' related-object list, and PrepareGridForDisplay and ConvertDataFromStructureToDataTable then read
' them, so InitializeTable has to run first. Column 0 holds localized labels. Column 1 holds
' computed states or counts, and column 2 holds only the switch-card counts multiplied by 5.
' Entries 72 to 77 of the inherited indexer decide whether a detected device is shown as active.
Imports DalnoMex

Public Class InputChannel
    Inherits AlarmStatus
    Const ARRAY_SIZE As Int16 = 5

    Dim m_objPandP As PlugAndPlay
    Dim m_objPressureTest As PressureTest
    Dim m_objPressureCard As PressureCardFailedFlag
    Dim m_objRelayCard As RelayCards
    Dim m_objSwitchCards As SwitchCards

    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
    End Sub

    ''' <summary>
    ''' Related objects are matched by runtime type name, so a subclass with another name is not
    ''' picked up. A field whose type is absent stays Nothing, and the display methods then fail
    ''' when they dereference m_objPandP, m_objPressureTest or m_objSwitchCards.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        Dim i As Integer
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "PlugAndPlay"
                    m_objPandP = CType(_RelatedObjects(i), PlugAndPlay)
                Case "PressureTest"
                    m_objPressureTest = CType(_RelatedObjects(i), PressureTest)
                Case "PressureCard", "PressureCardFailedFlag"
                    m_objPressureCard = CType(_RelatedObjects(i), PressureCardFailedFlag)
                Case "RelayCards"
                    m_objRelayCard = CType(_RelatedObjects(i), RelayCards)
                Case "SwitchCards"
                    m_objSwitchCards = CType(_RelatedObjects(i), SwitchCards)
            End Select
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim i As Integer
        For i = 0 To m_intTableTotalColumns - 1
            ' Headers come from the language keys PPE_Hard_Check_Head0 to PPE_Hard_Check_Head2,
            ' one for each column counted by SetRowsAndColsNum.
            dg_display.TheDataGrid.Columns(i).HeaderText = CStr(Language("PPE_Hard_Check_Head" & CStr(i)))
        Next
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        ' Rows 1 to 5 of column 1 are always shown as check boxes, whatever devices are present.
        For i = 1 To 5
            dg_display.CellPresentation(i, 1) = New DataGridViewCheckBoxCell
        Next
        ' Together the three branches give row 0 a check box unless both Digital entries are
        ' nonzero. Only in that case can the count written to row 0 reach 2, and the row then
        ' keeps its default cell.
        If m_objPandP.Digital(0) <> 0 And m_objPandP.Digital(1) = 0 Then
            dg_display.CellPresentation(0, 1) = New DataGridViewCheckBoxCell
        ElseIf m_objPandP.Digital(0) = 0 And m_objPandP.Digital(1) <> 0 Then
            dg_display.CellPresentation(0, 1) = New DataGridViewCheckBoxCell
        ElseIf m_objPandP.Digital(0) = 0 And m_objPandP.Digital(1) = 0 Then
            dg_display.CellPresentation(0, 1) = New DataGridViewCheckBoxCell
        End If
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        ' Ten rows match the label keys PPE_Hard_Check0 to PPE_Hard_Check9 and data rows 0 to 9.
        ' Three columns cover the label, the value and the multiplied count.
        Me.m_intTableTotalRows = 10
        Me.m_intTableTotalColumns = 3
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer, Up_Odd As Integer, Up_Even As Integer, Down_Odd As Integer, Down_Even As Integer
        Dim Temp As Byte
        For i = 0 To m_intTableTotalRows - 1
            dg_table.AddData(CStr(Language("PPE_Hard_Check" & CStr(i))), i, 0)
        Next
        ' Rows 0 to 4 are zeroed first, so a row keeps 0 when its device check below writes
        ' nothing, for example row 2 when AnalogOut is 0.
        dg_table.AddData(0, 0, 1)
        dg_table.AddData(0, 1, 1)
        dg_table.AddData(0, 2, 1)
        dg_table.AddData(0, 3, 1)
        dg_table.AddData(0, 4, 1)
        'digital
        Temp = 0
        ' Counts the Digital entries that are nonzero and whose inherited entry (72 for the first,
        ' 73 for the second) is not 1. For example, Digital = {3, 0} with Me(72) = 0 gives 1, and
        ' both nonzero with neither entry equal to 1 gives 2.
        If m_objPandP.Digital(0) <> 0 And Me(72) <> 1 Then Temp = Temp + 1
        If m_objPandP.Digital(1) <> 0 And Me(73) <> 1 Then Temp = Temp + 1
        dg_table(0, 1, -1) = Temp

        'AnalogOut
        If m_objPandP.AnalogOut <> 0 Then
            If Me(76) <> 1 Then
                dg_table.AddData(1, 2, 1)
            Else
                dg_table.AddData(0, 2, 1)
            End If
        End If

        'Scales
        If m_objPandP.Scales <> 0 Then
            If Me(77) <> 1 Then
                dg_table.AddData(1, 3, 1)
            Else
                dg_table.AddData(0, 3, 1)
            End If
        End If
        'Plugs
        If m_objPandP.Digital(0) = 1 And m_objPandP.Digital(1) = 0 Then
            If Me(74) = 1 Then
                dg_table.AddData(0, 1, 1)
            Else
                dg_table.AddData(1, 1, 1)
            End If
        ElseIf m_objPandP.Digital(0) = 0 And m_objPandP.Digital(1) = 1 Then
            If Me(75) = 1 Then
                dg_table.AddData(0, 1, 1)
            Else
                dg_table.AddData(1, 1, 1)
            End If
        ElseIf m_objPandP.Digital(0) = 1 And m_objPandP.Digital(1) = 1 Then
            If Me(74) = 1 And Me(75) = 1 Then
                dg_table.AddData(0, 1, 1)
            Else
                dg_table.AddData(2, 1, 1)
            End If
        Else
            dg_table.AddData(0, 1, 1)
        End If
        'PressureTest
        If m_objPressureTest.Pressure > 75 Then
            dg_table.AddData(1, 4, 1)
        Else
            dg_table.AddData(0, 4, 1)
        End If

        'Alarm
        dg_table.AddData(CInt(m_objPandP.Alarm), 5, 1)

        ' Switch cards are indexed 1 to 8. Each value 1 to 4 adds to one counter, and any other
        ' value is ignored. The counters start at 0 because VB initializes locals.
        For i = 1 To 8
            Select Case CInt(m_objSwitchCards(i))
                Case 1
                    Up_Even = Up_Even + 1
                Case 2
                    Down_Even = Down_Even + 1
                Case 3
                    Up_Odd = Up_Odd + 1
                Case 4
                    Down_Odd = Down_Odd + 1
            End Select
        Next

        dg_table.AddData(Up_Even, 6, 1)
        dg_table.AddData(Down_Even, 7, 1)
        dg_table.AddData(Up_Odd, 8, 1)
        dg_table.AddData(Down_Odd, 9, 1)

        ' Column 2 is each count times 5, so three cards of value 1 show 3 in row 6 and 15 beside
        ' it.
        dg_table.AddData(Up_Even * 5, 6, 2)
        dg_table.AddData(Down_Even * 5, 7, 2)
        dg_table.AddData(Up_Odd * 5, 8, 2)
        dg_table.AddData(Down_Odd * 5, 9, 2)
    End Sub
    ''' <summary>
    ''' Nothing is written back from the grid, which PrepareGridForDisplay makes read-only.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub


End Class
