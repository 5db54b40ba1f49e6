' Encodes or decodes one controller settings table, command 12, whose buffer layout depends on the
' table version. InitializeTable must run first: it picks the device-group count for the version
' and only then creates the raw record, whose group array is sized when it is created. The
' properties that read the record fail until it exists. CopyData walks the record fields through a
' shared buffer cursor in a fixed order, then ParseReceiveOnceData copies the record into the base
' class's typed fields. The list properties hand out copies.
Imports DalnoMex

Public Class ReceiveOnce
    Inherits cSmartTable

#Region "Private _:"
    ''' <summary>
    ''' Raw record in buffer order. Array bounds are upper indexes, giving 10 relay IDs, 4 analog
    ''' output functions and TOTAL_DEVICES_GROUPS group totals. That count is read when the record
    ''' is created: 11 under Ver_1, 12 under Ver_2.
    ''' </summary>
    Private Class structReceiveOnce
        Public RelaysDevicesID(9) As Integer
        Public TotalDevicesInGroup(TOTAL_DEVICES_GROUPS - 1) As Integer
        Public AnalogOutputFunction(3) As Short
        Public SmartType As Byte
        Public SmartCurve As Byte
        Public VentMode As Byte
        Public TemperatureSensor3Functionality As Byte
        Public AllowNatural As Byte
        Public EmptyHouse As Byte
        Public IsHumEnable As Byte
        Public Temp_Unit As Byte
        Public Var_Fan_By As Byte
    End Class
    Private m_structReceiveOnce As structReceiveOnce
    ''' <summary>
    ''' Holds one NONE entry per DevicesGroups enum value, so its length follows the enum rather
    ''' than TOTAL_DEVICES_GROUPS.
    ''' </summary>
    Private m_intDevicesGroupIOType As New List(Of Global.DeviceManager.enumIOType)
#End Region
    Public Sub New()
        m_intTableCommandID = 12
        For Each enumCurrValue As Byte In [Enum].GetValues(GetType(DevicesGroups))
            m_intDevicesGroupIOType.Add(Global.DeviceManager.enumIOType.NONE)
        Next enumCurrValue
        'Relay For Type
        m_listIntNOFRelayForType.Add(SmartType.COND_2_KIND, 4)
        ' Paired types share a relay count; for example, COND_3_KIND and LINE_5 both map to 6.
        ' SortedList.Add throws on a repeated key, so each type can be added only once.
        m_listIntNOFRelayForType.Add(SmartType.LINE_4, 4)
        m_listIntNOFRelayForType.Add(SmartType.COND_3_KIND, 6)
        m_listIntNOFRelayForType.Add(SmartType.LINE_5, 6)
        m_listIntNOFRelayForType.Add(SmartType.COND_4_KIND, 8)
        m_listIntNOFRelayForType.Add(SmartType.LINE_6, 8)
        m_listIntNOFRelayForType.Add(SmartType.COND_5_KIND, 10)
        m_listIntNOFRelayForType.Add(SmartType.LINE_7, 10)

    End Sub
    ''' <summary>
    ''' Under Ver_1, Temp_Unit is never read from the buffer, so this stays at the record's initial
    ''' 0.
    ''' </summary>
    Public ReadOnly Property TempUnitSetup As TempUnits
        Get
            Return CType(m_structReceiveOnce.Temp_Unit, TempUnits)
        End Get
    End Property
    Public ReadOnly Property TotalDevicesInGroup As List(Of Integer)
        Get
            Return New List(Of Integer)(m_structReceiveOnce.TotalDevicesInGroup)
        End Get
    End Property
    Public ReadOnly Property DevicesGroupIOType As List(Of Global.DeviceManager.enumIOType)
        Get
            Return New List(Of Global.DeviceManager.enumIOType)(m_intDevicesGroupIOType)
        End Get
    End Property
    Public ReadOnly Property RelaysDevicesID As List(Of Integer)
        Get
            Return New List(Of Integer)(m_structReceiveOnce.RelaysDevicesID)
        End Get
    End Property

    ''' <summary>
    ''' The version is read only after base initialization has run. TOTAL_DEVICES_GROUPS must be set
    ''' before the record is created, and any version other than Ver_1 or Ver_2 keeps the previous
    ''' value.
    ''' </summary>
    Public Overloads Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        'Set device group depend on version:
        Select Case m_enumTableVersion
            Case TableVersion.Ver_1
                TOTAL_DEVICES_GROUPS = 11
            Case TableVersion.Ver_2
                TOTAL_DEVICES_GROUPS = 12
        End Select

        m_structReceiveOnce = New structReceiveOnce
    End Sub

    ''' <summary>
    ''' Runs after every buffer copy. The working smart type folds the odd codes 3, 5, 7 and 9 down
    ''' to the even code below; for example, 7 becomes 6, while SmartTypeOriginal keeps 7.
    ''' </summary>
    Private Sub ParseReceiveOnceData()
        Dim enumX As Integer

        m_enumSmartType = m_structReceiveOnce.SmartType
        m_enumOriginalSmartType = m_structReceiveOnce.SmartType
        Select Case m_enumSmartType
            Case 3, 5, 7, 9
                m_enumSmartType -= 1
        End Select
        m_enumSmartCurve = CType(m_structReceiveOnce.SmartCurve, enumSmartCurve)
        m_enumVentMode = CType(m_structReceiveOnce.VentMode, enumSmartVentMode)
        m_enumTemperatureSensor3Function = m_structReceiveOnce.TemperatureSensor3Functionality
        m_enumAllowNatural = m_structReceiveOnce.AllowNatural
        m_enumEmptyHouse = m_structReceiveOnce.EmptyHouse
        m_enumIsHumEnable = m_structReceiveOnce.IsHumEnable

        ' Only Ver_2 records carry these fields; under Ver_1 the base fields keep their earlier
        ' values.
        If MyBase.Table_Version = TableVersion.Ver_2 Then
            temp_unit = m_structReceiveOnce.Temp_Unit
            m_enumTempUnit = m_structReceiveOnce.Temp_Unit
            m_enumVarFanBy = m_structReceiveOnce.Var_Fan_By
        End If

        ' The list is rebuilt from the four record entries on each parse, and IsTriac becomes True
        ' when any entry is TRIAC.
        m_listEnumAnalogOutputsFunctions.Clear()
        For intI = 0 To m_structReceiveOnce.AnalogOutputFunction.Length - 1
            enumX = m_structReceiveOnce.AnalogOutputFunction(intI)
            If (enumX = Analog_Outputs.TRIAC) Then IsTriac = True
            Me.m_listEnumAnalogOutputsFunctions.Add(enumX)
        Next intI


    End Sub

    ''' <summary>
    ''' Any version other than Ver_1 or Ver_2 copies nothing and skips parsing.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If MyBase.Table_Version = TableVersion.Ver_1 Then
            CopyDataVer1(data_direction)
        ElseIf MyBase.Table_Version = TableVersion.Ver_2 Then
            CopyDataVer2(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' Every ElementConverterA call gets the same cursor intI, and nothing here advances it, so the
    ''' call order is the buffer layout: relay IDs, group totals, analog output functions, then
    ''' seven Byte settings, starting after position 0. Reordering the calls or changing an array
    ''' length shifts every later field.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim intX As Integer
        Dim intI As Int32

        intI = 1
        For intX = 0 To m_structReceiveOnce.RelaysDevicesID.Length - 1
            Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.RelaysDevicesID(intX), data_direction, intI)
        Next intX

        For intX = 0 To m_structReceiveOnce.TotalDevicesInGroup.Length - 1
            Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.TotalDevicesInGroup(intX), data_direction, intI)
        Next intX

        For intX = 0 To m_structReceiveOnce.AnalogOutputFunction.Length - 1
            Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.AnalogOutputFunction(intX), data_direction, intI)
        Next intX

        Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.SmartType, data_direction, intI)
        Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.SmartCurve, data_direction, intI)
        Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.VentMode, data_direction, intI)
        Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.TemperatureSensor3Functionality, data_direction, intI)
        Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.AllowNatural, data_direction, intI)
        Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.EmptyHouse, data_direction, intI)
        Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.IsHumEnable, data_direction, intI)

        ParseReceiveOnceData()
    End Sub
    ''' <summary>
    ''' Uses the same order as Ver_1, plus Temp_Unit and Var_Fan_By at the end. The twelfth group
    ''' total also moves every later field one element further along than in Ver_1.
    ''' </summary>
    Private Sub CopyDataVer2(ByVal data_direction As DalnoMex.DataDirection)
        Dim intX As Integer
        Dim intI As Int32

        intI = 1
        For intX = 0 To m_structReceiveOnce.RelaysDevicesID.Length - 1
            Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.RelaysDevicesID(intX), data_direction, intI)
        Next intX

        For intX = 0 To m_structReceiveOnce.TotalDevicesInGroup.Length - 1
            Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.TotalDevicesInGroup(intX), data_direction, intI)
        Next intX

        For intX = 0 To m_structReceiveOnce.AnalogOutputFunction.Length - 1
            Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.AnalogOutputFunction(intX), data_direction, intI)
        Next intX

        Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.SmartType, data_direction, intI)
        Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.SmartCurve, data_direction, intI)
        Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.VentMode, data_direction, intI)
        Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.TemperatureSensor3Functionality, data_direction, intI)
        Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.AllowNatural, data_direction, intI)
        Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.EmptyHouse, data_direction, intI)
        Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.IsHumEnable, data_direction, intI)
        Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.Temp_Unit, data_direction, intI)
        Utilities.ElementConverterA(conv_buf, m_structReceiveOnce.Var_Fan_By, data_direction, intI)
        ParseReceiveOnceData()
    End Sub
End Class
