' Management tables that pair an edit grid with companion objects found in RelatedObjects by type
' name. MaleFemaleCurve shows a 16-row day list beside the inherited female values and a male
' curve, writes both columns back, and transmits the female and then the male data.
' NewManagementMortality and its Ver13 twin let the user add today's mortality and culled counts
' and preview running totals. TransmitData hands those totals to a NewMortalityUpdate for sending.
' InitiatePoultry holds the single initial chick count that the poultry count tables read, edit
' and transmit.
Imports DalnoMex
Imports SolnoLio

Public Class MaleFemaleCurve
  Inherits CurveFemale


#Region "Fields ... "
  ''' <summary>
  ''' Set in InitializeTable from RelatedObjects. Every later method uses it without a Nothing
  ''' check, so a CurveMale must be among the related objects.
  ''' </summary>
  Private m_objCurveMale As CurveMale
#End Region

#Region "Methods ..."

  Public Sub New()
    MyBase.New()
    m_strTableName = "Male Female Curve"
  End Sub
  Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
    Dim other_class_name As String
    MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    ' GetType.Name gives the exact runtime class name, so a subclass of CurveMale is not matched;
    ' if several objects match, the last one wins.
    For i As Integer = 0 To MyBase.RelatedObjects.Count - 1
      other_class_name = MyBase.RelatedObjects(i).GetType.Name
      Select Case other_class_name
        Case "CurveMale"
          m_objCurveMale = MyBase.RelatedObjects(i)
      End Select

    Next
  End Sub
  Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

    dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
    dg_display.TheDataGrid.Columns(0).ReadOnly = True
    dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
    dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
    ' Both curve columns show three decimals, matching the strings written by
    ' ConvertDataFromStructureToDataTable.
    dg_display.ColumnFormat(1) = "{0:0.000}"
    dg_display.ColumnFormat(2) = "{0:0.000}"

    dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("Day")
    dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("Female")
    dg_display.TheDataGrid.Columns(2).HeaderText = Language.Item("Male")

    Return True

  End Function
  Public Overrides Sub SetRowsAndColsNum()
    m_intTableTotalColumns = 3
    ' The fill and write-back loops run over this count, so m_strListDays and both curves need at
    ' least 16 entries.
    m_intTableTotalRows = 16 '*Change when changing table size
  End Sub
  Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
    For i As Integer = 0 To m_intTableTotalRows - 1
      dg_table(i, 0) = m_strListDays(i)
      ' Values go into the grid as three-decimal strings, for example 0.5 becomes 0.500, and
      ' UpdateStruct parses them back with Val.
      dg_table(i, 1) = String.Format("{0:0.000}", MyBase.m(i))
      dg_table(i, 2) = String.Format("{0:0.000}", m_objCurveMale(i))
    Next

    UpdateHelpArray(dg_table)
  End Sub
  Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    For i As Integer = 0 To m_intTableTotalRows - 1

      ' Val reads the leading number with a period as the decimal separator, whatever the culture,
      ' and text that doesn't parse gives 0. Values are stored unscaled; CopyData scales them by
      ' 1000 when sending.
      MyBase.m(i) = Val(dg_table(i, 1))

      ' The male curve is written through its default indexer, with the same parsing as the female
      ' column.
      m_objCurveMale(i) = Val(dg_table(i, 2))

    Next


  End Sub

  Public Overrides Function TransmitData(Primery As Byte, offset As UInt16) As Boolean
    ' The female curve goes first; both transmits decide the return value. The male buffer is
    ' packed from its curve before its own transmit.
    Dim bolFemaleSent As Boolean = MyBase.TransmitData(Primery, offset)
    m_objCurveMale.CopyData(DataDirection.ViewToTransmit)
    ' bolFemaleSent is computed before this line, so the male transmit runs even when the female
    ' one failed.
    Return m_objCurveMale.TransmitData(Primery, offset) And bolFemaleSent
  End Function


#End Region


End Class
''' <summary>
''' Rows 0 and 2 take today's new mortality and culled counts, which start at 0 each time the grid
''' is filled. Rows 1 and 3 show the accumulated totals plus those additions.
''' </summary>
Public Class NewManagementMortality
  Inherits NewHistoryMortality


#Region "Fields ... "
  ''' <summary>
  ''' Totals set by UpdateStruct and read by TransmitData; until UpdateStruct runs they keep their
  ''' last value, initially 0.
  ''' </summary>
  Protected m_intMortality As Short
  Protected m_intCulled As Short
  Private m_objMortalityUpdate As NewMortalityUpdate

#End Region

#Region "Methods ..."

  Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
    Dim other_class_name As String
    MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    For i As Integer = 0 To MyBase.RelatedObjects.Count - 1
      other_class_name = MyBase.RelatedObjects(i).GetType.Name
      Select Case other_class_name
        Case "NewMortalityUpdate"
          m_objMortalityUpdate = MyBase.RelatedObjects(i)
      End Select
    Next

    ' Version0 tables always move the index, while other versions do so only from growth day 2 and
    ' otherwise keep the base value; for example m_intRecordSize 8 and growth day 5 give 32.
    If m_enumTableVersion = DalnoMex.TableVersion.Version0 Then
      m_intCurrentPCIndex = m_intRecordSize * (m_intGrowthDay - 1)
    Else
      If m_intGrowthDay > 1 Then
        m_intCurrentPCIndex = m_intRecordSize * (m_intGrowthDay - 1)
      End If
    End If


  End Sub
  Public Overrides Function TransmitData(Primery As Byte, offset As UInt16) As Boolean
    ' Totals, not just today's additions, are handed over before the buffer is packed. The
    ' offset is ignored and 0 is sent.
    m_objMortalityUpdate.AddMortality = m_intMortality
    m_objMortalityUpdate.AddedCulled = m_intCulled
    m_objMortalityUpdate.CopyData(DataDirection.StructToBuffer)
    Return m_objMortalityUpdate.TransmitData(Primery, 0)
  End Function
  Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

    dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
    ' Only the caption column is locked, so rows 1 and 3 accept typing; ValueValidation limits
    ' them to 0.
    dg_display.TheDataGrid.Columns(0).ReadOnly = True
    dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter


    dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("Ac2_Config_Col1").ToString
    dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("Ac2_Config_Col2").ToString

    Return True
  End Function
  Public Overrides Sub SetRowsAndColsNum()
    m_intTableTotalColumns = 2
    m_intTableTotalRows = 4
  End Sub
  Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

    dg_table(0, 0) = Language.Item("Ac2_Mort_Row0")
    ' The total rows show index 0 of m_intAccumulateForDay for mortality and index 1 for culled;
    ' the entry rows start at 0.
    dg_table(0, 1) = 0

    dg_table(1, 0) = Language.Item("Ac2_Mort_Row1")
    dg_table(1, 1) = m_intAccumulateForDay(0)
    dg_table(2, 0) = Language.Item("Ac2_Mort_Row2")
    dg_table(2, 1) = 0
    dg_table(3, 0) = Language.Item("Ac2_Mort_Row3")
    dg_table(3, 1) = m_intAccumulateForDay(1)
    UpdateHelpArray(dg_table)
  End Sub
  Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    ' Val returns a Double and the sum is converted to Short, so a total above 32767 raises
    ' OverflowException and a fractional entry is rounded; an entry of 3 with an accumulated 12
    ' stores 15.
    m_intMortality = Val(dg_table(0, 1)) + m_intAccumulateForDay(0)
    m_intCulled = Val(dg_table(2, 1)) + m_intAccumulateForDay(1)

  End Sub
  Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    Dim min As Object, max As Object
    min = 0
    max = 0
    Dim answer As Object = dg_table(row_num, col_num)
    ' The MortalityTypes value indexes m_intAccumulateForDay, so Mortality and Culled must stay
    ' aligned with the indexes 0 and 1 used when filling the grid and in UpdateStruct.
    Dim mort_type As MortalityTypes = MortalityTypes.Mortality
    If Not CheckMinus(answer) Or Not IsNumeric(answer) Then
      dg_table(row_num, col_num) = help_array(row_num, col_num)
      Exit Sub
    Else
      If row_num = 2 Then
        mort_type = MortalityTypes.Culled
      End If

    End If

    Select Case row_num
      ' Example: an accumulated culled count of 7 and an entry of 4 in row 2 shows 11 in row 3,
      ' the same total UpdateStruct will store.
      Case 0, 2 'updated mortality
        min = 0
        max = 9999
        If Not CheckMinMaxValue(answer, min, max) Then
          ShowMinMaxMsg(Language.Item("Ac2_Msg0"), min, max)
          dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
          help_array(row_num, col_num) = answer
          dg_table(row_num + 1, col_num) = m_intAccumulateForDay(mort_type) + Val(dg_table(row_num, col_num))
        End If
      ' Rows 1 and 3 keep min and max at 0, so any nonzero entry there is reverted and the range
      ' message is shown.
      Case Else
        If Not CheckMinMaxValue(answer, min, max) Then
          ShowMinMaxMsg(Language.Item("Ac2_Msg0"), min, max)
          dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
          help_array(row_num, col_num) = answer
        End If
    End Select


  End Sub

#End Region

End Class
''' <summary>
''' The method bodies match NewManagementMortality; only the base class differs.
''' </summary>
Public Class NewManagementMortalityVer13
  Inherits NewVerHistoryMortality


#Region "Fields ... "
  Protected m_intMortality As Short
  Protected m_intCulled As Short
  Private m_objMortalityUpdate As NewMortalityUpdate

#End Region

#Region "Methods ..."

  Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
    Dim other_class_name As String
    MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    For i As Integer = 0 To MyBase.RelatedObjects.Count - 1
      other_class_name = MyBase.RelatedObjects(i).GetType.Name
      Select Case other_class_name
        Case "NewMortalityUpdate"
          m_objMortalityUpdate = MyBase.RelatedObjects(i)
      End Select
    Next

    If m_enumTableVersion = DalnoMex.TableVersion.Version0 Then
      m_intCurrentPCIndex = m_intRecordSize * (m_intGrowthDay - 1)
    Else
      ' For tables other than Version0, on growth day 1 m_intCurrentPCIndex keeps the value set by
      ' the base class.
      If m_intGrowthDay > 1 Then
        m_intCurrentPCIndex = m_intRecordSize * (m_intGrowthDay - 1)
      End If
    End If


  End Sub
  Public Overrides Function TransmitData(Primery As Byte, offset As UInt16) As Boolean
    ' Sends the totals from UpdateStruct, not today's additions alone; the offset is ignored and 0
    ' is passed.
    m_objMortalityUpdate.AddMortality = m_intMortality
    m_objMortalityUpdate.AddedCulled = m_intCulled
    m_objMortalityUpdate.CopyData(DataDirection.StructToBuffer)
    Return m_objMortalityUpdate.TransmitData(Primery, 0)
  End Function
  Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

    dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
    dg_display.TheDataGrid.Columns(0).ReadOnly = True
    dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter


    dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("Ac2_Config_Col1").ToString
    dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("Ac2_Config_Col2").ToString

    Return True
  End Function
  Public Overrides Sub SetRowsAndColsNum()
    m_intTableTotalColumns = 2
    m_intTableTotalRows = 4
  End Sub
  Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

    dg_table(0, 0) = Language.Item("Ac2_Mort_Row0")
    dg_table(0, 1) = 0

    dg_table(1, 0) = Language.Item("Ac2_Mort_Row1")
    dg_table(1, 1) = m_intAccumulateForDay(0)
    dg_table(2, 0) = Language.Item("Ac2_Mort_Row2")
    dg_table(2, 1) = 0
    dg_table(3, 0) = Language.Item("Ac2_Mort_Row3")
    dg_table(3, 1) = m_intAccumulateForDay(1)
    UpdateHelpArray(dg_table)
  End Sub
  Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    m_intMortality = Val(dg_table(0, 1)) + m_intAccumulateForDay(0)
    m_intCulled = Val(dg_table(2, 1)) + m_intAccumulateForDay(1)

  End Sub
  Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    Dim min As Object, max As Object
    min = 0
    max = 0
    Dim answer As Object = dg_table(row_num, col_num)
    Dim mort_type As MortalityTypes = MortalityTypes.Mortality
    If Not CheckMinus(answer) Or Not IsNumeric(answer) Then
      dg_table(row_num, col_num) = help_array(row_num, col_num)
      Exit Sub
    Else
      If row_num = 2 Then
        mort_type = MortalityTypes.Culled
      End If

    End If

    Select Case row_num
      ' Rows 0 and 2 accept 0 to 9999; for example an accumulated mortality of 20 and an entry of
      ' 5 shows 25 in row 1.
      Case 0, 2 'updated mortality
        min = 0
        max = 9999
        If Not CheckMinMaxValue(answer, min, max) Then
          ShowMinMaxMsg(Language.Item("Ac2_Msg0"), min, max)
          dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
          help_array(row_num, col_num) = answer
          dg_table(row_num + 1, col_num) = m_intAccumulateForDay(mort_type) + Val(dg_table(row_num, col_num))
        End If
      Case Else
        If Not CheckMinMaxValue(answer, min, max) Then
          ShowMinMaxMsg(Language.Item("Ac2_Msg0"), min, max)
          dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
          help_array(row_num, col_num) = answer
        End If
    End Select


  End Sub

#End Region

End Class

''' <summary>
''' A one-field table behind the poultry count grids. PoultryCount reads and writes InitPoultry and
''' calls CopyData with StructToBuffer before each transmit.
''' </summary>
Public Class InitiatePoultry
  Inherits cEmptyTable

#Region "Fields ... "
  Private m_InitiatePoultry As Integer
#End Region
#Region "Properties ..."
  Public Sub New()
    MyBase.New()
    m_intTableCommandID = 24
  End Sub

  Public Property InitPoultry As Integer

    Get
      Return m_InitiatePoultry
    End Get
    Set(value As Integer)
      m_InitiatePoultry = value
    End Set
  End Property

#End Region

#Region "Methods ..."


  Public Overrides Sub CopyData(data_direction As DataDirection)

    ' The direction argument decides whether the count is written into conv_buf or read from it,
    ' with the byte order taken from IsBigEndian.
    ElementConverter(conv_buf, m_InitiatePoultry, data_direction, 1, IsBigEndian)

  End Sub

#End Region

End Class
