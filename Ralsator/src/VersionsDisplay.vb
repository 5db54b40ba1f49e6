' Builds a read-only versions grid of seven rows and two columns from other table objects rather
' than from its own device data. InitializeTable picks out the related LpcVersion, TestVersion,
' DayRunTime, MinuteRunTime and SwitchCards instances and takes its language from SwitchCards.
' ReadData only records the controller IDs and CopyData does nothing, so the grid shows whatever
' those objects last read. Rows 0 and 1 hold the software and communication versions, rows 2 to 5
' the version range of each of four LPC groups, and row 6 the run time.
Imports SolnoLio
Imports DalnoMex
Public Class VersionsDisplay
    Inherits cTable
    Private m_objLpcVersion As LpcVersion
    Private m_objTestVersion As TestVersion
    Private m_objDayRunTime As DayRunTime
    Private m_objMinuteRunTime As MinuteRunTime
    Private m_objSwitchCards As SwitchCards
    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = False
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, ByVal Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Objects are matched by their exact runtime type name. A later object of the same type
        ' replaces an earlier one, and unmatched types are ignored. A SwitchCards instance must be
        ' present, or the language assignment below reads from Nothing.
        For collection_idx As Integer = 0 To _RelatedObjects.Count - 1
            Dim current_object_name As String = _RelatedObjects(collection_idx).GetType.Name()
            Select Case current_object_name
                Case "LpcVersion"
                    m_objLpcVersion = _RelatedObjects(collection_idx)
                Case "TestVersion"
                    m_objTestVersion = _RelatedObjects(collection_idx)
                Case "DayRunTime"
                    m_objDayRunTime = _RelatedObjects(collection_idx)
                Case "MinuteRunTime"
                    m_objMinuteRunTime = _RelatedObjects(collection_idx)
                Case "SwitchCards"
                    m_objSwitchCards = _RelatedObjects(collection_idx)
            End Select
        Next
        Language = m_objSwitchCards.LangCollection
    End Sub
    ''' <summary>
    ''' Nothing is transferred here; it stores the IDs and reports success.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        MyBase.m_intControllerID = Primery
        MyBase.curr_secondery = Secondery
        Return True
    End Function
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 7
        m_intTableTotalColumns = 2
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim current_lcp_ver As Int16 = 0
        Dim current_mnd_ver As Int16 = 0
        ' Captions use the keys PP_New_Version0 to PP_New_Version6.
        For row As Integer = 0 To m_intTableTotalRows - 1
            dg_table.AddData(Language("PP_New_Version" & row), row, 0)
        Next
        ' For each LPC number from 1 to 4, ports 1 to 16 that SwitchCards assigns to it are
        ' scanned for the lowest (current_lcp_ver) and highest (current_mnd_ver) non-zero
        ' LpcVersion value; zero versions are skipped by the And tests.
        For lcp_num As Integer = 1 To 4
            current_lcp_ver = 0
            current_mnd_ver = 0
            For lcp_prt As Integer = 0 To 15
                If m_objSwitchCards(lcp_prt + 1) = lcp_num Then
                    ' The first non-zero version found seeds both the minimum and the maximum.
                    If (current_lcp_ver = 0 And current_mnd_ver = 0) And m_objLpcVersion(lcp_prt + 1) Then
                        current_lcp_ver = m_objLpcVersion(lcp_prt + 1)
                        current_mnd_ver = m_objLpcVersion(lcp_prt + 1)
                    End If
                    If m_objLpcVersion(lcp_prt + 1) And (m_objLpcVersion(lcp_prt + 1) < current_lcp_ver) Then
                        current_lcp_ver = m_objLpcVersion(lcp_prt + 1)
                    End If
                    If m_objLpcVersion(lcp_prt + 1) And (m_objLpcVersion(lcp_prt + 1) > current_mnd_ver) Then
                        current_mnd_ver = m_objLpcVersion(lcp_prt + 1)
                    End If
                End If
            Next
            ' Example: versions 0, 12 and 15 on the ports of LPC 2 give min 12 and max 15, so row
            ' 3 first gets "12" and then "12-15". Equal versions give a single "12", and no ports
            ' or only zeros give the dash placeholder.
            If current_lcp_ver = 0 And current_mnd_ver = 0 Then
                dg_table.AddData("- - - -", lcp_num + 1, 1)
            Else
                If current_lcp_ver <> current_mnd_ver Then
                    dg_table.AddData(String.Format("{0:00}", current_lcp_ver), lcp_num + 1, 1)
                End If
                If current_lcp_ver <> 0 And current_lcp_ver <> current_mnd_ver Then
                    dg_table.AddData(dg_table(lcp_num + 1, 1, -1) & "-" & String.Format("{0:00}", current_mnd_ver), lcp_num + 1, 1)
                Else
                    dg_table.AddData(String.Format("{0:00}", current_mnd_ver), lcp_num + 1, 1)
                End If
            End If
        Next
        dg_table.AddData(m_objTestVersion.DisplaySoftVersion, 0, 1)
        dg_table.AddData(m_objTestVersion.DisplayCommVersion, 1, 1)
        ' The minute counter has its remainder modulo 60 removed before dividing, so 135 shows as
        ' 2 rather than 2.25.
        dg_table.AddData(m_objDayRunTime.Item & "-" & Language("PP_Version6") & "  ,  " & ((m_objMinuteRunTime.Item - (m_objMinuteRunTime.Item Mod 60)) / 60) & "-" & Language("PP_Version5"), 6, 1)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)

    End Sub
End Class
