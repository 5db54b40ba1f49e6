' Exposes a controller table's setup data as typed read-only properties: measurement units,
' ventilation choices, relay and analog output functions, relay cards, zero pressure, reminder and
' temperature. InitializeTable must run first, because it sizes the conversion buffer and picks
' the Ver9 or Ver10 structure. That structure sits in a late-bound Object field, so both layouts
' share the same property code. CopyData then walks the buffer field by field, ends with a
' version-specific tail, and pushes the unit and vent settings into the inherited preference
' variables.
Imports System.Windows.Forms
Imports DalnoMex.GridConsts
Imports DalnoMex
Imports DalnoMex.TableConsts
Imports ZalviNo
Imports Ralsator.modConsts
Imports System.Runtime.CompilerServices

Public Class ReciveOnse
    Inherits cPlatinumTable

    '------------------------- Constructors -------------------------------
    Public Sub New()
        Me.m_intTableCommandID = 144
        ' The emergency card slot list starts empty and is refilled only by CopyDataVer9.
        Me.m_intArrayEmergencyCardSlotLocation.Clear()
    End Sub
    '--------------------------------------- Fields ----------------------------
    Private m_structReceiveOnce As Object
    '--------------------------------- Propreties -------------------------------
    Public Shadows ReadOnly Property TempUnitSetup() As TempUnits

        Get
            Return m_structReceiveOnce.Temp_Unit
        End Get
    End Property
    Public Shadows ReadOnly Property PressUnitSetup() As PressureUnits

        Get
            Return m_structReceiveOnce.Pressure_Unit
        End Get
    End Property
    Public Shadows ReadOnly Property WeightUnitSetup() As WeightUnits

        Get
            Return m_structReceiveOnce.Weight_Unit
        End Get
    End Property
    Public Shadows ReadOnly Property CapacityUnitSetup() As CapcityUnits

        Get
            Return m_structReceiveOnce.Capacity_unit
        End Get
    End Property
    Public Shadows ReadOnly Property LengthUnitSetup() As LengthUnits

        Get
            Return m_structReceiveOnce.Length_Unit
        End Get
    End Property
    Public Shadows ReadOnly Property GrowingZones() As Byte

        Get
            Return m_structReceiveOnce.Growing_Zone
        End Get
    End Property
    Public Shadows ReadOnly Property Tunnel() As Byte

        Get
            Return m_structReceiveOnce.C_Tunnel
        End Get
    End Property
    Public Shadows ReadOnly Property NaturalVent() As Byte

        Get
            Return m_structReceiveOnce.C_Natural
        End Get
    End Property
    Default Public Shadows ReadOnly Property Relay(ByVal index As Integer) As Relays

        Get
            ' Accepts only 1 through 80; anything else shows a message box and returns Relays.NONE
            ' instead of throwing, e.g. index 81 shows "No relay number 81".
            If (index > 0) And (index < 81) Then
                Return m_structReceiveOnce.Relay_Func(index)
            Else
                MessageBox.Show("No relay number " & index)
                Return Relays.NONE
            End If

        End Get
    End Property 'Relay
    Public Shadows ReadOnly Property AnalogOut(ByVal index As Integer) As Analog_Outputs

        Get
            ' One-based with no range check: AnalogOut(1) reads element 0.
            Return m_structReceiveOnce.ana_out_func(index - 1)
        End Get
    End Property 'AnalogOut
    Public Shadows ReadOnly Property EmptyHouseMode() As Byte

        Get
            Return m_structReceiveOnce.empte_house
        End Get
    End Property
    Public Shadows ReadOnly Property Zero_Pressure() As Single

        Get
            Return m_structReceiveOnce.zero_pressure
        End Get
    End Property
    Public Shadows ReadOnly Property RelayCard(ByVal index As Integer) As Byte

        Get
            ' Cards 1 to 16 map to elements 0 to 15; an out-of-range index shows a message and
            ' returns Nothing, which for a Byte is 0.
            If (index > 0) And (index < 17) Then
                Return m_structReceiveOnce.relay_cards(index - 1)
            Else
                MessageBox.Show("No relay card " & index)
                Return Nothing
            End If

        End Get
    End Property 'RelayCard
    Public Shadows ReadOnly Property RelayExtentionExist() As Boolean

        Get
            ' Returns True as soon as any element from 8 through 16 is non-zero; elements below 8
            ' are never examined here.
            For i = 8 To 16 Step 1 ' in byte 7 exist the info of relays 53-60
                If m_structReceiveOnce.relay_cards(i) <> 0 Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property
    Public Shadows ReadOnly Property Reminder() As Single

        Get
            Return m_structReceiveOnce.reminder
        End Get
    End Property
    Public Shadows ReadOnly Property Temp() As Int16

        Get
            ' Ver9 keeps the value in temp; every other version reads thermostat_temp, which
            ' CopyDataVer10 fills.
            If (Me.table_version = Table_Versions.Ver9) Then
                Return m_structReceiveOnce.temp
            Else
                Return m_structReceiveOnce.thermostat_temp
            End If
        End Get
    End Property
    Public Shadows ReadOnly Property PCI() As PCI

        Get
            Return m_structReceiveOnce.pci
        End Get
    End Property
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, _
                                         Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The base initialization runs first, since the next steps read m_intTotalTableDataSize
        ' and table_version, which this class never sets itself.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' ReDim takes an upper bound, so the buffer holds m_intTotalTableDataSize + 1 bytes; this
        ' fits CopyData starting its position at 1.
        ReDim conv_buf(m_intTotalTableDataSize)
        ' A version other than Ver9 or Ver10 leaves the structure field as it was, possibly
        ' Nothing.
        Select Case (Me.table_version)
            Case Table_Versions.Ver9
                m_structReceiveOnce = New ReciveOnse_Struct
            Case Table_Versions.Ver10
                m_structReceiveOnce = New ReciveOnse_Struct_Ver10(TableVersion.Ver10)
        End Select
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Every conversion below receives this one position variable, so the order of the calls is
        ' the buffer layout: inserting or moving a line shifts every later field.
        Dim index As Integer = 1
        Dim i As Integer
        ElementConverterA(conv_buf, m_structReceiveOnce.Temp_Unit, data_direction, index)
        ElementConverterA(conv_buf, m_structReceiveOnce.Weight_Unit, data_direction, index)
        ElementConverterA(conv_buf, m_structReceiveOnce.Length_Unit, data_direction, index)
        ElementConverterA(conv_buf, m_structReceiveOnce.Capacity_unit, data_direction, index)
        ElementConverterA(conv_buf, m_structReceiveOnce.Pressure_Unit, data_direction, index)
        ElementConverterA(conv_buf, m_structReceiveOnce.Vent_Mode, data_direction, index)
        ElementConverterA(conv_buf, m_structReceiveOnce.Growing_Zone, data_direction, index)
        ElementConverterA(conv_buf, m_structReceiveOnce.C_Natural, data_direction, index)
        ElementConverterA(conv_buf, m_structReceiveOnce.C_Tunnel, data_direction, index)
        For i = 0 To (m_structReceiveOnce.Relay_Func.Length - 1)
            ElementConverterA(conv_buf, m_structReceiveOnce.Relay_Func(i), data_direction, index)
        Next
        For i = 0 To (m_structReceiveOnce.ana_out_func.Length - 1)
            ElementConverterA(conv_buf, m_structReceiveOnce.ana_out_func(i), data_direction, index)
        Next
        ElementConverterA(conv_buf, m_structReceiveOnce.empte_house, data_direction, index)
        ' The tail is chosen by version; index is passed ByVal, so the position reached inside the
        ' tail is not returned here.
        If Me.table_version = Table_Versions.Ver9 Then
            CopyDataVer9(index)
        Else
            CopyDataVer10(index)
        End If

        ' Runs after the tail in either direction, so the inherited unit and vent variables always
        ' reflect the structure's current values.
        Me.UpdateControllerPreferencesVariables()
    End Sub
    Private Sub CopyDataVer9(ByVal index As Integer)
        Dim i As Integer
        ' The tail always converts buffer to memory, whatever data_direction the caller asked for.
        ' Dummy takes up the slot between empte_house and zero_pressure.
        ElementConverterA(conv_buf, m_structReceiveOnce.Dummy, DataDirection.Conv_Buf_To_Mem, index)
        ElementConverterA(conv_buf, m_structReceiveOnce.zero_pressure, DataDirection.Conv_Buf_To_Mem, index)
        For i = 0 To (m_structReceiveOnce.relay_cards.Length - 1)
            ElementConverterA(conv_buf, m_structReceiveOnce.relay_cards(i), DataDirection.Conv_Buf_To_Mem, index)
        Next
        ElementConverterA(conv_buf, m_structReceiveOnce.Pressure, DataDirection.Conv_Buf_To_Mem, index)
        ElementConverterA(conv_buf, m_structReceiveOnce.reminder, DataDirection.Conv_Buf_To_Mem, index)
        ElementConverterA(conv_buf, m_structReceiveOnce.temp, DataDirection.Conv_Buf_To_Mem, index)
        ' Cleared before refilling so repeated copies never duplicate slot numbers. For example,
        ' relay_cards(6) = 3 and relay_cards(7) = 0 leave the list holding only 7, the one-based
        ' number of element 6.
        Me.m_intArrayEmergencyCardSlotLocation.Clear()
        If (m_structReceiveOnce.relay_cards(6)) Then 'sets the card number of cards with active EC vents
            Me.m_intArrayEmergencyCardSlotLocation.Add(7)
        End If
        If (m_structReceiveOnce.relay_cards(7)) Then
            Me.m_intArrayEmergencyCardSlotLocation.Add(8)
        End If
    End Sub
    Private Sub CopyDataVer10(ByVal index As Integer)
        ' A fresh PCI is built and initialised for Ver10, filled in full, and only then stored, so
        ' the PCI property returns the latest complete set.
        Dim pci_struct As New PCI
        Dim i As Integer

        pci_struct.init(TableVersion.Ver10)
        ElementConverterA(conv_buf, pci_struct.LBus.RAIC11(0), DataDirection.Conv_Buf_To_Mem, index)
        ElementConverterA(conv_buf, pci_struct.LBus.RAIC11(1), DataDirection.Conv_Buf_To_Mem, index)
        ElementConverterA(conv_buf, pci_struct.LBus.RAOC8, DataDirection.Conv_Buf_To_Mem, index)
        ElementConverterA(conv_buf, pci_struct.LBus.RDIC8, DataDirection.Conv_Buf_To_Mem, index)
        ElementConverterA(conv_buf, pci_struct.LBus.RLCC4, DataDirection.Conv_Buf_To_Mem, index)
        ElementConverterA(conv_buf, pci_struct.LBus.RALC2, DataDirection.Conv_Buf_To_Mem, index)
        ElementConverterA(conv_buf, pci_struct.LBus.RPS, DataDirection.Conv_Buf_To_Mem, index)
        ElementConverterA(conv_buf, pci_struct.LBus.BUS, DataDirection.Conv_Buf_To_Mem, index)
        ' The card count is fixed at 16 here rather than taken from the array length.
        For i = 0 To 15
            ElementConverterA(conv_buf, pci_struct.IBus.Relays_Cards(i), DataDirection.Conv_Buf_To_Mem, index)
        Next
        ElementConverterA(conv_buf, pci_struct.IBus.Extension_Card, DataDirection.Conv_Buf_To_Mem, index)
        m_structReceiveOnce.pci = pci_struct

        ' After the PCI block the order is thermostat_temp, zero_pressure, reminder, which differs
        ' from the Ver9 tail.
        ElementConverterA(conv_buf, m_structReceiveOnce.thermostat_temp, DataDirection.Conv_Buf_To_Mem, index)
        ElementConverterA(conv_buf, m_structReceiveOnce.zero_pressure, DataDirection.Conv_Buf_To_Mem, index)
        ElementConverterA(conv_buf, m_structReceiveOnce.reminder, DataDirection.Conv_Buf_To_Mem, index)
        ' The same assignment is repeated in UpdateControllerPreferencesVariables, which CopyData
        ' calls afterwards.
        m_enumVentMode = CType(m_structReceiveOnce.Vent_Mode, VentMode)
    End Sub
    Private Sub UpdateControllerPreferencesVariables()
        ' Raw bytes are cast into the base-class enum fields; CType does not check that a byte
        ' matches a defined enum member, so unknown codes are kept as plain numbers.
        m_enumVentMode = CType(m_structReceiveOnce.Vent_Mode, VentMode)
        m_enumNaturalVentilation = CType(m_structReceiveOnce.C_Natural, YES_NO)
        _PressureUnit = CType(m_structReceiveOnce.Pressure_Unit, PressureUnits)
        capacity_unit = CType(m_structReceiveOnce.Capacity_unit, CapcityUnits)
        length_unit = CType(m_structReceiveOnce.Length_Unit, LengthUnits)
        weight_unit = CType(m_structReceiveOnce.Weight_Unit, WeightUnits)
        temp_unit = CType(m_structReceiveOnce.Temp_Unit, TempUnits)
    End Sub

    '------------------------------ Overriding Methods -----------------------------
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

    End Function
    ''' <summary>
    ''' The grid-related overrides below have empty bodies, so calling them has no effect on the
    ''' structure or the grid.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, _
                                      ByRef dg_display As datagridDisplay, _
                                      Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, _
                                         ByVal col_num As Integer, _
                                         ByRef dg_table As datagridTable)

    End Sub

End Class
