

''' <summary>
''' Relay test of the 4.03 controllers (command 27): a record per relay (record 0 is not shown)
''' whose first byte is the relay's state. SetRelayState puts a state into that byte and sends the
''' table, so the controller switches the relay.
''' </summary>
Public Class RelaysTest
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' One relay's state in the relay test: its function and, for the low and the high half of the
    ''' relay's data byte, the state that half holds.
    ''' </summary>
    Public Class Relay_Info
        Public relay_function As Object
        Public set_type As String
        Public state As RelayStatus
    End Class

    Protected show_table As Boolean = True
    Protected _RelaysData() As Byte
    Protected _RelaysInfo As New List(Of Relay_Info)

    Public Sub New()
        m_intTableCommandID = 27
        ReDim _RelaysData(80)
        m_intRecordSize = 1
    End Sub

    ''' <summary>The state byte of each relay, relay 1 first.</summary>
    Public ReadOnly Property RelaysData As Byte()
        Get
            Dim byteArray(_RelaysData.Length - 2) As Byte
            Array.Copy(_RelaysData, 1, byteArray, 0, byteArray.Length)
            Return byteArray
        End Get
    End Property

    Public ReadOnly Property RelaysInfo As List(Of Relay_Info)
        Get
            Return _RelaysInfo
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Relays 1 to 80, then record 0.
        m_intTotalTableDataSize = _RelaysData.Length * m_intRecordSize
        ReDim conv_buf(m_intTotalTableDataSize)
    End Sub

    ''' <summary>Puts the state into the relay's byte and sends the table; False when sending fails.</summary>
    Public Function SetRelayState(ByVal relay_num As Integer, ByVal state As RelayStatus) As Boolean
        _RelaysData(relay_num) = state
        CopyData(DataDirection.DATA_TO_CONTROLLER)
        Return TransmitData(CByte(m_intControllerID), curr_secondery, 0)
    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        If Not show_table Then Exit Sub
        For i As Integer = 0 To _RelaysData.Length - 1
            index = 1 + i * m_intRecordSize
            ElementConverterA(conv_buf, _RelaysData(i), data_direction, index)
        Next
        _RelaysInfo.Clear()
        ConvertRawDataToInfoStruct()
    End Sub

    ''' <summary>Two entries per relay, the low half of its byte first.</summary>
    Protected Overridable Sub ConvertRawDataToInfoStruct()
        Dim objInfo As Relay_Info
        For index As Integer = 1 To _RelaysData.Length - 1
            For Each strSetType As String In {"Low", "High"}
                objInfo = New Relay_Info
                GetRelayInfo(_RelaysData(index), strSetType, objInfo)
                If _RelaysLayout IsNot Nothing AndAlso index < _RelaysLayout.Length Then objInfo.relay_function = _RelaysLayout(index)
                _RelaysInfo.Add(objInfo)
            Next
        Next
    End Sub

    Protected Sub GetRelayInfo(ByVal relay_data As Byte, ByVal set_type As String, ByRef info As Relay_Info)
        info.set_type = set_type
        If set_type = "Low" Then
            info.state = CType(relay_data And &HF, RelayStatus)
        Else
            info.state = CType(relay_data >> 4, RelayStatus)
        End If
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub
End Class
