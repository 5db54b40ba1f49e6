' Holds the controller's relay layout as an array of two-byte records (a function code and a mode
' flag). It moves that layout between the raw table buffer, a three-column grid and callers.
' CopyData fills or drains the records through conv_buf and rebuilds the list of function codes.
' ConvertDataFromStructureToDataTable reads that list for row labels, so it must run after
' CopyData, while UpdateStruct writes grid edits back into the records. TEMPO controllers use 32
' rows and the others 28, and sizing, row counts and index checks all branch on the controller
' type the same way.
Imports DalnoMex
Imports SolnoLio
Imports System.Windows.Forms
Public Class InstRelayLayout
    Inherits cAC2000Table

    Public Structure RelayLayout_Struct
        Dim Func As Byte
        Dim Mode As Byte  ' Valid Values 0-1
    End Structure

    ''' <summary>
    ''' Declared with upper bound 28, so 29 records (indexes 0 to 28). InitializeTable enlarges it
    ''' to upper bound 32 for TEMPO, and that ReDim without Preserve discards any earlier contents.
    ''' </summary>
    Private m_structP_Relay_Layout(28) As RelayLayout_Struct
    Private m_objdatagridDisplay As datagridDisplay
    ''' <summary>
    ''' Function codes in record order as last read by CopyData. The list is cleared and refilled on
    ''' each call, and ConvertDataFromStructureToDataTable indexes it by row.
    ''' </summary>
    Protected m_listIntInstalledRelaysFunc As New List(Of Byte)
    Sub New()
        m_intTableCommandID = 21
        _ShowColumnsHeader = True
        m_strTableName = "Relay layout"
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' Out-of-range indexes return Nothing, which for this structure is a record with Func and Mode
    ''' both 0. The valid range is 0 to 31 for TEMPO and 0 to 27 otherwise.
    ''' </summary>
    Default Public ReadOnly Property Relay(ByVal index As Integer) As RelayLayout_Struct
        Get
            If Me.ControllerType = ControllerTypes.TEMPO Then
                If index >= 0 And index < 32 Then
                    Return m_structP_Relay_Layout(index)
                Else : Return Nothing
                End If
            Else
                If index >= 0 And index < 28 Then
                    Return m_structP_Relay_Layout(index)
                Else : Return Nothing
                End If
            End If
        End Get
    End Property
    ''' <summary>
    ''' A relay counts as present when its function byte is nonzero. Indexes beyond the array report False.
    ''' </summary>
    Public ReadOnly Property RelayExist(ByVal index As Integer) As Boolean
        Get
            ' Jumping out of the array
            If index > UBound(m_structP_Relay_Layout) Then
                Return False
            Else
                If m_structP_Relay_Layout(index).Func <> 0 Then
                    Return True
                Else
                    Return False
                End If

            End If

        End Get

    End Property
    ''' <summary>
    ''' Returns the array index of the first record whose function code equals number, searching
    ''' indexes 1 up to 32 (TEMPO) or 28. Record 0 is never examined, so a result of 0 means no
    ''' match. Example: if records 4 and 9 both hold code 3, RelayPlace(3) is 4.
    ''' </summary>
    Public ReadOnly Property RelayPlace(ByVal number As Integer) As Integer
        Get
            Dim i As Integer
            ' Loop on relay layout
            If Me.ControllerType = ControllerTypes.TEMPO Then
                For i = 1 To 32
                    If m_structP_Relay_Layout(i).Func = number Then
                        Return i
                    End If
                Next
            Else
                For i = 1 To 28
                    If m_structP_Relay_Layout(i).Func = number Then
                        Return i
                    End If
                Next
            End If

            Return 0

        End Get

    End Property
    Public ReadOnly Property InstalledRelaysFuncs() As List(Of Byte)
        Get
            ' Returns the live list held in the field, so callers see whatever the next CopyData
            ' puts in it.
            Return m_listIntInstalledRelaysFunc
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        If Me.ControllerType = ControllerTypes.TEMPO Then
            ' This must run before CopyData so that TEMPO data up to index 31 has room.
            ReDim m_structP_Relay_Layout(32)
        End If
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim i As Integer
        Dim bytPointer As Integer = 0

        ' Any exception ends the copy; records and list entries handled before it are kept.
        Try
            m_listIntInstalledRelaysFunc.Clear()
            ' Steps through the buffer one record at a time, with Len giving the record's byte
            ' length (two Byte fields, so 2); buffer positions are 1-based. Example: with a table
            ' size of 56 the loop visits 1, 3, …, 55 and fills records 0 to 27.
            For i = 1 To m_intTotalTableDataSize Step Len(m_structP_Relay_Layout(1))
                ElementConverter(conv_buf, m_structP_Relay_Layout(bytPointer).Func, data_direction, i)
                ElementConverter(conv_buf, m_structP_Relay_Layout(bytPointer).Mode, data_direction, i + 1)

                m_listIntInstalledRelaysFunc.Add(m_structP_Relay_Layout(bytPointer).Func)

                bytPointer += 1
            Next
        Catch e As Exception

        End Try

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim i, j As Integer
        ' The number of selectable functions depends on firmware: base 54, plus 4 from minor
        ' version 7, plus 1 unless the unit is FC with minor below 10. Example: FC at minor 8
        ' gives 58, so each combo gets labels for codes 0 to 58, 59 entries.
        Dim relays_num As Integer = 54

        m_objdatagridDisplay = dg_display

        If Me.ControllerVersionMinor >= 7 Then
            relays_num += 4
        End If
        If Me.ACType <> AC2000Type.FC Or Me.ControllerVersionMinor >= 10 Then
            relays_num += 1
        End If
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("Ac2_Inst_Relay_Caption0")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("Ac2_Inst_Relay_Caption1")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("Ac2_Inst_Relay_Caption2")

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        If Me.ControllerType = ControllerTypes.TEMPO Then
            For i = 0 To 32 - 1
                dg_display.Item(i, 0) = i + 1.ToString
                dg_display.CellPresentation(i, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(i, 2) = New DataGridViewCheckBoxCell

                Try
                    Dim combo_cell As New DataGridViewComboBoxCell
                    ' Drops the combo cell's first existing item before the function labels are
                    ' appended. A failure anywhere in this row's list building is ignored, and the
                    ' next row proceeds.
                    CType(dg_display.TheDataGrid.Rows(i).Cells(1), DataGridViewComboBoxCell).Items.RemoveAt(0)
                    For j = 0 To relays_num
                        dg_display.ComboCellListNoRunOver(i, 1) = GetRelayLanguageString(j)
                    Next
                Catch ex As Exception
                Finally
                End Try
            Next
        Else
            For i = 0 To 28 - 1
                dg_display.Item(i, 0) = i + 1.ToString
                dg_display.CellPresentation(i, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(i, 2) = New DataGridViewCheckBoxCell

                Try
                    Dim combo_cell As New DataGridViewComboBoxCell

                    CType(dg_display.TheDataGrid.Rows(i).Cells(1), DataGridViewComboBoxCell).Items.RemoveAt(0)
                    For j = 0 To relays_num
                        dg_display.ComboCellListNoRunOver(i, 1) = GetRelayLanguageString(j)
                    Next
                Catch ex As Exception
                Finally
                End Try
            Next
        End If
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 3
        If Me.ControllerType = ControllerTypes.TEMPO Then
            Me.m_intTableTotalRows = 32
        Else
            Me.m_intTableTotalRows = 28
        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim i As Integer

        For i = 0 To Me.m_intTableTotalRows - 1
            dg_table.Item(i, 0) = i + 1
            ' Row i's label comes from the list built by CopyData, so that list needs at least
            ' m_intTableTotalRows entries. Mode goes to the check-box column.
            dg_table.Item(i, 1) = GetRelayLanguageString(m_listIntInstalledRelaysFunc(i))
            dg_table.Item(i, 2) = m_structP_Relay_Layout(i).Mode
        Next
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer

        Dim helparray(2) As Byte

        m_structP_Relay_Layout(0).Func = 10
        For i = 0 To Me.m_intTableTotalRows - 1
            ' The function code is taken from the display grid's column 1. The mode comes from the
            ' table's check-box column and is stored as 1 when true and 0 otherwise.
            m_structP_Relay_Layout(i).Func = dg_display.Item(i, 1)
            m_structP_Relay_Layout(i).Mode = IIf(dg_table.Item(i, 2), 1, 0)
        Next
    End Sub

    ''' <summary>
    ''' Flattens the records as alternating Func and Mode strings: 28 records give 56 entries
    ''' (indexes 0 to 55), and TEMPO's 32 give 64.
    ''' </summary>
    Public Function ToArray() As String()
        Dim res(55) As String
        Dim n As Integer = 0, i As Integer

        If ControllerType = ControllerTypes.TEMPO Then
            ReDim res(63)
            For i = 0 To 31
                res(n) = m_structP_Relay_Layout(i).Func
                n += 1
                res(n) = m_structP_Relay_Layout(i).Mode
                n += 1
            Next
        Else
            For i = 0 To 27
                res(n) = m_structP_Relay_Layout(i).Func
                n += 1
                res(n) = m_structP_Relay_Layout(i).Mode
                n += 1
            Next
        End If
        Return res
    End Function

    Public Sub UpdateVariables(ByRef relay_array As List(Of Object))
        ' Appends the label of each installed function in record order; the caller's list is not
        ' cleared first.
        For Each relay As Byte In m_listIntInstalledRelaysFunc
            relay_array.Add(GetRelayLanguageString(relay))
        Next
    End Sub
End Class
