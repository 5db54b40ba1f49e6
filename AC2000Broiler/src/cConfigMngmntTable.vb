' Shows and edits the starting chick count in a two-row grid. Row 0 holds the initial count and
' row 1 holds that count minus m_intMortalitySum. ConvertDataFromStructureToDataTable fills the
' grid from m_objInitiatePoultry, keeps a snapshot in m_dtTemp and seeds help_array.
' ValueValidation checks each edit against help_array and keeps the derived row in step,
' UpdateStruct writes the initial count back, and TransmitData packs and sends it through
' m_objInitiatePoultry. PoultryCountVer13 repeats the same logic on the NewVerHistoryMortality
' base.
Imports DalnoMex
Imports SolnoLio

Public Class PoultryCount
  Inherits NewHistoryMortality

#Region "Field ..."

  ''' <summary>
  ''' Snapshot of the grid as filled from the structure; it is a separate copy, so later edits in
  ''' the grid don't change it.
  ''' </summary>
  Private m_dtTemp As DataTable

#End Region


#Region "Property ..."

  ''' <summary>
  ''' The getter hands out another copy, so callers can't alter m_dtTemp, and values assigned to the
  ''' property are discarded.
  ''' </summary>
  Public Overrides Property TableDB As DataTable
    Get
      Return m_dtTemp.Copy
    End Get
    Set(value As DataTable)
      'Nothing 
    End Set
  End Property


#End Region

#Region "Methods ..."
  ''' <summary>
  ''' Upload conversion starts at row 0, column 1, the first value cell, because column 0 holds only
  ''' captions.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    m_listStrColumnsCaptionsKeys = New List(Of String) From {"Initial Chicks", "Updated Count"}
    m_intNofRecordsInBlockSizeInBytes = 4
    m_intCurrentPCIndex = 0
    m_intStartColumnIndexForConvertDataForUpload = 1
    m_intStartRowIndexForConvertDataForUpload = 0
    m_boolConvertDataForUpload = True
  End Sub
  Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

    dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
    ' Column 0 and cell (row 1, column 1) are locked, leaving the initial count as the only
    ' editable value; DataGridView.Item takes the column index first.
    dg_display.TheDataGrid.Columns(0).ReadOnly = True
    dg_display.TheDataGrid.Item(1, 1).ReadOnly = True
    dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

    dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("Ac2_Config_Col1").ToString
    dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("Ac2_Config_Col2").ToString

    Return True
  End Function
  Public Overrides Sub SetRowsAndColsNum()
    m_intTableTotalColumns = 2
    m_intTableTotalRows = 2
  End Sub
  Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

    dg_table(0, 0) = Language.Item("Ac2_Port_Row0")
    dg_table(0, 1) = m_objInitiatePoultry.InitPoultry
    dg_table(1, 0) = Language.Item("Ac2_Port_Row1")
    ' The derived count is shown but never stored; for example an initial count of 20000 with
    ' m_intMortalitySum 300 shows 19700.
    dg_table(1, 1) = m_objInitiatePoultry.InitPoultry - m_intMortalitySum
    m_dtTemp = dg_table.GetDataTable.Copy
    ' help_array is seeded from the freshly filled grid, and ValueValidation restores rejected
    ' entries from it.
    UpdateHelpArray(dg_table)
  End Sub
  Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    ' Only the initial count is written back; row 1 is recomputed on the next fill, so anything
    ' held there is lost.
    m_objInitiatePoultry.InitPoultry = dg_table(0, 1)
  End Sub
  Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    Dim min As Object, max As Object
    min = 0
    max = 0

    Dim answer As Object = dg_table(row_num, col_num)

    ' Or evaluates both checks. Input that fails either one is silently reverted to its help_array
    ' value, with no range message.
    If Not CheckMinus(answer) Or Not IsNumeric(answer) Then
      dg_table(row_num, col_num) = help_array(row_num, col_num)
      Exit Sub
    End If

    Dim int_mort As Integer
    ' Only row 0 gets a range, 0 to 99999; any other row keeps 0 to 0, and row 1 is locked in the
    ' grid anyway.
    Select Case row_num
      Case 0
        min = 0
        max = 99999
    End Select

    ' On a range failure both the entry and the count below it are restored, so the pair stays
    ' consistent; for example 150000 shows the message and returns both cells to their previous
    ' values.
    If Not CheckMinMaxValue(answer, min, max) Then

      ShowMinMaxMsg(Language.Item("Ac2_Msg0"), min, max)
      dg_table(row_num, col_num) = help_array(row_num, col_num)
      dg_table(row_num + 1, col_num) = help_array(row_num + 1, col_num)
    Else
      ' The current count follows the new entry. For example, 10000 entered with
      ' m_intMortalitySum of 250 gives 9750.
      int_mort = answer - m_intMortalitySum 'mort.
      dg_table(row_num + 1, col_num) = int_mort
      ' help_array changes only after acceptance, so these become the values the next rejected
      ' edit restores.
      help_array(row_num + 1, col_num) = int_mort
      help_array(row_num, col_num) = answer
    End If


  End Sub
  Public Overrides Function TransmitData(Primery As Byte, offset As UInt16) As Boolean
    ' The buffer must be filled from InitPoultry before transmitting. The offset argument is
    ' not used and 0 is sent.
    m_objInitiatePoultry.CopyData(DataDirection.StructToBuffer)
    Return m_objInitiatePoultry.TransmitData(Primery, 0)
  End Function

#End Region
End Class
''' <summary>
''' The method bodies match PoultryCount; only the base class differs.
''' </summary>
Public Class PoultryCountVer13
  Inherits NewVerHistoryMortality

#Region "Field ..."

  Private m_dtTemp As DataTable

#End Region


#Region "Property ..."

  Public Overrides Property TableDB As DataTable
    Get
      Return m_dtTemp.Copy
    End Get
    Set(value As DataTable)
      'Nothing 
    End Set
  End Property


#End Region

#Region "Methods ..."
  Public Sub New()
    MyBase.New()
    m_listStrColumnsCaptionsKeys = New List(Of String) From {"Initial Chicks", "Updated Count"}
    m_intNofRecordsInBlockSizeInBytes = 4
    m_intCurrentPCIndex = 0
    m_intStartColumnIndexForConvertDataForUpload = 1
    m_intStartRowIndexForConvertDataForUpload = 0
    m_boolConvertDataForUpload = True
  End Sub
  Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

    dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
    dg_display.TheDataGrid.Columns(0).ReadOnly = True
    dg_display.TheDataGrid.Item(1, 1).ReadOnly = True
    dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

    dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("Ac2_Config_Col1").ToString
    dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("Ac2_Config_Col2").ToString

    Return True
  End Function
  Public Overrides Sub SetRowsAndColsNum()
    m_intTableTotalColumns = 2
    m_intTableTotalRows = 2
  End Sub
  Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

    dg_table(0, 0) = Language.Item("Ac2_Port_Row0")
    dg_table(0, 1) = m_objInitiatePoultry.InitPoultry
    dg_table(1, 0) = Language.Item("Ac2_Port_Row1")
    ' Example: InitPoultry 5000 with m_intMortalitySum 120 shows 4880 in the locked row.
    dg_table(1, 1) = m_objInitiatePoultry.InitPoultry - m_intMortalitySum
    m_dtTemp = dg_table.GetDataTable.Copy
    UpdateHelpArray(dg_table)
  End Sub
  Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    m_objInitiatePoultry.InitPoultry = dg_table(0, 1)
  End Sub
  Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    Dim min As Object, max As Object
    min = 0
    max = 0

    Dim answer As Object = dg_table(row_num, col_num)

    If Not CheckMinus(answer) Or Not IsNumeric(answer) Then
      dg_table(row_num, col_num) = help_array(row_num, col_num)
      Exit Sub
    End If

    Dim int_mort As Integer
    Select Case row_num
      Case 0
        min = 0
        max = 99999
    End Select

    If Not CheckMinMaxValue(answer, min, max) Then

      ShowMinMaxMsg(Language.Item("Ac2_Msg0"), min, max)
      dg_table(row_num, col_num) = help_array(row_num, col_num)
      ' Restoring row_num + 1 depends on row_num being 0, the only editable row in this two-row
      ' table.
      dg_table(row_num + 1, col_num) = help_array(row_num + 1, col_num)
    Else
      ' answer is still an Object here, so the subtraction is resolved at run time and the result
      ' is converted to Integer; 8000 entered with a sum of 0 stays 8000.
      int_mort = answer - m_intMortalitySum 'mort.
      dg_table(row_num + 1, col_num) = int_mort
      help_array(row_num + 1, col_num) = int_mort
      help_array(row_num, col_num) = answer
    End If


  End Sub
  Public Overrides Function TransmitData(Primery As Byte, offset As UInt16) As Boolean
    m_objInitiatePoultry.CopyData(DataDirection.StructToBuffer)
    Return m_objInitiatePoultry.TransmitData(Primery, 0)
  End Function

#End Region
End Class
