' Shows the on/off state of 28 relays in a read-only grid of 14 rows and two blocks of three
' columns (number, name, state icon), with relays 1–14 on the left and 15–28 on the right. Relay
' modes and installed functions come from the InstRelayLayout base. Live state bits come from a
' RelaysStatus object that InitializeTable picks out of the related objects. PrepareGridForDisplay
' must run first: it stores the display, builds and fills the grid, and
' ConvertDataFromStructureToDataTable later only swaps in fresh icons.
Imports DalnoMex
Imports RotemDate
Imports SolnoLio
Public Class RelaysTest
    Inherits InstRelayLayout

    ''' <summary>
    ''' Off is added first, so index 0 holds the off icon and index 1 the on icon. The 0 or 1 from
    ''' RelayLight therefore picks the image directly, and swapping the adds would invert every
    ''' icon.
    ''' </summary>
    Private image As New ImageList

    Private my_dgd As datagridDisplay
    Private my_dt As New datagridTable

    Private m_objRelaysStatus As RelaysStatus

    Public Sub New()
        Dim m_falgOn As Icon
        Dim m_falgOff As Icon

        m_falgOn = New Icon(SkinFolder & "\CommonIcons\Relay On.ico")
        m_falgOff = New Icon(SkinFolder & "\CommonIcons\Relay Off.ico")

        image.Images.Add(m_falgOff)
        image.Images.Add(m_falgOn)
        m_falgOff.Dispose()
        m_falgOn.Dispose()
    End Sub

    ''' <summary>
    ''' Indexes are 1-based, so relay 1 reads base element 0. Casting Me to InstRelayLayout uses the
    ''' base class's default indexer, so this does not recurse. Me(n) elsewhere in this class comes
    ''' through here.
    ''' </summary>
    Default Public ReadOnly Property SwitchCardType(ByVal index As Integer) As RelayCardType
        Get
            Return CType(DirectCast(Me, InstRelayLayout)(index - 1).Mode, RelayCardType)
        End Get
    End Property

    Public ReadOnly Property RelayMode(ByVal index As Integer) As Byte
        Get
            ' Gives 0 when the relay's Mode is 1, and 2 for any other Mode.
            Return CByte(IIf(DirectCast(Me, InstRelayLayout)(index - 1).Mode = 1, 0, 2))
        End Get
    End Property

    Public ReadOnly Property RelayName(ByVal index As Integer) As String
        Get
            ' Looks up the installed function at the zero-based position and turns it into display
            ' text through the language strings.
            RelayName = GetRelayLanguageString(m_listIntInstalledRelaysFunc(index - 1))
        End Get


    End Property

    Public ReadOnly Property RelayImage(ByVal index As Integer, _
        ByVal card_num As Integer) As Integer
        Get
            RelayImage = CInt(Me(index))
        End Get
    End Property

    Public ReadOnly Property RelayLight(ByVal index As Integer) As Byte
        Get
            Dim tempval As Long
            Dim bit_shift As Integer


            ' m_objRelaysStatus is only set in InitializeTable, so this must not run before it.
            ' Widening into a Long keeps bit 31 from acting as a sign bit during the shift.
            tempval = m_objRelaysStatus.Relays_Status

            ' When ControllerType is 8, relay n sits at bit 32 − n; otherwise it sits at bit 28 −
            ' n, so relay 28 is bit 0. Example: &H08000000 has bit 27 set, which is relay 1 in the
            ' general mapping but relay 5 when ControllerType is 8.
            If ControllerType = 8 Then
                bit_shift = 32 - index
                If ((tempval >> bit_shift) And &H1) Then
                    RelayLight = 1
                Else
                    RelayLight = 0
                End If
                Exit Property
            End If

            bit_shift = 28 - index

            If ((tempval >> bit_shift) And &H1) Then
                RelayLight = 1
            Else
                RelayLight = 0
            End If

        End Get
    End Property

    Public ReadOnly Property IsNormallyClosed(ByVal index As Integer) As Byte
        Get
            Return DirectCast(Me, InstRelayLayout)(index - 1).Mode
        End Get
    End Property

    Public ReadOnly Property ShowRelayLabels(ByVal relay_num As Integer, ByVal card_num As Integer) As Boolean
        Get
            ' Labels show only on cards whose type is 3. Any non-negative relay_num leaves a
            ' remainder of 0 to 4, so every such relay shows them; a negative relay_num gives a
            ' negative remainder and False.
            Select Case Me(card_num)
                Case 3
                    Select Case relay_num Mod 5
                        Case 0, 1, 2, 3, 4
                            Return True
                        Case Else
                            Return False
                    End Select
                Case Else
                    Return False
            End Select
        End Get
    End Property

    Public ReadOnly Property RelayUpperLabel(ByVal relay_num As Integer) As String
        Get
            ' Remainders 1 and 3 give Manual over Auto, 2 and 4 give Close over Open, and
            ' multiples of 5 stay blank. For example, relay 7 shows Close and relay 10 shows
            ' nothing. RelayLowerLabel must keep the same grouping.
            Select Case relay_num Mod 5
                Case 1, 3
                    Return "Manual"
                Case 2, 4
                    Return "Close"
                Case Else
                    Return ""
            End Select

        End Get
    End Property

    Public ReadOnly Property RelayLowerLabel(ByVal relay_num As Integer) As String
        Get

            Select Case relay_num Mod 5
                Case 1, 3
                    Return "Auto"
                Case 2, 4
                    Return "Open"
                Case Else
                    Return ""
            End Select

        End Get
    End Property

    Public ReadOnly Property CardLabelUpper(ByVal card_num As Integer) As String
        Get
            ' Modes 1 and 3 read On above Off, modes 2 and 4 read Off above On (see
            ' CardLabelMiddle), and other modes leave both blank.
            Select Case Me(card_num)
                Case 2, 4
                    Return "Off"
                Case 1, 3
                    Return "On"
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Public ReadOnly Property CardLabelMiddle(ByVal card_num As Integer) As String
        Get

            Select Case Me(card_num)
                Case 2, 4
                    Return "On"
                Case 1, 3
                    Return "Off"
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Public ReadOnly Property CardLabelLower(ByVal card_num As Integer) As String
        Get

            ' Any nonzero mode gets Auto, including modes the upper and middle labels leave blank.
            Select Case Me(card_num)
                Case 0
                    Return ""
                Case Else
                    Return "Auto"
            End Select
        End Get
    End Property
    Public ReadOnly Property GetRelayLayout() As InstRelayLayout
        Get
            Return Me
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Matches by runtime type name, so with several RelaysStatus objects the last one wins.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "RelaysStatus"
                    m_objRelaysStatus = _RelatedObjects(i)
            End Select

        Next
    End Sub

    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal offset As UInt16) As Boolean

        ' The caller's offset is not passed on; the base read always gets 0.
        Return MyBase.ReadData(Primary, 0)

    End Function

    Public Sub SetRelayLabels(ByVal relay_num As Integer, ByVal card_num As Integer, ByRef Lowerlbl As Label, ByRef Upperlbl As Label)


        ' Both labels share one visibility test, and their texts are set even when hidden.
        Upperlbl.Visible = ShowRelayLabels(relay_num, card_num)
        Lowerlbl.Visible = ShowRelayLabels(relay_num, card_num)
        Upperlbl.Text = RelayUpperLabel(relay_num)
        Lowerlbl.Text = RelayLowerLabel(relay_num)

    End Sub

    Public Sub SetCardLabels(ByVal card_num As Integer, ByRef Upperlbl As String, ByRef MiddleLabel As String, ByRef Lowerlbl As String)


        Upperlbl = CardLabelUpper(card_num)
        MiddleLabel = CardLabelMiddle(card_num)
        Lowerlbl = CardLabelLower(card_num)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Short
        Dim j As Short

        ' i is the running 1-based relay number for the fill loop below. my_dgd is captured only
        ' on the first call: CreateNewGrid and CopyDataToNewGrid use that stored display, while
        ' the rest of this method uses dg_display.
        i = 1

        'Creating datagrid with needed properties
        If my_dgd Is Nothing Then my_dgd = dg_display
        ' Unbinding comes first because a DataGridView rejects Rows.Add while it is data bound,
        ' and CreateNewGrid relies on Rows.Add.
        dg_display.TheDataGrid.DataSource = Nothing
        CreateNewGrid()
        CopyDataToNewGrid()

        dg_display.TheDataGrid.Refresh()


        'Set display properties
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("Ac2_RelaysTest_Col0")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("Ac2_RelaysTest_Col1")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("Ac2_RelaysTest_Col2")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("Ac2_RelaysTest_Col0")
        dg_display.TheDataGrid.Columns(4).HeaderText = Language("Ac2_RelaysTest_Col1")
        dg_display.TheDataGrid.Columns(5).HeaderText = Language("Ac2_RelaysTest_Col2")

        For j = 0 To 5
            dg_display.ColumnAlignment(j) = DataGridViewContentAlignment.MiddleCenter
        Next

        Dim img As DataGridViewImageCell
        ' Relay i = 1 + 14·j + k. For j = 1 and k = 2 that is relay 17, in row 2, columns 3 to 5.
        ' The icon column gets a new image cell rather than a value.
        For j = 0 To 1
            For k As Int16 = 0 To m_intTableTotalRows - 1
                img = New DataGridViewImageCell
                img.Value = image.Images.Item(RelayLight(i))
                dg_display.TheDataGrid.Item(0 + 3 * j, k).Value = i
                dg_display.TheDataGrid.Item(1 + 3 * j, k).Value = RelayName(i)
                dg_display.TheDataGrid.Rows.Item(k).Cells(2 + 3 * j) = CType(img, DataGridViewCell)
                i += 1
            Next
        Next


        dg_display.TheDataGrid.ReadOnly = True 'active read only / not_active

        Return True

    End Function

    Private Sub CreateNewGrid()
        Try
            'Creating datagrid
            For i As Integer = 0 To m_intTableTotalColumns - 1
                ' Column and row counts come from SetRowsAndColsNum, and any error is rethrown.
                my_dgd.TheDataGrid.Columns.Add(i, i)
            Next
            For j As Integer = 0 To m_intTableTotalRows - 1
                my_dgd.TheDataGrid.Rows.Add()
            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub CopyDataToNewGrid()


        Try
            Dim r As Integer
            Dim c As Integer

            ' Walks my_dt's dimensions over my_dgd's cells and skips image cells. Errors go to a
            ' message box instead of being raised.
            For c = 0 To my_dt.GetDataTable.Columns.Count - 1
                For r = 0 To my_dt.GetDataTable.Rows.Count - 1
                    If Not TypeOf (my_dgd.TheDataGrid.Rows(r).Cells(c)) Is DataGridViewImageCell Then my_dgd.Item(r, c) = my_dgd.Item(r, c)
                Next
            Next


        Catch ex As Exception
            MessageBox.Show(ex.Message, "VentilationLevels::CopyDataToNewGrid")
        End Try
    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalRows = 14
        m_intTableTotalColumns = 6

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)


        Dim i As Int16
        Dim j As Int16
        Dim k As Int16


        i = 1
        my_dt = dg_table

        ' Without the display stored by PrepareGridForDisplay there is nothing to refresh, and
        ' UpdateHelpArray is skipped too.
        If my_dgd Is Nothing Then Exit Sub

        Dim img As DataGridViewImageCell
        ' Uses the same relay numbering as PrepareGridForDisplay but replaces only the icon cells
        ' in columns 2 and 5, reading fresh bits through RelayLight.
        For j = 0 To 1
            For k = 0 To m_intTableTotalRows - 1
                img = New DataGridViewImageCell
                img.Value = image.Images.Item(RelayLight(i))
                my_dgd.TheDataGrid.Rows.Item(k).Cells(2 + 3 * j) = CType(img, DataGridViewCell)
                i += 1
            Next
        Next

        UpdateHelpArray(dg_table)
    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub
End Class
