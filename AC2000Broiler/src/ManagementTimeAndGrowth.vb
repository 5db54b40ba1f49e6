' Edits a two-row table: a timer held in this object, and a growth day held by a related
' ManagementTimeAndGrowthDay object. InitializeTable finds that related object by its type name,
' so it must run before any method that reads or writes the growth day. Rows go out to the grid
' through FromNumToTime and come back through FromTimeToNum. TransmitData first packs the day
' object, then sends this table, then the day object.
Imports DalnoMex
Imports SolnoLio
Partial Public Class ManagementTimeAndGrowth
    Inherits cTable
    Private m_sngTimer As Single
    Public m_objManagementTimeAndGrowthDay As ManagementTimeAndGrowthDay

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 52
        m_strTableName = "AC_Menu_2_4"
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' The object is picked up only when a related object's type name is exactly
    ''' ManagementTimeAndGrowthDay; if none is found the field stays Nothing.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Dim i As Integer
        For i = 0 To _RelatedObjects.Count - 1
            Dim tName As String = _RelatedObjects(i).GetType().Name
            Select Case tName
                Case "ManagementTimeAndGrowthDay" : m_objManagementTimeAndGrowthDay = _RelatedObjects(i)
            End Select
        Next
    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte,
      ByVal offset As UShort) As Boolean

        'Update m_objManagementTimeAndGrowthDay

        m_objManagementTimeAndGrowthDay.GrowthDay = m_objManagementTimeAndGrowthDay.GrowthDay
        ' The day object's buffer is packed before the transmits, so it sends the current growth
        ' day.
        m_objManagementTimeAndGrowthDay.CopyData(DataDirection.StructureToArray)

        ' A failed send of this table stops the sequence, and the day object is not sent.
        If MyBase.TransmitData(Primery, Secondery, offset) = False Then Return False
        Return m_objManagementTimeAndGrowthDay.TransmitData(Primery, offset)

    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
        End Select
    End Sub


    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim ptr As Integer = 1

        ' The only field in this table's buffer is the timer, a Single starting at index 1.
        Utilities.ElementConverter(conv_buf, m_sngTimer, data_direction, ptr, IsBigEndian)


    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Select Case Table_Version
            Case 1
                Return DisplayDataGridVer1(dg_display)
        End Select
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        ' Column 0 holds the fixed row labels and is read-only; only the value column can be
        ' edited.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("Ac2_Config_Col1").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("Ac2_Config_Col2").ToString
        dg_display.CellFormat(0, 1) = "{0:0}"
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
        End Select
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)


        dg_table(0, 0) = Language("Ac2_Timer_Row0")
        ' The timer is stored as a number and shown as a time string; UpdateStructVer1 converts it
        ' back with FromTimeToNum.
        dg_table(0, 1) = Utilities.FromNumToTime(m_sngTimer)

        dg_table(1, 0) = Language("Ac2_GrowthDay_Row0")
        ' The growth day is read from, and written to, the related object, not this table's
        ' buffer.
        dg_table(1, 1) = m_objManagementTimeAndGrowthDay.GrowthDay
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Table_Version
            Case 1
                UpdateStructVer1(dg_table, dg_display)
        End Select
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        m_sngTimer = Utilities.FromTimeToNum(dg_table(0, 1))
        m_objManagementTimeAndGrowthDay.GrowthDay = dg_table(1, 1)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case Table_Version
            Case 1
                ValueValidationVer1(row_num, col_num, dg_table)
        End Select
    End Sub
    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))

        ' Adds the growth day's current value to the list; later changes to the day object do not
        ' change the list entry.
        VariablesList.Add(m_objManagementTimeAndGrowthDay.GrowthDay)

    End Sub



    ''' <summary>
    ''' Times go through Check_Time; numbers must lie in their range. A rejected entry returns to the
    ''' last accepted value in help_array.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim new_val As Object = dg_table.Value(row_num, col_num)
        Dim min As Object = 0
        Dim max As Object = 0
        If row_num = 0 Then
            ' Row 0 always takes whatever Check_Time returns, given the previous accepted value,
            ' and stores it as the new accepted value.
            dg_table.Value(row_num, col_num) = Utilities.Check_Time(new_val, help_array(row_num, col_num))
            help_array(row_num, col_num) = dg_table.Value(row_num, col_num)
            Exit Sub
        End If
        ' A negative or non-numeric entry quietly returns to the last accepted value, with no
        ' message.
        If Not Utilities.CheckMinus(new_val) Or Not IsNumeric(new_val) Then
            dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        ' Row 1: the growth day.
        max = MAX_DAY
        ' The growth day must lie between 0 and MAX_DAY. An entry above MAX_DAY shows the range
        ' message and is reverted; an accepted one becomes the new value to return to.
        If Not Utilities.CheckMinMaxValue(new_val, min, max) Then
            Utilities.ShowMinMaxMsg(CStr(Language("Ac2_Msg0")), min, max)
            dg_table.Value(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = new_val
        End If
    End Sub
End Class
