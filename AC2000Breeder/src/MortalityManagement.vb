' Lets the user add female and male mortality for the current growth day, then sends the resulting
' daily totals to the device. Female totals come from this table's own history and male totals
' from a linked MaleMortalityHistory, and the grid shows an add row above each total. On transmit,
' FemaleMortalityUpdate and MaleMortalityUpdate pack the two totals and send them. Both are built
' on BirdsDataUpdate, which writes one Short into its buffer and sends it. InitializeTable must
' run before the other methods so the linked objects are set.
Imports System.Windows.Forms
Imports AC2000_Broiler
Imports DalnoMex
Imports SolnoLio

Public Class MortalityManagement
    Inherits NewHistoryMortality
    Protected m_intMortality As Short
    Protected m_intCulled As Short
    Private m_objMaleMortalityUpdate As MaleMortalityUpdate
    Private m_objFemaleMortalityUpdate As FemaleMortalityUpdate
    Private m_objMaleMortality As MaleMortalityHistory

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i = 0 To _RelatedObjects.Count - 1
            Dim ClassName = _RelatedObjects.Item(i).GetType.Name
            ' Related objects are matched by exact runtime type name; if one is absent, its field
            ' stays Nothing and the later calls that use it fail.
            If ClassName = "MaleMortalityHistory" Then
                m_objMaleMortality = _RelatedObjects.Item(i)
            ElseIf ClassName = "MaleMortalityUpdate" Then
                m_objMaleMortalityUpdate = _RelatedObjects.Item(i)
            ElseIf ClassName = "FemaleMortalityUpdate" Then
                m_objFemaleMortalityUpdate = _RelatedObjects.Item(i)
            End If
        Next
        ' The male history gets the growth-day record offset, record size times growth day; this
        ' table's own index is then moved back by one record.
        m_intCurrentPCIndex = m_intRecordSize * m_intGrowthDay
        m_objMaleMortality.PCTableIndex = m_intCurrentPCIndex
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
        dg_table.Item(0, 0) = Language("Female_Mortality")
        ' Add rows always start at 0; their value matters only through the total it changes in
        ' ValueValidation.
        dg_table.Item(0, 1) = 0
        dg_table.Item(1, 0) = Language("daily_female")
        dg_table.Item(1, 1) = Me(m_intGrowthDay).DatAccumulate

        dg_table.Item(2, 0) = Language("Male_Mortality")
        dg_table.Item(2, 1) = 0
        dg_table.Item(3, 0) = Language("daily_male")
        dg_table.Item(3, 1) = m_objMaleMortality(m_intGrowthDay).DatAccumulate

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Only the total rows are sent, and each cell value is converted to Short on assignment.
        m_objFemaleMortalityUpdate.DataToUpdate = dg_table.Item(1, 1)
        m_objMaleMortalityUpdate.DataToUpdate = dg_table.Item(3, 1)
    End Sub

    ''' <summary>
    ''' Unlike ManagementEggs, this check runs for every table version.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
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
                    ' The total below becomes its last accepted value plus the entry, e.g. 5
                    ' stored and 3 entered gives 8. A second entry of 2 then gives 7, not 10, as
                    ' long as the total's help_array entry has not changed.
                    dg_table.Item(row_num + 1, col_num) = Val(help_array(row_num + 1, col_num)) + Val(cell_value)
                End If
        End Select
    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        'create bool variable 
        Dim res As Boolean = False
        m_objMaleMortalityUpdate.CopyData(DalnoMex.DataDirection.WindowsToDevice)
        m_objFemaleMortalityUpdate.CopyData(DalnoMex.DataDirection.WindowsToDevice)
        ' Male goes first here; the controller ID replaces Primery, and secondary and offset are
        ' sent as 0.
        res = (m_objMaleMortalityUpdate.TransmitData(m_intControllerID, 0, 0))
        ' The female update is sent even after a failed male send, and the result is True only
        ' when both sends succeed.
        res = res And (m_objFemaleMortalityUpdate.TransmitData(m_intControllerID, 0, 0))
        Return res
    End Function
End Class

Public Class FemaleMortalityUpdate
    Inherits BirdsDataUpdate
    Public Sub New()
        ' Command IDs 66 and 67 are the only difference between the female and male update tables.
        m_intTableCommandID = 66
    End Sub
End Class
Public Class MaleMortalityUpdate
    Inherits BirdsDataUpdate
    Public Sub New()
        m_intTableCommandID = 67
    End Sub
End Class
''' <summary>
''' Single-value table whose whole payload is the Short in DataToUpdate, written at buffer index 1.
''' </summary>
Public Class BirdsDataUpdate
    Inherits cAC2000Table
    Public Property DataToUpdate As Short = 0
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Reading from the device is skipped, so DataToUpdate changes only through its setter.
        If data_direction = DalnoMex.DataDirection.DeviceToWindows Then
            Return
        End If

        Utilities.ElementConverter(conv_buf, DataToUpdate, data_direction, 1, IsBigEndian)

    End Sub
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean

        ' Secondary and offset are always forwarded as 0, whatever arguments the caller passed.
        Return MyBase.TransmitData(Primery, 0, 0)

    End Function
End Class
