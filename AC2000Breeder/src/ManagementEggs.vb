' Lets the user add laid eggs and hatchings for the current growth day, then sends the resulting
' daily totals to the device. It reads the current totals from its own egg history and from a
' linked hatch history. It shows them in a four-row grid with an add row above each total. On
' transmit it hands the totals to two single-value update tables that pack and send them.
' InitializeTable must run first so the linked history and update objects are set.
Imports System.Windows.Forms
Imports DalnoMex

Public Class ManagementEggs
    Inherits NewHistoryEggs

    Protected m_intMortality As Short
    Protected m_intCulled As Short
    Private m_objEggUpdate As EggUpdate
    Private m_objHatchUpdate As HatchUpdate

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i = 0 To _RelatedObjects.Count - 1
            Dim ClassName = _RelatedObjects.Item(i).GetType.Name
            ' Related objects are matched by exact runtime type name; if one is absent, its field
            ' stays Nothing and the later calls that use it fail.
            If ClassName = "HatchesHistory" Then
                m_ObjRelaytedData = _RelatedObjects.Item(i)
            ElseIf ClassName = "EggUpdate" Then
                m_objEggUpdate = _RelatedObjects.Item(i)
            ElseIf ClassName = "HatchUpdate" Then
                m_objHatchUpdate = _RelatedObjects.Item(i)
            End If
        Next
        ' Example: with a record size of 8 and growth day 10, the hatch history points at offset
        ' 80, and this table's own index ends one record earlier at 72.
        m_intCurrentPCIndex = m_intRecordSize * m_intGrowthDay
        m_ObjRelaytedData.PCTableIndex = m_intCurrentPCIndex
        m_intCurrentPCIndex = m_intCurrentPCIndex - m_intRecordSize
    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns.Item(0).HeaderText = Language("Ac2_Config_Col1").ToString
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = Language("Ac2_Config_Col2").ToString
        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 4

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        dg_table.Item(0, 0) = Language("AddEggs")
        ' Add rows always start at 0; their value matters only through the total it changes in
        ' ValueValidationVer1.
        dg_table.Item(0, 1) = 0
        dg_table.Item(1, 0) = Language("DailyEggs")
        dg_table.Item(1, 1) = Me(m_intGrowthDay).DatAccumulate

        dg_table.Item(2, 0) = Language("AddHatching")
        dg_table.Item(2, 1) = 0
        dg_table.Item(3, 0) = Language("DailyHatching")
        dg_table.Item(3, 1) = m_ObjRelaytedData(m_intGrowthDay).DatAccumulate

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Only the total rows are sent, and each cell value is converted to Short on assignment;
        ' the add rows reach the device solely through the totals they adjusted.
        m_objEggUpdate.DataToUpdate = dg_table.Item(1, 1)
        m_objHatchUpdate.DataToUpdate = dg_table.Item(3, 1)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ' Only table version 1 is validated; other versions accept any edit unchanged.
        If Me.Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

    Protected Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim min_value As Object = 0
        Dim max_value As Object = 0
        Dim cell_value As Object = dg_table.Item(row_num, col_num)

        ' Negative or non-numeric entries are reverted to the last accepted value in help_array.
        If Utilities.CheckMinus(cell_value) And IsNumeric(cell_value) Then
        Else 'the cell value is minus or not numeric
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case row_num
            Case 1, 3
                min_value = 0
                max_value = 9999
                If Not Utilities.CheckMinMaxValue(cell_value, min_value, max_value) Then
                    Utilities.ShowMinMaxMsg(Language("Ac2_Msg0"), min_value, max_value)
                    dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                Else
                    help_array(row_num, col_num) = cell_value
                End If
            Case 0, 2
                min_value = 0
                max_value = 9999
                If Not Utilities.CheckMinMaxValue(cell_value, min_value, max_value) Then
                    Utilities.ShowMinMaxMsg(Language("Ac2_Msg0"), min_value, max_value)
                    dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                Else
                    help_array(row_num, col_num) = cell_value
                    ' The total below is rebuilt from its last accepted value, not from the cell
                    ' as shown, e.g. a stored total of 120 plus an entry of 30 gives 150.
                    dg_table.Item(row_num + 1, col_num) = Val(help_array(row_num + 1, col_num)) + Val(cell_value)
                End If
        End Select
    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        'create bool variable 
        Dim res As Boolean = False
        m_objEggUpdate.CopyData(DalnoMex.DataDirection.WindowsToDevice)
        m_objHatchUpdate.CopyData(DalnoMex.DataDirection.WindowsToDevice)
        ' The controller ID replaces the Primery argument, and secondary and offset go out as 0
        ' whatever the caller passed.
        res = (m_objEggUpdate.TransmitData(m_intControllerID, 0, 0))
        ' The hatch update is sent even after a failed egg send, and the result is True only when
        ' both sends succeed.
        res = res And (m_objHatchUpdate.TransmitData(m_intControllerID, 0, 0))
        Return res
    End Function
End Class
Public Class EggUpdate
    Inherits BirdsDataUpdate
    Public Sub New()
        ' Command ID 79 is all that distinguishes this table from HatchUpdate, which uses 80.
        m_intTableCommandID = 79
    End Sub
End Class
Public Class HatchUpdate
    Inherits BirdsDataUpdate
    Public Sub New()
        m_intTableCommandID = 80
    End Sub
End Class
