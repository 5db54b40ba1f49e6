' Packs relay outputs for the controller, sending each connected relay channel as its device ID,
' zero-based channel number and a normally-closed flag. InitializeTable sets the relay label and
' the Open/Close suffix texts. SetRowsAndColsNum and PrepareGridForDisplay add a checkbox column
' for the normally-closed setting. ConvertDataFromStructureToDataTable fills that column from the
' configurator and tags device names with Open or Close. UpdateStruct reads the checkboxes back
' into records and CopyDataForTransmit serializes them. InitializeTable must run before
' ConvertDataFromStructureToDataTable, which looks up suffixes in the dictionary InitializeTable
' fills.
Imports DalnoMex

#Region "Internal Class"
Public Class RelayLayoutBase
    Inherits cPlatinumProDevicesTableBaseClass

#Region "Fields"

    ''' <summary>
    ''' One transmit record; IsNormalyClose is 1 when the channel's checkbox is set, else 0.
    ''' </summary>
    Private Structure RelayStructForTransmit
        Dim DeviceID As Integer
        Dim ChannelNumber As Short
        Dim IsNormalyClose As Byte
    End Structure
    Private m_structRelayDataForTransmit As RelayStructForTransmit
    Private m_listObjRelayDataForTransmit As New List(Of RelayStructForTransmit)
    ''' <summary>
    ''' Maps NONE/OPEN/CLOSE to the text appended to a device name; NONE maps to empty text, so
    ''' unmatched devices keep their name unchanged.
    ''' </summary>
    Private m_strListOpenClose As New Dictionary(Of Byte, String)

    Private Const NONE As Byte = 0
    Private Const OPEN As Byte = 1
    Private Const CLOSE As Byte = 2

#End Region

#Region "New"
    Public Sub New()
        Me.CardKind = DalnoMex.CARD_KIND.RELAY
        Me.IOType = DeviceIOType.Output
        Me.TypeOfIO = TypeOfIO.Relay
        m_intTableCommandID = 50
        m_intRecordSize = Len(m_structRelayDataForTransmit)

    End Sub
#End Region

#Region "Initialize"

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        MyBase.CHANNEL_STRING = CStr(Language.Item("PP_Relay"))
        If m_objProgramSetup.ExtensionFirstCardNumber > 0 Then
            ' First extension channel = channels per relay card times the extension card number,
            ' plus 1; for example, 8 channels per card and card 2 give 17. With no extension card
            ' the field keeps its earlier value.
            m_intExtansionFirstChannelNumber = (CShort(m_objConfigurator.NumberOfChannelsPerCard(DalnoMex.CARD_KIND.RELAY) * m_objProgramSetup.ExtensionFirstCardNumber) + 1)
        End If

        ' Cleared before adding because Dictionary.Add throws on a duplicate key if the table is
        ' initialized again.
        m_strListOpenClose.Clear()

        m_strListOpenClose.Add(NONE, "")
        ' The leading space separates the suffix from the device name it is appended to.
        m_strListOpenClose.Add(OPEN, CStr(" " & Language.Item("PP_Open")))
        m_strListOpenClose.Add(CLOSE, CStr(" " & Language.Item("PP_Close")))

    End Sub
#End Region

#Region "DATAGRID and Table Sructure"

    ''' <summary>
    ''' Index of the normally-closed column, the column SetRowsAndColsNum adds; UpdateStruct reads
    ''' the same index as a literal 3.
    ''' </summary>
    Const NC_COLUMM As Byte = 3

    Protected Overrides Sub CopyDataForTransmit()
        MyBase.CopyDataForTransmit()

        Dim intPreparedDataArrayIndex As Integer = 1
        ' Walks only the records UpdateStruct built, which are the connected channels, and still
        ' skips those with no device.
        For i = 0 To m_listObjRelayDataForTransmit.Count - 1
            m_structRelayDataForTransmit = m_listObjRelayDataForTransmit.Item(i)
            If m_structRelayDataForTransmit.DeviceID <> 0 And m_structRelayDataForTransmit.DeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then
                ElementConverterA(conv_buf, m_structRelayDataForTransmit.DeviceID, DataDirection.StructToArray, intPreparedDataArrayIndex)    'DeviceID
                ElementConverterA(conv_buf, m_structRelayDataForTransmit.ChannelNumber, DataDirection.StructToArray, intPreparedDataArrayIndex)    'ChannelNumber
                ElementConverterA(conv_buf, m_structRelayDataForTransmit.IsNormalyClose, DataDirection.StructToArray, intPreparedDataArrayIndex)    'IsNormalyClose

            End If

        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        MyBase.PrepareGridForDisplay(dg_display)
        ' The entire grid is made read-only, including the checkbox column.
        dg_display.TheDataGrid.ReadOnly = True

        dg_display.TheDataGrid.Columns.Item(NC_COLUMM).HeaderText = Language.Item("PP_NormalyClose")
        dg_display.ColumnAlignment(NC_COLUMM) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnPresentation(NC_COLUMM) = New System.Windows.Forms.DataGridViewCheckBoxCell()

        Return True
    End Function
    ''*** Relay ApplyData
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        FillCommonData(dg_table)

        Dim intIsNC As Byte
        Dim byGroupState As Byte = 0
        For Row As Short = 0 To m_intTableTotalRows - 1
            ' Reset for each row so a suffix from the previous row is not carried over.
            byGroupState = 0
            ' Header rows get neither the normally-closed value nor a suffix.
            If header_rows_list.Contains(Row) Then Continue For
            ' Configurator data is indexed by one-based channel, so grid row 0 reads channel 1.
            intIsNC = CByte(m_objConfigurator.DeviceSpecailDataValue(Row + 1, ControllerConfiguration.clsControllerConfiguratorManager.DeviceSpecailData.NormalyColse))
            dg_table.AddData(intIsNC, Row, NC_COLUMM)

            Dim intDeviceID As Integer = m_objHelper.SelectedDeviceIDByChannel(Row + 1)

            ' Rows with no selected device (ID 0 or less) keep their name cell unchanged.
            If intDeviceID > 0 Then

                ' Case-insensitive match on the group key; OPEN is tested first, so a key
                ' containing both words gets the Open suffix.
                If m_objDevicesGroupsManager.GroupKeyName(intDeviceID).ToUpper.Contains("OPEN") Then
                    byGroupState = 1
                ElseIf m_objDevicesGroupsManager.GroupKeyName(intDeviceID).ToUpper.Contains("CLOSE") Then
                    byGroupState = 2
                End If

                ' Appends the suffix to the name already in column 1; with state 0 the NONE entry
                ' adds nothing.
                dg_table.AddData(dg_table.Item(Row, 1) & m_strListOpenClose.Item(byGroupState), Row, 1)

            End If
        Next
        ' The help array and change tracker are updated once, after all rows are filled.
        UpdateHelpArray(dg_table)
        UpdateChangesMonitorTracker(dg_table)

    End Sub


    Public Overrides Sub SetRowsAndColsNum()
        MyBase.SetRowsAndColsNum()
        ' One extra column for the normally-closed checkbox.
        m_intTableTotalColumns += 1

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        m_listObjRelayDataForTransmit.Clear()
        ' Only connected channels are packed, and each is read from the grid row of its own
        ' channel number.
        For ch = 0 To m_objHelper.NumberOfConnectedChannels - 1
            m_structRelayDataForTransmit = Nothing
            ' ConnectedChannels holds one-based numbers, so connected channels 2 and 5 give
            ' records with ChannelNumber 1 and 4, read from grid rows 1 and 4.
            m_intChannelNumber = m_objHelper.ConnectedChannels(ch)
            m_structRelayDataForTransmit.ChannelNumber = m_intChannelNumber - 1
            m_structRelayDataForTransmit.DeviceID = m_objHelper.SelectedDeviceIDByChannel(m_intChannelNumber)

            m_structRelayDataForTransmit.IsNormalyClose = 0
            ' Any cell text other than "False" or "0" counts as checked, so "True" or "1" give 1.
            If dg_table.Item(m_intChannelNumber - 1, 3, -1) <> "False" And dg_table.Item(m_intChannelNumber - 1, 3, -1) <> "0" Then
                m_structRelayDataForTransmit.IsNormalyClose = 1
            End If

            m_listObjRelayDataForTransmit.Add(m_structRelayDataForTransmit)

        Next

    End Sub


#End Region

    Protected Overrides Property CardKind As CARD_KIND

    Protected Overrides Property IOType As DeviceIOType

    Protected Overrides Property ListDeviceDataForCard As List(Of Object)

    Protected Overrides Property TableStructData As Object

    Protected Overrides Property TypeOfIO As TypeOfIO
End Class

#End Region

''' <summary>
''' Uses the relay table behavior unchanged; RelayLayoutLayers below does the same.
''' </summary>
Public Class RelayLayoutBroiler
    Inherits RelayLayoutBase
End Class

Public Class RelayLayoutLayers
    Inherits RelayLayoutBase

#Region "DATAGRID and Table Sructure"

#End Region

End Class
