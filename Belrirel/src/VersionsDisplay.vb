' Fills a read-only grid of seven rows and two columns with version and run-time figures taken
' from related objects. InitializeTable finds the LpcVersion, Version, DayRunTime, MinuteRunTime
' and SwitchCards objects by runtime type name and takes the label collection from the switch
' cards, so it must run before ConvertDataFromStructureToDataTable. Column 0 holds localized
' labels. Column 1 holds the software and communication versions in rows 0 and 1, a version range
' for each switch value 1 to 4 in rows 2 to 5, and days and hours in row 6.
Imports DalnoMex
Public Class VersionsDisplay
    Inherits SolnoLio.cPlatinumTable

    Dim m_objLpc As LpcVersion
    Dim m_objVer As SolnoLio.Version
    Dim m_objDayRunTime As DayRunTime
    Dim m_objMinuteRunTime As MinuteRunTime
    Dim m_objSwitches As SwitchCards

    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = False
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        Dim i As Integer
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "LpcVersion"
                    m_objLpc = CType(_RelatedObjects(i), LpcVersion)
                Case "Version"
                    m_objVer = CType(_RelatedObjects(i), SolnoLio.Version)
                Case "DayRunTime"
                    m_objDayRunTime = CType(_RelatedObjects(i), DayRunTime)
                Case "MinuteRunTime"
                    m_objMinuteRunTime = CType(_RelatedObjects(i), MinuteRunTime)
                Case "SwitchCards"
                    m_objSwitches = CType(_RelatedObjects(i), SwitchCards)
            End Select
        Next
        ' This runs after the loop and needs a SwitchCards object among the related objects;
        ' without one, m_objSwitches is Nothing and this line throws.
        Language = m_objSwitches.LangCollection
    End Sub

    ''' <summary>
    ''' Only records the primary and secondary ids. The offset is unused and True is always
    ''' returned, so no data is fetched here.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        Me.m_intControllerID = Primery
        Me.curr_secondery = Secondery
        Return True
    End Function
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Seven rows cover the label keys PPE_New_Version0 to PPE_New_Version6.
        Me.m_intTableTotalRows = 7
        Me.m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer, Index As Integer, Special_Test As Int16 = 0, Result As Int16 = 0
        Dim temp As Int16
        For i = 0 To Me.m_intTableTotalRows - 1
            dg_table.AddData(CStr(Language("PPE_New_Version" & CStr(i))), i, 0)
        Next

        ' For each switch value 1 to 4, scans cards 1 to 8 and keeps the smallest and largest
        ' nonzero LpcVersion entry among the cards set to that value.
        For Index = 1 To 4
            Special_Test = 0 : Result = 0
            For i = 0 To 7
                If m_objSwitches(i + 1) = Index Then
                    ' The first matching card whose entry is nonzero in its low 16 bits seeds both
                    ' the minimum and the maximum. The Boolean and integer operands combine
                    ' bitwise, with True acting as -1.
                    If (Special_Test = 0 And Result = 0) And (m_objLpc(i + 1) And &HFFFF) Then
                        Special_Test = m_objLpc(i + 1)
                        Result = m_objLpc(i + 1)
                    End If
                    If (m_objLpc(i + 1)) And (m_objLpc(i + 1) < Special_Test) Then Special_Test = m_objLpc(i + 1)
                    If (m_objLpc(i + 1)) And (m_objLpc(i + 1) > Result) Then Result = m_objLpc(i + 1)
                End If
            Next
            ' No matching nonzero entry gives dashes. For example, entries 12, 15 and 12 give 12
            ' and 15 and show as 12-15, while entries that all equal 14 show just 14. The row is
            ' Index + 1, so values 1 to 4 land in rows 2 to 5.
            If Special_Test = 0 And Result = 0 Then
                dg_table.AddData("- - - -", Index + 1, 1)
            ElseIf Special_Test <> Result Then
                dg_table.AddData(String.Format("{0:00}", Special_Test), Index + 1, 1)
                If Special_Test <> 0 And Special_Test <> Result Then
                    ' Reads back the minimum just written to cell (Index + 1, 1) and appends a
                    ' dash and the maximum.
                    dg_table.AddData(dg_table(Index + 1, 1, -1) & "-" & String.Format("{0:00}", Result), Index + 1, 1)
                Else
                    dg_table.AddData(String.Format("{0:00}", Result), Index + 1, 1)
                End If
            Else
                dg_table.AddData(String.Format("{0:00}", Result), Index + 1, 1)
            End If
        Next

        ' Minor and revision are padded to two digits, so 3, 5 and 7 show as 3.05  r07.
        dg_table.AddData(CInt(m_objVer.VerSoftMajor) & "." & String.Format("{0:00}", CInt(m_objVer.VerSoftMinor)) & _
                         "  r" & String.Format("{0:00}", CInt(m_objVer.VerSoftRevision)), 0, 1)
        dg_table.AddData(CInt(m_objVer.VerCommMajor) & "." & String.Format("{0:00}", CInt(m_objVer.VerCommMinor)) & _
                         "  r" & String.Format("{0:00}", CInt(m_objVer.VerCommRevision)) & "  " & Language("PPE_New_Version7"), 1, 1)
        ' VB's / divides in floating point and Fix drops the fraction, so 90 minutes shows 1
        ' hour and 150 minutes shows 2.
        dg_table.AddData(CInt(m_objDayRunTime.Item) & "-" & Language("PPE_Days") & "  ,  " & _
                            CInt(Fix(m_objMinuteRunTime.Item / 60)) & "-" & Language("PPE_Hours"), 6, 1)
    End Sub

    ''' <summary>
    ''' Nothing is written back from the grid, which PrepareGridForDisplay makes read-only.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub
End Class
