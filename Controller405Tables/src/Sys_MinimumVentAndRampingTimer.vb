' Presents four 16-bit fan-timing settings as a four-row, two-column grid and moves them to and
' from conv_buf under command 157. InitializeTable fills the fan name list that both the combobox
' and the shown fan name draw from, so it must run before PrepareGridForDisplay or
' ConvertDataFromStructureToDataTable. The struct holds the values between steps: CopyData fills
' or drains it, ConvertDataFromStructureToDataTable writes it into the grid and snapshots
' help_array, ValueValidation checks each edit against that snapshot, and UpdateStruct reads the
' grid back into the struct.
Imports System.Windows.Forms
Imports DalnoMex.Utilities
Imports DalnoMex
Imports SolnoLio

Public Class Sys_MinimumVentAndRampingTimer
    Inherits cPlatinumTable

    ''' <summary>
    ''' Field order here is the order CopyData passes them to the converter, so reordering changes
    ''' which buffer positions each field uses.
    ''' </summary>
    Private Structure Sys_MinimumVentAndRampingTimer_Struct
        Dim Fan As Int16
        Dim RampingTime As Int16
        Dim VentilationChange As Int16
        Dim MinimumOff As Int16
    End Structure

    ''' <summary>
    ''' Fan names looked up by the stored Fan value; position 0 is the placeholder entry, then one
    ''' entry per relay from TUN_FAN1 through EXH_FAN10 in loop order.
    ''' </summary>
    Protected m_listStrFans As New List(Of String)

    Private m_objStruct As Sys_MinimumVentAndRampingTimer_Struct


    Public Sub New()
        m_intTableCommandID = 157
        _ShowColumnsHeader = False
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Added first so a Fan value of 0 selects this entry and relay names start at position 1.
        m_listStrFans.Add(GetRelayLanguageString(0)) ' NULL dlt

        For i As Relays = Relays.TUN_FAN1 To Relays.EXH_FAN10
            m_listStrFans.Add(GetRelayLanguageString(i))
        Next i
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' VB names are case-insensitive, so Index below is this same variable; it starts at 1 and
        ' the same counter is passed to every call in order.
        Dim index As Int32 = 1

        Utilities.ElementConverterA(conv_buf, m_objStruct.Fan, data_direction, Index)
        Utilities.ElementConverterA(conv_buf, m_objStruct.RampingTime, data_direction, Index)
        Utilities.ElementConverterA(conv_buf, m_objStruct.VentilationChange, data_direction, Index)
        Utilities.ElementConverterA(conv_buf, m_objStruct.MinimumOff, data_direction, Index)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        ' Only the fan cell in row 0 becomes a combobox, and the loop adds every fan name to its
        ' item list in list order.
        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell()
        For j As Integer = 0 To m_listStrFans.Count - 1 'Init combobox of fans
            dg_display.ComboCellList(0, 1) = m_listStrFans(j)
        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 4
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' Fan is used directly as a list position, so it must lie between 0 and
        ' m_listStrFans.Count - 1 or the List indexer throws.
        dg_table.Value(0, 1) = m_listStrFans(m_objStruct.Fan)
        dg_table.Value(0, 0) = Language("Sys_MinimumVentAndRampingTimer_Struct.Fan")
        dg_table.Value(1, 0) = Language("Sys_MinimumVentAndRampingTimer_Struct.RampingTime")
        dg_table.Value(2, 0) = Language("Sys_MinimumVentAndRampingTimer_Struct.VentilationChange")
        dg_table.Value(3, 0) = Language("Sys_MinimumVentAndRampingTimer_Struct.MinimumOff")
        dg_table.Value(1, 1) = m_objStruct.RampingTime
        dg_table.Value(2, 1) = m_objStruct.VentilationChange
        dg_table.Value(3, 1) = m_objStruct.MinimumOff
        ' Snapshotting the freshly loaded values gives ValueValidation something to restore on a
        ' rejected edit.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' The fan is read from the display grid rather than from dg_table, unlike the three timer
        ' values below.
        m_objStruct.Fan = CByte(dg_display(0, 1))
        m_objStruct.RampingTime = CShort(dg_table.Value(1, 1))
        m_objStruct.VentilationChange = CShort(dg_table.Value(2, 1))
        m_objStruct.MinimumOff = CShort(dg_table.Value(3, 1))
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val = 0
        Dim max_val = 0
        Dim ua = dg_table.Value(row_num, col_num)

        ' Row 0 is the fan combobox, so it returns with no check; every other row must be numeric
        ' and pass CheckMinus before its range is tested.
        Select Case row_num
            Case 0 'Fan
                Return
            Case Else
                If Not CheckMinus(ua) Or Not IsNumeric(ua) Then
                    dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
                    Return
                End If
                ' Example: a RampingTime of 400 exceeds the 300 limit, so the message shows 10 and
                ' 300 and the cell reverts to help_array's last accepted value.
                Select Case row_num
                    Case 1 'RampingTime
                        min_val = 10
                        max_val = 300
                    Case 2 'VentilationChange
                        min_val = 5
                        max_val = 50
                    Case 3 'MinimumOff
                        min_val = 10
                        max_val = 300
                    Case Else
                        Return
                End Select
        End Select
        If Not CheckMinMaxValue(ua, min_val, max_val) Then
            ShowMinMaxMsg(Language("PP_Message5"), min_val, max_val)
            dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If
        ' Storing the accepted value makes it the fallback for the next rejected edit of this
        ' cell.
        help_array(row_num, col_num) = ua

    End Sub

End Class
