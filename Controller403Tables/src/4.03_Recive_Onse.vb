' Maps one controller table (command ID 144) between a shared conversion buffer and a late-bound
' unit, relay, analog-output and hardware-card record, and exposes the record through read-only
' properties. InitializeTable must run first: it sizes the buffer and picks the record type from
' Table_Version. CopyData then walks every field in one fixed sequence. It also refreshes
' base-class state used elsewhere: vent mode, scale mode, curve selector, feed-cycle flag,
' emergency card slots and, for version 13, level control.
Imports DalnoMex

Public Class ReciveOnse
    Inherits SolnoLio.cPlatinumTable
    ''' <summary>
    ''' Declared without a type, so it is late-bound; it is Nothing until InitializeTable assigns
    ''' one of the two record types.
    ''' </summary>
    Private m_structReceiveOnce


    Public Sub New()
        m_intTableCommandID = 144
    End Sub


    Public ReadOnly Property TempUnitSetup() As DalnoMex.TempUnits
        Get
            Return m_structReceiveOnce.Temp_Unit
        End Get
    End Property

    Public ReadOnly Property PressUnitSetup() As DalnoMex.PressureUnits
        Get
            Return m_structReceiveOnce.Pressure_Unit
        End Get
    End Property

    Public ReadOnly Property WeightUnitSetup() As DalnoMex.WeightUnits
        Get
            Return m_structReceiveOnce.Weight_Unit
        End Get
    End Property

    Public ReadOnly Property CapacityUnitSetup() As DalnoMex.CapcityUnits
        Get
            Return m_structReceiveOnce.Capacity_unit
        End Get
    End Property

    Public ReadOnly Property LengthUnitSetup() As DalnoMex.LengthUnits
        Get
            Return m_structReceiveOnce.Length_Unit
        End Get
    End Property

    Public ReadOnly Property GrowingZones() As Byte
        Get
            Return m_structReceiveOnce.Growing_Zone
        End Get

    End Property

    Public ReadOnly Property Tunnel() As Byte
        Get
            Return m_structReceiveOnce.C_Tunnel
        End Get

    End Property

    Public ReadOnly Property NaturalVent() As Byte
        Get
            Return m_structReceiveOnce.C_Natural
        End Get

    End Property

    Public ReadOnly Property MinimumVent() As Byte
        Get
            Return m_structReceiveOnce.MinimumVent
        End Get

    End Property

    ''' <summary>
    ''' Accepts indexes 1 through 80. Any other index, such as 0 or 81, shows a message box and
    ''' returns Relays.NONE instead of reading the array.
    ''' </summary>
    Default Public ReadOnly Property Relay(ByVal index As Integer) As Ralsator.modConsts.Relays
        Get
            If index > 0 And index < 81 Then
                Return (m_structReceiveOnce.Relay_Func(index))
            Else
                MessageBox.Show("No relay number " & index)
                Return Ralsator.modConsts.Relays.NONE
            End If
        End Get

    End Property

    ''' <summary>
    ''' The index is 1-based: AnalogOut(1) reads element 0 of ana_out_func.
    ''' </summary>
    Public ReadOnly Property AnalogOut(ByVal index As Integer) As Ralsator.modConsts.Analog_Outputs
        Get
            Return m_structReceiveOnce.ana_out_func(index - 1)
        End Get

    End Property

    Public ReadOnly Property EmptyHouseMode() As Byte
        Get
            Return m_structReceiveOnce.empte_house
        End Get

    End Property

    Public ReadOnly Property Zero_Pressure() As Single
        Get
            Return m_structReceiveOnce.zero_pressure
        End Get

    End Property
    ''' <summary>
    ''' Cards are numbered 1 to 16 and stored from element 0, so RelayCard(3) reads relay_cards(2).
    ''' Out-of-range numbers show a message box and return Nothing, which is 0 for a Byte.
    ''' </summary>
    Public ReadOnly Property RelayCard(ByVal index As Integer) As Byte
        Get
            If index > 0 And index < 17 Then
                Return m_structReceiveOnce.relay_cards(index - 1)
            Else
                MessageBox.Show("No relay card " & index)
                Return Nothing
            End If
        End Get

    End Property

    ''' <summary>
    ''' True as soon as any relay_cards element from 8 through 16 is nonzero; False when all of them
    ''' are zero.
    ''' </summary>
    Public ReadOnly Property RelayExtentionExist() As Boolean
        Get
            For index As Integer = 8 To 16
                If m_structReceiveOnce.relay_cards(index) <> 0 Then
                    Return True
                End If
            Next
            Return False
        End Get

    End Property


    Public ReadOnly Property RelayEmergencySlot6Exist() As Boolean
        Get
            ' The Byte is converted implicitly to Boolean, so any nonzero value counts as present.
            If m_structReceiveOnce.relay_cards(6) Then
                Return True
            Else
                Return False
            End If
        End Get

    End Property

    Public ReadOnly Property RelayEmergencySlot7Exist() As Boolean
        Get
            If m_structReceiveOnce.relay_cards(7) Then
                Return True
            Else
                Return False
            End If
        End Get

    End Property

    Public ReadOnly Property Reminder() As Single
        Get
            Return m_structReceiveOnce.reminder
        End Get

    End Property

    ''' <summary>
    ''' Version 9 reads the temp field; every other version reads thermostat_temp.
    ''' </summary>
    Public ReadOnly Property Temp() As Short

        Get
            If Table_Version = 9 Then
                Return m_structReceiveOnce.temp
            Else
                Return m_structReceiveOnce.thermostat_temp
            End If
        End Get

    End Property

    Public ReadOnly Property PCI() As Ralsator.modConsts.PCI
        Get
            Return m_structReceiveOnce.pci
        End Get

    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' ReDim takes an upper bound, so the buffer gets m_intTotalTableDataSize + 1 bytes. That
        ' leaves indexes 1 to the size free for CopyData, which starts at position 1. It runs
        ' after MyBase.InitializeTable so that the size is already set.
        ReDim conv_buf(m_intTotalTableDataSize)

        ' Version 13 gets a record type that also carries LevelControl; every other version gets
        ' the standard record.
        If Table_Version = 13 Then
            m_structReceiveOnce = New ReceiveOnceLevelControl
        Else
            m_structReceiveOnce = New NewReciveOnse_Struct
        End If

    End Sub

    ''' <summary>
    ''' All fields pass through one bufferPosition in a fixed sequence, so reordering or inserting a
    ''' call changes which buffer bytes each field uses.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer
        Dim bufferPosition As Integer = 1

        ElementConverterA(conv_buf, m_structReceiveOnce.Temp_Unit, data_direction, bufferPosition)
        ElementConverterA(conv_buf, m_structReceiveOnce.Weight_Unit, data_direction, bufferPosition)
        ElementConverterA(conv_buf, m_structReceiveOnce.Length_Unit, data_direction, bufferPosition)
        ElementConverterA(conv_buf, m_structReceiveOnce.Capacity_unit, data_direction, bufferPosition)
        ElementConverterA(conv_buf, m_structReceiveOnce.Pressure_Unit, data_direction, bufferPosition)
        ElementConverterA(conv_buf, m_structReceiveOnce.Vent_Mode, data_direction, bufferPosition)
        ElementConverterA(conv_buf, m_structReceiveOnce.Growing_Zone, data_direction, bufferPosition)
        ElementConverterA(conv_buf, m_structReceiveOnce.MinimumVent, data_direction, bufferPosition)
        ElementConverterA(conv_buf, m_structReceiveOnce.C_Natural, data_direction, bufferPosition)
        ElementConverterA(conv_buf, m_structReceiveOnce.C_Tunnel, data_direction, bufferPosition)


        ' Array lengths come from the record itself, so the number of bytes consumed here follows
        ' whichever record type InitializeTable created.
        For index = 0 To m_structReceiveOnce.Relay_Func.Length - 1
            ElementConverterA(conv_buf, m_structReceiveOnce.Relay_Func(index), data_direction, bufferPosition)
        Next


        For index = 0 To m_structReceiveOnce.ana_out_func.Length - 1
            ElementConverterA(conv_buf, m_structReceiveOnce.ana_out_func(index), data_direction, bufferPosition)
        Next

        ElementConverterA(conv_buf, m_structReceiveOnce.empte_house, data_direction, bufferPosition)

        ' From here on, every call passes to_struct whatever data_direction is, so these fields
        ' are only read from the buffer into the record.
        ElementConverterA(conv_buf, m_structReceiveOnce.FeedCycle, DalnoMex.DataDirection.to_struct, bufferPosition)
        ElementConverterA(conv_buf, m_structReceiveOnce.ScaleMode, DalnoMex.DataDirection.to_struct, bufferPosition)
        ElementConverterA(conv_buf, m_structReceiveOnce.CurveSelector, DalnoMex.DataDirection.to_struct, bufferPosition)

        ' The card layout is built in a local PCI, filled from the buffer, then stored whole in
        ' the record at the pci assignment. Its IBus emergency values are also reused below to
        ' build the slot list.
        Dim m_structPCI As New Ralsator.modConsts.PCI

        m_structPCI.init(3)

        ElementConverterA(conv_buf, m_structPCI.LBus.RAIC11(0), DalnoMex.DataDirection.to_struct, bufferPosition)
        ElementConverterA(conv_buf, m_structPCI.LBus.RAIC11(1), DalnoMex.DataDirection.to_struct, bufferPosition)
        ElementConverterA(conv_buf, m_structPCI.LBus.RAOC8, DalnoMex.DataDirection.to_struct, bufferPosition)
        ElementConverterA(conv_buf, m_structPCI.LBus.RDIC8, DalnoMex.DataDirection.to_struct, bufferPosition)
        ElementConverterA(conv_buf, m_structPCI.LBus.RLCC4, DalnoMex.DataDirection.to_struct, bufferPosition)
        ElementConverterA(conv_buf, m_structPCI.LBus.RALC2, DalnoMex.DataDirection.to_struct, bufferPosition)
        ElementConverterA(conv_buf, m_structPCI.LBus.RPS, DalnoMex.DataDirection.to_struct, bufferPosition)
        ElementConverterA(conv_buf, m_structPCI.LBus.BUS, DalnoMex.DataDirection.to_struct, bufferPosition)

        ' Exactly 16 relay-card entries are read, matching the 16 card numbers RelayCard accepts.
        For index = 0 To 15
            ElementConverterA(conv_buf, m_structPCI.IBus.Relays_Cards(index), DalnoMex.DataDirection.to_struct, bufferPosition)
        Next

        ElementConverterA(conv_buf, m_structPCI.IBus.Extension_Card, DalnoMex.DataDirection.to_struct, bufferPosition)
        ElementConverterA(conv_buf, m_structPCI.IBus.Emergency_1, DalnoMex.DataDirection.to_struct, bufferPosition)
        ElementConverterA(conv_buf, m_structPCI.IBus.Emergency_2, DalnoMex.DataDirection.to_struct, bufferPosition)

        m_structReceiveOnce.pci = m_structPCI

        ' LevelControl exists only in the version-13 record, and it sits between the card data and
        ' thermostat_temp in the buffer sequence.
        If Table_Version = 13 Then
            ElementConverterA(conv_buf, m_structReceiveOnce.LevelControl, DalnoMex.DataDirection.to_struct, bufferPosition)
        End If

        ElementConverterA(conv_buf, m_structReceiveOnce.thermostat_temp, DalnoMex.DataDirection.to_struct, bufferPosition)

        ElementConverterA(conv_buf, m_structReceiveOnce.zero_pressure, DalnoMex.DataDirection.to_struct, bufferPosition)

        ElementConverterA(conv_buf, m_structReceiveOnce.reminder, DalnoMex.DataDirection.to_struct, bufferPosition)

        ' The list is cleared first, so repeated CopyData calls do not pile up duplicates. Only
        ' positive slot numbers are added: Emergency_1 = 6 and Emergency_2 = 0 give a list holding
        ' just 6.
        m_intArrayEmergencyCardSlotLocation.Clear()
        If m_structPCI.IBus.Emergency_1 > 0 Then
            m_intArrayEmergencyCardSlotLocation.Add(m_structPCI.IBus.Emergency_1)
        End If
        If m_structPCI.IBus.Emergency_2 > 0 Then
            m_intArrayEmergencyCardSlotLocation.Add(m_structPCI.IBus.Emergency_2)
        End If
        m_enumVentMode = m_structReceiveOnce.Vent_Mode
        m_enumScaleMode = m_structReceiveOnce.scalemode
        m_enumCurveSelector = m_structReceiveOnce.CurveSelector
        ' Any nonzero FeedCycle byte means in-cycle: 0 gives False, while 1 or 255 give True.
        m_boolFeedCycleInCycle = IIf(m_structReceiveOnce.FeedCycle = 0, False, True)

        ' m_enumLevelControl is updated only for version 13; for other versions it keeps whatever
        ' value it already had.
        If Table_Version = 13 Then
            m_enumLevelControl = m_structReceiveOnce.LevelControl
        End If


    End Sub



End Class
