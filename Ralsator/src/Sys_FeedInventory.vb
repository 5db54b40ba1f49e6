' Shows and edits the feed inventory of each silo and the active feed bin. The main table (command
' 112) is paired with a companion FeedQuantityUpdate table (command 128), which only sends
' quantities to the PLC. Sys_FeedInventory finds the companion among the related objects during
' InitializeTable and sizes it to the silo count. It keeps the companion's quantities in step with
' m_snlArrayFeedInventory on every copy and edit. Transmission sends the main table first and
' sends the quantities only after that succeeds.
Option Explicit On
Imports DalnoMex.Utilities

Public Class FeedQuantityUpdate
    Inherits SolnoLio.cEmptyTable

#Region "Property for setting table"
    ''' <summary>
    ''' Holds one quantity per silo, sent in index order; it has two elements until SetNumberOfSilos
    ''' resizes it.
    ''' </summary>
    Private m_intArrayFeedQuantityUpdate() As Single
    Default Public Property Quantity(ByVal index As Integer) As Single ' use for updateStruct function
        Get
            Return m_intArrayFeedQuantityUpdate(index)
        End Get
        Set(ByVal value As Single)
            m_intArrayFeedQuantityUpdate(index) = value
        End Set
    End Property

    Public WriteOnly Property SetNumberOfSilos() As Integer
        Set(ByVal value As Integer)
            ' ReDim takes the upper bound, so value 4 gives indices 0 to 3. Without Preserve, the
            ' resize discards the previous quantities.
            ReDim m_intArrayFeedQuantityUpdate(value - 1)
        End Set
    End Property
#End Region
#Region "Table Initialization"
    Public Sub New()
        m_intTableCommandID = 128
        ReDim m_intArrayFeedQuantityUpdate(1)
    End Sub
#End Region

#Region "CopyData"
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' This table only sends: a PLC-to-object copy returns at once and leaves the quantities
        ' unchanged.
        If data_direction = DalnoMex.DataDirection.FROM_PLC_TO_OBJECT Then Exit Sub
        For i = 0 To m_intArrayFeedQuantityUpdate.Length - 1
            ElementConverterA(conv_buf, m_intArrayFeedQuantityUpdate(i), data_direction, 1)
        Next
    End Sub

#End Region
End Class
Public Class ActiveSilo
    Inherits SolnoLio.cPlatinumTable

#Region "Table Properties"
    Protected m_enumActiveSilo As DalnoMex.ActiveFeedBin
    Public Property ActiveFeedBin() As DalnoMex.ActiveFeedBin
        Get
            Return m_enumActiveSilo
        End Get
        Set(ByVal value As DalnoMex.ActiveFeedBin)
            m_enumActiveSilo = value
        End Set
    End Property
#End Region
#Region "Table Initialization"
    Public Sub New()
        m_intTableCommandID = 112
    End Sub
#End Region
#Region "Copy Data"
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' The enum travels as one byte through a local and is written back, so its numeric value
        ' has to fit in a Byte.
        Dim temp As Byte = m_enumActiveSilo
        ElementConverter(conv_buf, temp, data_direction, 1)
        m_enumActiveSilo = temp
    End Sub


#End Region
End Class
Public Class Sys_FeedInventory
    Inherits ActiveSilo

#Region "The table properties"
    ''' <summary>
    ''' Holds the texts for the active-bin combo. ConvertDataFromStructureToDataTable indexes this
    ''' list with m_enumActiveSilo, so each list index equals the enum value it shows.
    ''' </summary>
    Private m_strListActiveFeeder As New List(Of String)
    Private m_objFeedQuantityUpdate As FeedQuantityUpdate
#End Region
#Region "Constructor"
    Public Sub New()
        _ShowColumnsHeader = False
    End Sub
#End Region
#Region "Table initialization"
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' Runs the base initialisation before the inherited _RelatedObjects and m_intNumberOfSilos
        ' are read below.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i As Integer = 0 To _RelatedObjects.Count - 1
            ' Matches by runtime type name; if several related objects are FeedQuantityUpdate, the
            ' last one found is kept.
            Select Case _RelatedObjects(i).GetType.Name
                Case "FeedQuantityUpdate"
                    m_objFeedQuantityUpdate = _RelatedObjects(i)
            End Select
        Next
        m_objFeedQuantityUpdate.SetNumberOfSilos() = m_intNumberOfSilos  ' from parent table
        ' Two silos give three choices: index 0 for both bins, and 1 and 2 for single bins. With
        ' four silos, entry 0 becomes the all-bins text and bins 3 and 4 are appended, for five
        ' choices.
        m_strListActiveFeeder.AddRange({Language("PP_Both"), Language("PP_ActiveFeedBin") & "1", Language("PP_ActiveFeedBin") & "2"})
        If m_intNumberOfSilos = 4 Then
            m_strListActiveFeeder(0) = Language("PP_All")
            m_strListActiveFeeder.AddRange({Language("PP_ActiveFeedBin") & "3", Language("PP_ActiveFeedBin") & "4"})
        End If
    End Sub
#End Region
#Region "Table processing"
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' The base copies the active-bin byte. The loop then mirrors the inventory values into the
        ' companion, so a later TransmitData sends current quantities.
        MyBase.CopyData(data_direction)
        For i = 0 To m_intNumberOfSilos - 1
            m_objFeedQuantityUpdate.Quantity(i) = m_snlArrayFeedInventory(i)
        Next
    End Sub
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        ' The quantities go out only when the main table was sent. They are packed just before
        ' sending, use the same addressing, and their send result becomes the overall result.
        If MyBase.TransmitData(Primery, Secondery, offset) Then
            m_objFeedQuantityUpdate.CopyData(DalnoMex.DataDirection.FROM_OBJECT_TO_PLC)
            Return m_objFeedQuantityUpdate.TransmitData(Primery, Secondery, offset)
        End If
        Return False
    End Function
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        'set the alignment for column one
        dg_display.ColumnAlignment(m_colPds) = _
                           DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(m_colVALUE) = _
                   DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(m_colPds).ReadOnly = True

        ' The combo row sits at index m_intNumberOfSilos, right after the silo rows. It exists
        ' only when no silo is selected, as in SetRowsAndColsNum.
        If Not m_boolSiloSelected Then
            dg_display.CellPresentation(m_intNumberOfSilos, 1) = New DataGridViewComboBoxCell
            For i = 0 To m_strListActiveFeeder.Count - 1
                dg_display.CellFormat(m_intNumberOfSilos, 1) = "{0:0}"
                dg_display.ComboCellList(m_intNumberOfSilos, 1) = m_strListActiveFeeder(i)
            Next
        End If
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        ' For example, four silos give five rows, the last one for the active bin. With a silo
        ' selected, that row is dropped, leaving four.
        m_intTableTotalRows = m_intNumberOfSilos + 1
        If m_boolSiloSelected Then
            m_intTableTotalRows = m_intNumberOfSilos
        End If
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        ' Declared outside the loop so that after it i equals m_intNumberOfSilos, the index of the
        ' active-bin row.
        Dim i As Integer
        For i = 0 To m_intNumberOfSilos - 1
            ' The # in the label becomes the one-based bin number, so row 0 reads as bin 1.
            dg_table(i, m_colPds) = Language("Sys_FeedInv_Struct.Total_Feed_In_Bin").ToString.Replace("#", i + 1)
            dg_table(i, m_colVALUE) = m_snlArrayFeedInventory(i)
        Next
        If Not m_boolSiloSelected Then
            dg_table(i, m_colPds) = Language("Sys_FeedInv_Struct.Active_Silo")
            ' Shows the combo text whose list index equals the active-bin value; for example,
            ' value 2 shows the text for bin 2.
            dg_table(i, m_colVALUE) = m_strListActiveFeeder(m_enumActiveSilo)
        End If
        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer
        For i = 0 To m_intNumberOfSilos - 1
            ' Each edited silo value is converted once by WeightToTransmit and stored both in the
            ' companion and in the inventory array, so the two agree before the next transmit.
            Dim conv_value As Single = WeightToTransmit(dg_display(i, 1))
            m_objFeedQuantityUpdate.Quantity(i) = conv_value
            m_snlArrayFeedInventory(i) = conv_value
        Next
        If Not m_boolSiloSelected Then
            ' After the loop, i points at the active-bin row, whose combo value is assigned to the
            ' enum.
            m_enumActiveSilo = dg_display(i, 1)
        End If

    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim max_value As Object = 0
        Dim min_value As Object = 0
        Dim temp As Object = dg_table(row_num, col_num)
        ' An empty cell reverts to its help_array value, the last value accepted for that cell.
        If temp.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        Select Case row_num
            ' Only silo rows are range-checked. An entry that is not numeric or fails CheckMinus
            ' reverts at once. The upper bound depends on the weight unit: 99999 for Metric and
            ' 220258 otherwise.
            Case 0 To m_intNumberOfSilos - 1
                If Not CheckMinus(temp) Or Not IsNumeric(temp) Then
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If
                min_value = 0
                If weight_unit = DalnoMex.WeightUnits.Metric Then
                    max_value = 99999
                Else
                    max_value = 220258
                End If
            ' The active-bin row is a combo and gets no check here.
            Case Else
                Exit Sub
        End Select
        ' Rejected input shows the bounds and reverts. Accepted input becomes the new fallback in
        ' help_array.
        If Not CheckMinMaxValue(temp, min_value, max_value) Then
            ShowMinMaxMsg(Language("PP_Message5"), min_value, max_value)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = temp
        End If
    End Sub
    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        ' Appends one entry per silo in bin order, each inventory value passed through
        ' WeightToView with False.
        For i = 0 To m_intNumberOfSilos - 1
            VariablesList.Add(WeightToView(m_snlArrayFeedInventory(i), False))
        Next

    End Sub

#End Region
End Class
