' Reads the controller's scale-test table (command 90) and shows it as a grid with one column per
' scale channel, and rows for the device, the raw A-to-D reading and, in later layouts, the
' weight. InitializeTable works out the expected byte size from the memory version and the scales
' cards, and for the listed PRO and Platinum controller types it counts channels card by card into
' TotalChannel. CopyDataForReceive then unpacks conv_buf into one structure per channel in
' m_listObjScalesTestData. SetRowsAndColsNum sizes the grid from the same channel count.
' PrepareGridForDisplay and ConvertDataFromStructureToDataTable read the list by column, so the
' list must be filled first and must hold at least one record per data column.
Option Explicit On
Imports DalnoMex
Public Class ScaleTest
    Inherits cPlatinumProTable
    ''' <summary>
    ''' One channel's record as it is unpacked, in the field order DeviceID, Weight, A_to_D_Read,
    ''' Channel, scaleStatus; the Table_Version 1 layout carries no Weight or scaleStatus.
    ''' </summary>
    Private Structure structScaleTest
        Public DeviceID As Integer
        Public Weight As Single
        Public A_to_D_Read As ushort
        Public Channel As byte
        Public scaleStatus As byte
    End Structure
    ''' <summary>
    ''' Scratch record reused for each channel while unpacking and displaying; because it is a
    ''' structure, Add stores a copy, so reusing it does not change entries already in the list.
    ''' </summary>
    Private m_structScaleTest As structScaleTest
    ''' <summary>
    ''' One entry per channel in the order received; column n of the grid shows entry n - 1.
    ''' </summary>
    Private m_listObjScalesTestData As List(Of structScaleTest) = New List(Of structScaleTest)
    Dim num As Short
    Dim SubType As Byte
    ''' <summary>
    ''' Channel count summed from card subtypes in InitializeTable for PRO controllers; it sets the
    ''' record count on receive and the column count.
    ''' </summary>
    Dim TotalChannel As Short
    ''' <summary>
    ''' Set only in the memory-version Case Else branch of InitializeTable; for memory versions 1 to
    ''' 22 it keeps its earlier value, which is False on a new object.
    ''' </summary>
    Dim PRO_Controllers As Boolean
    ''' <summary>
    ''' True only for non-PRO controller types with memory version 26 or above.
    ''' </summary>
    Dim ScaleXL As Boolean
    Public Sub New()
        m_intTableCommandID = 90
        _ShowColumnsHeader = True
        m_boolRefreshTable = True
        m_boolReadTableSizeFromController = True

        ' Full five-field record size; InitializeTable multiplies it by the channel count to get
        ' the expected table size.
        m_intRecordSize = sizeof(m_structScaleTest)  ' default for a single structure
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ScaleXL = False
        Select Case m_intMemoryVersion
            Case 1 To 14
                ' The older layout has no Weight or scaleStatus, so each channel takes the full
                ' record size minus those two fields, the same three fields that
                ' CopyDataForReceive reads for Table_Version 1.
                m_intTotalTableDataSize = m_objConfigurator.TotalCardChannels(DalnoMex.CARD_KIND.ccScales) * (m_intRecordSize - sizeof(m_structScaleTest.Weight) - sizeof(m_structScaleTest.scaleStatus))
            Case 15 To 22
                m_intTotalTableDataSize = m_objConfigurator.TotalCardChannels(DalnoMex.CARD_KIND.ccScales) * m_intRecordSize
            Case Else
                ' Memory versions above 22, and any below 1, decide by controller type whether
                ' channels are counted card by card.
                Select Case m_enumPlatinumType
                Case ControllerType.Platinum3B_TLC, ControllerType.Platinum4B_TLC, ControllerType.Platinum3B, ControllerType.Platinum4B, ControllerType.Platinum2B, ControllerType.Platinum1B, ControllerType.PRO_2B, ControllerType.PRO_3B
                            PRO_Controllers = True
                Case Else

                    If m_intMemoryVersion >= 26 Then
                        ScaleXL = True
                    Else
                        ScaleXL = False
                    End If
                    PRO_Controllers = False
              End Select


                ' On the PRO path the size comes from each card's subtype instead of
                ' TotalCardChannels. Example: cards of subtype 1 and 105 give TotalChannel 6 + 2 =
                ' 8 and a size of 8 records, while a card of any other subtype adds nothing.
                If PRO_Controllers Then
                    TotalChannel = 0
                    m_intTotalTableDataSize = 0
                    ' Cards are numbered from zero; with no scales cards the loop body never runs
                    ' and both totals stay 0.
                    For num = 0 To m_objConfigurator.TotalCards(DalnoMex.CARD_KIND.ccScales) - 1
                        SubType = m_objConfigurator.CardSubType(DalnoMex.CARD_KIND.ccScales, num)
                        If SubType = 1 Then
                            m_intTotalTableDataSize = m_intTotalTableDataSize + (m_intRecordSize * 6)
                            TotalChannel = TotalChannel + 6
                        ElseIf SubType = 104 Or SubType = 105 Then
                            m_intTotalTableDataSize = m_intTotalTableDataSize + (m_intRecordSize * 2)
                            TotalChannel = TotalChannel + 2
                        End If
                    Next
                Else
                    m_intTotalTableDataSize = m_objConfigurator.TotalCardChannels(DalnoMex.CARD_KIND.ccScales) * m_intRecordSize
                End If


        End Select
    End Sub

    ''' <summary>
    ''' Unpacks conv_buf into m_listObjScalesTestData with one record per channel. The same
    ''' StartIndex, starting at 1, is passed to every ElementConverterA call, so the field order
    ''' here must stay the order of the bytes the controller sends.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        Dim index As Integer

        Dim StartIndex As Integer = 1
        Try

            ' Cleared first so that each refresh replaces the records instead of appending to
            ' them.
            m_listObjScalesTestData.Clear()
            Select Case Table_Version
                Case 1

                    For index = 1 To m_objConfigurator.TotalCardChannels(DalnoMex.CARD_KIND.ccScales)
                        m_structScaleTest = New structScaleTest
                        ' Only three fields are read in this layout; Weight and scaleStatus keep
                        ' the zero defaults from New structScaleTest.
                        ElementConverterA(conv_buf, m_structScaleTest.DeviceID, DataDirection.Receive, StartIndex)
                        ElementConverterA(conv_buf, m_structScaleTest.A_to_D_Read, DataDirection.Receive, StartIndex)
                        ElementConverterA(conv_buf, m_structScaleTest.Channel, DataDirection.Receive, StartIndex)
                        m_listObjScalesTestData.Add(m_structScaleTest)
                    Next
                Case 2
                    For index = 1 To m_objConfigurator.TotalCardChannels(DalnoMex.CARD_KIND.ccScales)
                        m_structScaleTest = New structScaleTest
                        ElementConverterA(conv_buf, m_structScaleTest.DeviceID, DataDirection.Receive, StartIndex)
                        ElementConverterA(conv_buf, m_structScaleTest.Weight, DataDirection.Receive, StartIndex)
                        ElementConverterA(conv_buf, m_structScaleTest.A_to_D_Read, DataDirection.Receive, StartIndex)
                        ElementConverterA(conv_buf, m_structScaleTest.Channel, DataDirection.Receive, StartIndex)
                        ElementConverterA(conv_buf, m_structScaleTest.scaleStatus, DataDirection.Receive, StartIndex)
                        m_listObjScalesTestData.Add(m_structScaleTest)
                    Next
                Case Else
                    ' PRO controllers read TotalChannel records, the per-subtype count from
                    ' InitializeTable, instead of TotalCardChannels.
                    If PRO_Controllers Then

                        For index = 0 To TotalChannel - 1
                            m_structScaleTest = New structScaleTest
                            ElementConverterA(conv_buf, m_structScaleTest.DeviceID, DataDirection.Receive, StartIndex)
                            ElementConverterA(conv_buf, m_structScaleTest.Weight, DataDirection.Receive, StartIndex)
                            ElementConverterA(conv_buf, m_structScaleTest.A_to_D_Read, DataDirection.Receive, StartIndex)
                            ElementConverterA(conv_buf, m_structScaleTest.Channel, DataDirection.Receive, StartIndex)
                            ElementConverterA(conv_buf, m_structScaleTest.scaleStatus, DataDirection.Receive, StartIndex)
                            m_listObjScalesTestData.Add(m_structScaleTest)
                        Next

                    Else
                        For index = 1 To m_objConfigurator.TotalCardChannels(DalnoMex.CARD_KIND.ccScales)
                            m_structScaleTest = New structScaleTest
                            ElementConverterA(conv_buf, m_structScaleTest.DeviceID, DataDirection.Receive, StartIndex)
                            ElementConverterA(conv_buf, m_structScaleTest.Weight, DataDirection.Receive, StartIndex)
                            ElementConverterA(conv_buf, m_structScaleTest.A_to_D_Read, DataDirection.Receive, StartIndex)
                            ElementConverterA(conv_buf, m_structScaleTest.Channel, DataDirection.Receive, StartIndex)
                            ElementConverterA(conv_buf, m_structScaleTest.scaleStatus, DataDirection.Receive, StartIndex)
                            m_listObjScalesTestData.Add(m_structScaleTest)
                        Next

                    End If
            End Select
        Catch ex As Exception
            ' Rethrows the same exception, so the caller sees any unpacking error.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Sets header text and alignment. For PRO controllers the headers come from received records,
    ''' so CopyDataForReceive must have filled at least m_intTableTotalColumns - 1 entries before
    ''' this runs.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim index As Integer
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns(0).HeaderText = " "
        dg_display.TheDataGrid.ReadOnly = True
        If PRO_Controllers = False Then


            For index = 1 To m_intTableTotalColumns - 1
                ' Non-PRO headers show the column position, so column 3 reads -- 3 --.
                dg_display.TheDataGrid.Columns(index).HeaderText = "-- " & index & " --"
                dg_display.ColumnAlignment(index) = DataGridViewContentAlignment.MiddleCenter
            Next
        Else
            For index = 1 To m_intTableTotalColumns - 1
                ' The channel is shown one-based, so a record with Channel 0 gives the header -- 1
                ' --; + binds tighter than &, so the addition is done before the text is joined.
                dg_display.TheDataGrid.Columns(index).HeaderText = "-- " & m_listObjScalesTestData(index - 1).Channel + 1 & " --"
                dg_display.ColumnAlignment(index) = DataGridViewContentAlignment.MiddleCenter
            Next
        End If
        Return True
    End Function
    ''' <summary>
    ''' Column 0 holds the row labels, so the column count is channels + 1. The rows are type and
    ''' A2D, plus weight in versions after 1.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Select Case Table_Version
            Case 1
                m_intTableTotalRows = 2
                m_intTableTotalColumns = m_objConfigurator.TotalCardChannels(DalnoMex.CARD_KIND.ccScales) + 1
            Case 2
                m_intTableTotalRows = 3
                m_intTableTotalColumns = m_objConfigurator.TotalCardChannels(DalnoMex.CARD_KIND.ccScales) + 1
            Case Else
                If PRO_Controllers = False Then

                    m_intTableTotalRows = 3
                    m_intTableTotalColumns = m_objConfigurator.TotalCardChannels(DalnoMex.CARD_KIND.ccScales) + 1
                Else
                    m_intTableTotalRows = 3
                    ' Example: TotalChannel 8 gives 9 columns.
                    m_intTableTotalColumns = TotalChannel + 1
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Fills the grid from the received list: row 0 is the device label, row 1 the raw A-to-D
    ''' value, and row 2 the weight in versions after 1. Column index maps to list entry index - 1.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim index As Integer
        ' Any exception is caught and dropped, unlike in CopyDataForReceive, so a failure leaves
        ' the grid filled only up to the column where it occurred.
        Try
            dg_table(0, 0) = Language.Item("PP_Type")
            dg_table(1, 0) = Language.Item("PP_A2D")
            Select Case Table_Version
                Case 1
                    For index = 1 To m_intTableTotalColumns - 1
                        m_structScaleTest = m_listObjScalesTestData(index - 1)
                        ' Version 1 does not test for NONE_DEVICE_ID, so every column shows a
                        ' group name followed by a space and the device number.
                        dg_table(0, index) = m_objDevicesGroupsManager.GroupNameForDisplay(CUInt(m_structScaleTest.DeviceID)) & " " & m_objDevicesGroupsManager.DeviceNumber(m_structScaleTest.DeviceID)
                        dg_table(1, index) = m_structScaleTest.A_to_D_Read
                    Next
                Case 2
                    dg_table(2, 0) = Language.Item("PP_Weight")
                    For index = 1 To m_intTableTotalColumns - 1
                        m_structScaleTest = m_listObjScalesTestData(index - 1)
                        ' Channels with no device assigned show N/A in all three rows instead of
                        ' looking up a group name.
                        If m_structScaleTest.DeviceID = m_objDevicesGroupsManager.NONE_DEVICE_ID Then
                            dg_table(0, index) = "N/A"
                            dg_table(1, index) = "N/A"
                            dg_table(2, index) = "N/A"
                        Else
                            dg_table(0, index) = m_objDevicesGroupsManager.GroupNameForDisplay(CUInt(m_structScaleTest.DeviceID)) & " " & m_objDevicesGroupsManager.DeviceNumber(m_structScaleTest.DeviceID)
                            dg_table(1, index) = m_structScaleTest.A_to_D_Read
                            dg_table(2, index) = WeightToView(m_structScaleTest.Weight, False)
                        End If
                    Next
                Case Else
                    ' Both branches fill the grid the same way and differ only in how many columns
                    ' SetRowsAndColsNum set up for them.
                    If PRO_Controllers = False Then


                        dg_table(2, 0) = Language.Item("PP_Weight")
                        For index = 1 To m_intTableTotalColumns - 1
                            m_structScaleTest = m_listObjScalesTestData(index - 1)
                            If m_structScaleTest.DeviceID = m_objDevicesGroupsManager.NONE_DEVICE_ID Then
                                dg_table(0, index) = "N/A"
                                dg_table(1, index) = "N/A"
                                dg_table(2, index) = "N/A"
                            Else
                                dg_table(0, index) = m_objDevicesGroupsManager.GroupNameForDisplay(CUInt(m_structScaleTest.DeviceID)) & " " & m_objDevicesGroupsManager.DeviceNumber(m_structScaleTest.DeviceID)
                                dg_table(1, index) = m_structScaleTest.A_to_D_Read
                                dg_table(2, index) = WeightToView(m_structScaleTest.Weight, False)
                            End If
                        Next
                    Else
                        dg_table(2, 0) = Language.Item("PP_Weight")
                        For index = 1 To m_intTableTotalColumns - 1
                            m_structScaleTest = m_listObjScalesTestData(index - 1)
                            If m_structScaleTest.DeviceID = m_objDevicesGroupsManager.NONE_DEVICE_ID Then
                                dg_table(0, index) = "N/A"
                                dg_table(1, index) = "N/A"
                                dg_table(2, index) = "N/A"
                            Else
                                dg_table(0, index) = m_objDevicesGroupsManager.GroupNameForDisplay(CUInt(m_structScaleTest.DeviceID)) & " " & m_objDevicesGroupsManager.DeviceNumber(m_structScaleTest.DeviceID)
                                dg_table(1, index) = m_structScaleTest.A_to_D_Read
                                dg_table(2, index) = WeightToView(m_structScaleTest.Weight, False)
                            End If
                        Next

                    End If
            End Select
        Catch ex As Exception

        End Try
    End Sub
End Class
