' Defines table classes that keep controller settings in memory and convert pressure and
' feed-weight values between raw controller numbers and display text. The two platinum classes
' keep their state in protected fields behind get/set properties. Their list properties copy
' incoming elements into lists the table owns, while array properties keep the caller's array.
' Pressure_Convert, PressureToView and PressureToTransmit pick their factor and text format from
' the base class's _PressureUnit. AirWeightConvertor chains the base CapacityToTransmit or
' CapacityToView with the base weight_unit. cCommandSize is the only class here whose CopyData
' moves data, passing its requested size through ElementConverterA and conv_buf.
Option Explicit On
Imports System.IO.Stream
Imports DalnoMex.Utilities
Imports DalnoMex
Imports System.Runtime.InteropServices
#Region "Names"
''' <summary>
''' Table state for the layers variant: plain fields with matching properties, plus pressure and
''' weight conversion helpers. Its grid and transfer overrides are left with empty bodies, so they
''' neither fill a grid nor copy any field to or from a buffer.
''' </summary>
Public Class cPlatinumLayersTable
    Inherits cTable
    Protected m_objDtForDownGrid As DataTable
    Protected m_enumVentMode As VentMode
    Protected m_intSetTemperature As Short
    Protected m_enumPressureCardFailed As YES_NO

    Protected m_snlZeroPressure As Single
    Protected m_snlTargetPressure As Single
    ''' <summary>
    ''' Starts as an empty list, and the TemperatureSensors setter never assigns Nothing here, so
    ''' readers get a list even before any value is set.
    ''' </summary>
    Protected m_intArrayTemperatureSensors As New List(Of Short)
    Protected m_snlArrayFeedInventory() As Single       'the value is in weight units
    Protected m_enumArrayRelayStatus() As RelayStatus
    Protected m_arrayAnalogOutputs() As Object
    ''' <summary>
    ''' Starts empty like the temperature sensor list, so EmergencyCardSlotLocation is not Nothing
    ''' until a subclass replaces the field.
    ''' </summary>
    Protected m_intArrayEmergencyCardSlotLocation As New List(Of Integer)
    Protected m_boolPlatinumVersion301AndUp As Boolean 'platinum
    Protected m_boolArmControllerType As Boolean
    Protected _HumiditySensorsStatus() As EXIST_STATUS
    Protected _NofAnalogInputCards As Integer   'platinum
    ''' <summary>
    ''' Has no initializer, so RelaysCardInfo returns Nothing until a non-empty list is set.
    ''' </summary>
    Protected _RelaysCardInfo As List(Of Object)    'platinum
    Protected m_boolFeedCycleInCycle As Boolean           '0-disable  1-enable
    Protected m_enumCurveSelector As Integer
    Protected m_enumCurveSelectorBre As Integer

    Protected m_enumFeedByQuantity As Byte

    Protected m_enumMinimumVentilation As YES_NO
    Protected m_enumNaturalVentilation As YES_NO
    Protected m_enumTunnelVentilation As YES_NO
    Protected m_enumLevelControl As Integer
    Protected m_intGrowingZone As Byte
    Protected m_intNumberOfSilos As Byte
    Protected m_boolSiloSelected As Boolean
    ''' <summary>
    ''' Has no initializer, so ListRelaySwitchCardType returns Nothing until a non-empty list is
    ''' set.
    ''' </summary>
    Protected m_enumListRelaySwitchCardType As List(Of SWITCHED_CARD_TYPE)

    Protected m_boolRePaint As Boolean
    ''' <summary>
    ''' Factors and the display formats on the next line are paired by position and indexed by the
    ''' integer value of _PressureUnit. Each array has six entries, so only unit values 0 to 5 index
    ''' them; a larger value throws IndexOutOfRangeException in PressureToView and
    ''' PressureToTransmit.
    ''' </summary>
    Protected m_arraySngPressureFactor As Single() = {0.00999F, 0.0040147F, 1.0F, 0.010197F, 0.10197F, 0.0F}
    Protected m_arrayStrPressureDisplayFormat As String() = {"{0:0.000}", "{0:0.000}", "{0:0}", "{0:0.000}", "{0:0.00}", "{0:0}"}
    ''' <summary>
    ''' Holds the unformatted number from the last PressureToView or PressureToTransmit call; both
    ''' methods overwrite it, so it reflects whichever ran last.
    ''' </summary>
    Protected m_objConvertedValue As Object

    Public Property RePaint() As Boolean
        Get
            Return m_boolRePaint
        End Get
        Set(ByVal Value As Boolean)
            m_boolRePaint = Value
        End Set
    End Property
    Public Property ListRelaySwitchCardType() As List(Of SWITCHED_CARD_TYPE)
        Get
            Return m_enumListRelaySwitchCardType
        End Get
        Set(ByVal Value As List(Of SWITCHED_CARD_TYPE))
            ' The setter copies the elements into the list this table holds instead of keeping the
            ' caller's reference, so later changes to the caller's list do not reach the table.
            ' Nothing or an empty list is ignored and leaves the old contents, so this setter
            ' cannot clear the list. The getter returns the held list itself, so changes made
            ' through it do change the table.
            If Value IsNot Nothing AndAlso Value.Count <> 0 Then
                ' Created on first use because the field starts as Nothing.
                If m_enumListRelaySwitchCardType Is Nothing Then m_enumListRelaySwitchCardType = New List(Of SWITCHED_CARD_TYPE) 'platinum
                m_enumListRelaySwitchCardType.Clear()
                For intIndex As Integer = 0 To Value.Count - 1
                    m_enumListRelaySwitchCardType.Add(Value.Item(intIndex))
                Next intIndex
            End If
        End Set
    End Property
    Public Property SiloSelected() As Boolean
        Get
            Return m_boolSiloSelected
        End Get
        Set(ByVal Value As Boolean)
            m_boolSiloSelected = Value
        End Set
    End Property
    Public Property NumberOfSilos() As Byte
        Get
            Return m_intNumberOfSilos
        End Get
        Set(ByVal Value As Byte)
            m_intNumberOfSilos = Value
        End Set
    End Property
    Public Property GrowingZone() As Byte
        Get
            Return m_intGrowingZone
        End Get
        Set(ByVal Value As Byte)
            m_intGrowingZone = Value
        End Set
    End Property


    Public Property LevelControl() As Integer
        Get
            Return m_enumLevelControl
        End Get
        Set(ByVal Value As Integer)
            m_enumLevelControl = Value
        End Set
    End Property

    Public Property MinimumVentilation() As YES_NO
        Get
            Return m_enumMinimumVentilation
        End Get
        Set(ByVal Value As YES_NO)
            m_enumMinimumVentilation = Value
        End Set
    End Property
    Public Property NaturalVentilation() As YES_NO
        Get
            Return m_enumNaturalVentilation
        End Get
        Set(ByVal Value As YES_NO)
            m_enumNaturalVentilation = Value
        End Set
    End Property
    Public Property TunnelVentilation() As YES_NO
        Get
            Return m_enumTunnelVentilation
        End Get
        Set(ByVal Value As YES_NO)
            m_enumTunnelVentilation = Value
        End Set
    End Property
    Public Property FeedCycleInCycle As Boolean
        Get
            Return m_boolFeedCycleInCycle
        End Get
        Set(ByVal Value As Boolean)
            m_boolFeedCycleInCycle = Value
        End Set
    End Property
    Public Property CurveSelector As Integer
        Get
            Return m_enumCurveSelector
        End Get
        Set(ByVal Value As Integer)
            m_enumCurveSelector = Value
        End Set
    End Property

    Public Property CurveSelectorBre As Integer
        Get
            Return m_enumCurveSelectorBre
        End Get
        Set(ByVal Value As Integer)
            m_enumCurveSelectorBre = Value
        End Set
    End Property
    Public Property FeedByQuantity() As Byte
        Get
            Return m_enumFeedByQuantity
        End Get
        Set(ByVal Value As Byte)
            m_enumFeedByQuantity = Value
        End Set
    End Property
    Public Property ArmControllerType As Boolean
        Get
            Return m_boolArmControllerType
        End Get
        Set(ByVal Value As Boolean)
            m_boolArmControllerType = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposed as Byte while the field is the VentMode enum, so every get and set converts
    ''' implicitly between the two. Any byte value is kept, whether or not the enum names it.
    ''' </summary>
    Public Property VentMode() As Byte
        Get
            Return m_enumVentMode
        End Get
        Set(ByVal Value As Byte)
            m_enumVentMode = Value
        End Set
    End Property
    Public Property SetTemperature() As Short
        Get
            Return m_intSetTemperature
        End Get
        Set(ByVal Value As Short)
            m_intSetTemperature = Value
        End Set
    End Property
    Public Property PressureCardFailed() As YES_NO
        Get
            Return m_enumPressureCardFailed
        End Get
        Set(ByVal Value As YES_NO)
            m_enumPressureCardFailed = Value
        End Set
    End Property
    Public Property ZeroPressure() As Single
        Get
            Return m_snlZeroPressure
        End Get
        Set(ByVal Value As Single)
            m_snlZeroPressure = Value
        End Set
    End Property

    Public Overridable Property TargetPressure() As Single
        Get
            Return m_snlTargetPressure
        End Get
        Set(ByVal Value As Single)
            m_snlTargetPressure = Value
        End Set
    End Property

    Public Property TemperatureSensors() As List(Of Short)
        Get
            Return m_intArrayTemperatureSensors
        End Get
        Set(ByVal Value As List(Of Short))
            ' Same copy-in rule as ListRelaySwitchCardType: elements are copied, and Nothing or an
            ' empty list keeps the current sensors.
            If Value IsNot Nothing AndAlso Value.Count <> 0 Then
                If m_intArrayTemperatureSensors Is Nothing Then m_intArrayTemperatureSensors = New List(Of Short)
                m_intArrayTemperatureSensors.Clear()
                For intIndex As Integer = 0 To Value.Count - 1
                    m_intArrayTemperatureSensors.Add(Value.Item(intIndex))
                Next intIndex
            End If
        End Set

    End Property
    Public Overridable Property FeedInventory() As Single()
        Get
            Return m_snlArrayFeedInventory
        End Get
        Set(ByVal Value As Single())
            ' Nothing is ignored, so a set cannot clear the inventory. Any other array is stored
            ' by reference, so the caller and the table share the same array.
            If Value Is Nothing Then Exit Property
            m_snlArrayFeedInventory = Value
        End Set
    End Property
    Public Property RelayStatus() As RelayStatus()
        Get
            Return m_enumArrayRelayStatus
        End Get
        Set(ByVal Value As RelayStatus())
            ' Unlike FeedInventory, this setter stores any array reference, Nothing included.
            m_enumArrayRelayStatus = Value
        End Set
    End Property
    Public Property AnalogOutputs() As Object()
        Get
            Return m_arrayAnalogOutputs
        End Get
        Set(ByVal Value As Object())
            m_arrayAnalogOutputs = Value
        End Set
    End Property
    Public Overridable Property EmergencyCardSlotLocation() As List(Of Integer)
        Get
            Return m_intArrayEmergencyCardSlotLocation
        End Get
        Set(ByVal Value As List(Of Integer))
            ' Copies elements just as TemperatureSensors does, and ignores Nothing or an empty
            ' list.
            If Value IsNot Nothing AndAlso Value.Count <> 0 Then
                If m_intArrayEmergencyCardSlotLocation Is Nothing Then m_intArrayEmergencyCardSlotLocation = New List(Of Integer)
                m_intArrayEmergencyCardSlotLocation.Clear()
                For intIndex As Integer = 0 To Value.Count - 1
                    m_intArrayEmergencyCardSlotLocation.Add(Value.Item(intIndex))
                Next intIndex
            End If
        End Set
    End Property
    ''' <summary>
    ''' Typed Object so callers can pass non-Boolean values. The getter hands back the stored
    ''' Boolean boxed as Object.
    ''' </summary>
    Public Property PlatinumVersion301AndUp As Object
        Get
            Return m_boolPlatinumVersion301AndUp
        End Get
        Set(ByVal Value As Object)
            ' CBool makes any nonzero number True, reads strings such as "True" or "0", and throws
            ' InvalidCastException for a value it cannot convert.
            m_boolPlatinumVersion301AndUp = CBool(Value)
        End Set
    End Property
    Public Property HumiditySensorsStatus() As EXIST_STATUS()
        Get
            Return _HumiditySensorsStatus
        End Get
        Set(ByVal Value As EXIST_STATUS())
            _HumiditySensorsStatus = Value
        End Set
    End Property
    Public Property NofAnalogInputCards() As Integer
        Get
            Return _NofAnalogInputCards
        End Get
        Set(ByVal Value As Integer)
            _NofAnalogInputCards = Value
        End Set
    End Property
    Public Property RelaysCardInfo() As List(Of Object)
        Get
            Return _RelaysCardInfo
        End Get
        Set(ByVal Value As List(Of Object))
            ' Same element-copy rule as the other list setters; Nothing or an empty list keeps the
            ' existing card info.
            If Value IsNot Nothing AndAlso Value.Count <> 0 Then
                If _RelaysCardInfo Is Nothing Then _RelaysCardInfo = New List(Of Object)
                _RelaysCardInfo.Clear()
                For intIndex As Integer = 0 To Value.Count - 1
                    _RelaysCardInfo.Add(Value.Item(intIndex))
                Next intIndex
            End If
        End Set
    End Property
    ''' <summary>
    ''' Converts a feed weight between controller and display values, first through
    ''' CapacityToTransmit or CapacityToView and then by weight unit. The result is rounded by
    ''' writing it with FractionFormat and parsing it back. For example, 10 toward transmit in
    ''' POUND gives 22.046, stored as 22.05. A weight_unit other than KILOGRAM or POUND, or any
    ''' other direction, returns 0.
    ''' </summary>
    Protected Function AirWeightConvertor(ByVal value As Single, ByVal dataDirection As DataDirection, Optional ByVal FractionFormat As String = "{0:0.00}") As Single
        Dim Converted_value As Single
        Dim conv_value As Single

        Select Case dataDirection
            Case DataDirection.ViewToTransmit
                conv_value = CapacityToTransmit(value)
                Select Case weight_unit
                    Case WeightUnits.KILOGRAM
                        Converted_value = CType(String.Format(FractionFormat, (conv_value)), Single)
                    Case WeightUnits.POUND
                        ' Toward transmit the value is multiplied by 2.2046; toward view it is
                        ' divided by the same number, so the two directions stay inverse.
                        Converted_value = CType(String.Format(FractionFormat, (conv_value * 2.2046)), Single)
                    Case Else
                End Select

            Case DataDirection.TransmitToView
                conv_value = CapacityToView(value)
                Select Case weight_unit
                    Case WeightUnits.KILOGRAM
                        Converted_value = CType(String.Format(FractionFormat, (conv_value)), Single)
                    Case WeightUnits.POUND
                        Converted_value = CType(String.Format(FractionFormat, (conv_value / 2.2046)), Single)
                    Case Else
                End Select

        End Select
        Return Converted_value
    End Function
    ''' <summary>
    ''' The convert argument picks the direction. With 1, a raw reading is clamped and scaled to the
    ''' display unit. With 2, the value is only formatted. Any other value scales a display value
    ''' back to raw. The result is always returned as a String in the unit's format.
    ''' </summary>
    Public Overrides Function Pressure_Convert(ByVal Pressure As Single, ByVal Zero_Press As Single, ByVal convert As Single) As Object
        Dim Converted_value As Object
        Dim manometr_conv_factor As Single
        Dim manometr_display_format As String = "{0:0}"
        Dim mult_factor As Integer
        ' Both directions scale by mult_factor, so a round trip restores the raw value. 890 is
        ' used unless ArmControllerType is set, which gives 679.
        mult_factor = 890
        If m_boolArmControllerType Then
            mult_factor = 679
        End If
        ' Each factor equals one inch of water column in that unit (1 for INWC, 25.4 for MMWC). A
        ' unit not listed here leaves the factor at 0 and the format at "{0:0}".
        Select Case _PressureUnit
            Case PressureUnits.MILIBAR
                manometr_conv_factor = 2.49
                manometr_display_format = "{0:0.000}"

            Case PressureUnits.INWC
                manometr_conv_factor = 1
                manometr_display_format = "{0:0.000}"

            Case PressureUnits.PASCAL
                manometr_conv_factor = 249.08
                manometr_display_format = "{0:0}"

            Case PressureUnits.CMWC
                manometr_conv_factor = 2.54
                manometr_display_format = "{0:0.000}"

            Case PressureUnits.MMWC
                manometr_conv_factor = 25.4
                manometr_display_format = "{0:0.00}"

        End Select

        ' Raw to display: the reading is clamped to between 0 and 1023 minus Zero_Press. With
        ' mult_factor 890 and INWC, a reading of 445 gives 445 * 0.41 / 890 = 0.205, shown as
        ' "0.205"; in PASCAL the same reading gives 0.205 * 249.08 = 51.06, shown as "51".
        If convert = 1 Then
            If Pressure < 0 Then
                Pressure = 0
            Else
                ' A negative reading goes to 0 through the branch above, and this upper cap is
                ' checked only for readings of 0 or more.
                If Pressure > (1023 - Zero_Press) Then
                    Pressure = 1023 - Zero_Press
                End If
            End If
            Converted_value = Pressure * 0.41 / mult_factor * manometr_conv_factor
        ElseIf convert = 2 Then
            ' Pass-through: no clamping or scaling, only the unit's format applied below.
            Converted_value = Pressure
        Else
            ' Display to raw: the value is clamped so Pressure / factor is at most 0.41, which
            ' caps the raw result at mult_factor (890 or 679). With 890 and INWC, 0.205 gives
            ' 0.205 / 1 * 890 / 0.41 = 445.
            If Pressure < 0 Then
                Pressure = 0
            Else
                If (Pressure / manometr_conv_factor) > 0.41 Then
                    Pressure = 0.41 * manometr_conv_factor
                End If
            End If
            Converted_value = (Pressure / manometr_conv_factor * mult_factor / 0.41)
        End If
        ' Formatting uses the current culture, so the decimal separator in the returned text
        ' follows the machine's settings.
        Converted_value = String.Format(manometr_display_format, Converted_value)


        Return Converted_value
    End Function

    ''' <summary>
    ''' Multiplies by the factor at the unit's position and formats with the paired format. At index
    ''' 2 (factor 1.0, "{0:0}") a value of 250 gives "250"; at index 4 (0.10197, "{0:0.00}") a value
    ''' of 100 gives "10.20".
    ''' </summary>
    Public Overridable Function PressureToView(ByVal Pressure As Single) As Object
        m_objConvertedValue = Pressure * m_arraySngPressureFactor(_PressureUnit)
        Return String.Format(m_arrayStrPressureDisplayFormat(_PressureUnit), m_objConvertedValue)
    End Function

    ''' <summary>
    ''' Inverse of PressureToView: divides by the same factor and formats with the same display
    ''' format. At index 2, 250 gives "250"; at index 4, 10.197 gives 100, shown as "100.00".
    ''' </summary>
    Public Overridable Function PressureToTransmit(ByVal Pressure As Single) As Object
        m_objConvertedValue = Pressure / m_arraySngPressureFactor(_PressureUnit)
        Return String.Format(m_arrayStrPressureDisplayFormat(_PressureUnit), m_objConvertedValue)
    End Function
    ''' <summary>
    ''' Adds nothing to the base initialization; the pressure arrays and list fields are already set
    ''' by their initializers.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
    ''' <summary>
    ''' Empty, so no field is copied to or from the conversion buffer for this table in either
    ''' direction.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
    End Sub
    ''' <summary>
    ''' Nothing converted to Boolean is False, so this reports False without touching the grid.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return Nothing
    End Function
    Public Overrides Sub SetRowsAndColsNum()
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    ''' <summary>
    ''' No row or column is checked here, so this method rejects no edit.
    ''' </summary>
    Public Overrides Sub ValueValidation(row_num As Integer,
                                         col_num As Integer,
                                         ByRef dg_table As datagridTable)
    End Sub
End Class
''' <summary>
''' Same fields, properties and conversions as cPlatinumLayersTable, except that it has no
''' FeedByQuantity. Its grid and transfer overrides also have empty bodies.
''' </summary>
Public Class cPlatinumPigsTable
    Inherits cTable
    Protected m_objDtForDownGrid As DataTable
    Protected m_enumVentMode As VentMode
    Protected m_intSetTemperature As Short
    Protected m_enumPressureCardFailed As YES_NO

    Protected m_snlZeroPressure As Single
    Protected m_snlTargetPressure As Single
    ''' <summary>
    ''' Starts as an empty list, and the TemperatureSensors setter never assigns Nothing here.
    ''' </summary>
    Protected m_intArrayTemperatureSensors As New List(Of Short)
    Protected m_snlArrayFeedInventory() As Single       'the value is in weight units
    Protected m_enumArrayRelayStatus() As RelayStatus
    Protected m_arrayAnalogOutputs() As Object
    Protected m_intArrayEmergencyCardSlotLocation As New List(Of Integer)
    Protected m_boolPlatinumVersion301AndUp As Boolean  ' platinum
    Protected m_boolArmControllerType As Boolean
    Protected _HumiditySensorsStatus() As EXIST_STATUS
    Protected _NofAnalogInputCards As Integer   ' platinum
    Protected _RelaysCardInfo As List(Of Object)    'platinum
    Protected m_boolFeedCycleInCycle As Boolean           '0-disable  1-enable
    Protected m_enumCurveSelector As Integer
    Protected m_enumCurveSelectorBre As Integer

    Protected m_enumMinimumVentilation As YES_NO
    Protected m_enumNaturalVentilation As YES_NO
    Protected m_enumTunnelVentilation As YES_NO
    Protected m_enumLevelControl As Integer
    Protected m_intGrowingZone As Byte
    Protected m_intNumberOfSilos As Byte
    Protected m_boolSiloSelected As Boolean
    ''' <summary>
    ''' Has no initializer, so ListRelaySwitchCardType returns Nothing until a non-empty list is
    ''' set.
    ''' </summary>
    Protected m_enumListRelaySwitchCardType As List(Of SWITCHED_CARD_TYPE) 'platinum

    Protected m_boolRePaint As Boolean
    ''' <summary>
    ''' Paired by position with the format array on the next line and indexed by _PressureUnit; only
    ''' values 0 to 5 fall inside the six entries.
    ''' </summary>
    Protected m_arraySngPressureFactor As Single() = {0.00999F, 0.0040147F, 1.0F, 0.010197F, 0.10197F, 0.0F}
    Protected m_arrayStrPressureDisplayFormat As String() = {"{0:0.000}", "{0:0.000}", "{0:0}", "{0:0.000}", "{0:0.00}", "{0:0}"}
    ''' <summary>
    ''' Last unformatted result of PressureToView or PressureToTransmit, overwritten by each call.
    ''' </summary>
    Protected m_objConvertedValue As Object
    Public Property RePaint() As Boolean
        Get
            Return m_boolRePaint
        End Get
        Set(ByVal Value As Boolean)
            m_boolRePaint = Value
        End Set
    End Property
    Public Property ListRelaySwitchCardType() As List(Of SWITCHED_CARD_TYPE)
        Get
            Return m_enumListRelaySwitchCardType
        End Get
        Set(ByVal Value As List(Of SWITCHED_CARD_TYPE))
            ' Copies the elements rather than keeping the caller's list; Nothing or an empty list
            ' is ignored, so the setter cannot clear the held list.
            If Value IsNot Nothing AndAlso Value.Count <> 0 Then
                If m_enumListRelaySwitchCardType Is Nothing Then m_enumListRelaySwitchCardType = New List(Of SWITCHED_CARD_TYPE) 'platinum
                m_enumListRelaySwitchCardType.Clear()
                For intIndex As Integer = 0 To Value.Count - 1
                    m_enumListRelaySwitchCardType.Add(Value.Item(intIndex))
                Next intIndex
            End If
        End Set
    End Property
    Public Property SiloSelected() As Boolean
        Get
            Return m_boolSiloSelected
        End Get
        Set(ByVal Value As Boolean)
            m_boolSiloSelected = Value
        End Set
    End Property
    Public Property NumberOfSilos() As Byte
        Get
            Return m_intNumberOfSilos
        End Get
        Set(ByVal Value As Byte)
            m_intNumberOfSilos = Value
        End Set
    End Property
    Public Property GrowingZone() As Byte
        Get
            Return m_intGrowingZone
        End Get
        Set(ByVal Value As Byte)
            m_intGrowingZone = Value
        End Set
    End Property
    Public Property LevelControl() As Integer
        Get
            Return m_enumLevelControl
        End Get
        Set(ByVal Value As Integer)
            m_enumLevelControl = Value
        End Set
    End Property

    Public Property MinimumVentilation() As YES_NO
        Get
            Return m_enumMinimumVentilation
        End Get
        Set(ByVal Value As YES_NO)
            m_enumMinimumVentilation = Value
        End Set
    End Property
    Public Property NaturalVentilation() As YES_NO
        Get
            Return m_enumNaturalVentilation
        End Get
        Set(ByVal Value As YES_NO)
            m_enumNaturalVentilation = Value
        End Set
    End Property
    Public Property TunnelVentilation() As YES_NO
        Get
            Return m_enumTunnelVentilation
        End Get
        Set(ByVal Value As YES_NO)
            m_enumTunnelVentilation = Value
        End Set
    End Property
    Public Property FeedCycleInCycle As Boolean
        Get
            Return m_boolFeedCycleInCycle
        End Get
        Set(ByVal Value As Boolean)
            m_boolFeedCycleInCycle = Value
        End Set
    End Property
    Public Property CurveSelector As Integer
        Get
            Return m_enumCurveSelector
        End Get
        Set(ByVal Value As Integer)
            m_enumCurveSelector = Value
        End Set
    End Property

    Public Property CurveSelectorBre As Integer
        Get
            Return m_enumCurveSelectorBre
        End Get
        Set(ByVal Value As Integer)
            m_enumCurveSelectorBre = Value
        End Set
    End Property
    Public Property ArmControllerType As Boolean
        Get
            Return m_boolArmControllerType
        End Get
        Set(ByVal Value As Boolean)
            m_boolArmControllerType = Value
        End Set
    End Property
    ''' <summary>
    ''' Converts implicitly between Byte and the VentMode enum field on each access, keeping any
    ''' byte value given.
    ''' </summary>
    Public Property VentMode() As Byte
        Get
            Return m_enumVentMode
        End Get
        Set(ByVal Value As Byte)
            m_enumVentMode = Value
        End Set
    End Property
    Public Property SetTemperature() As Short
        Get
            Return m_intSetTemperature
        End Get
        Set(ByVal Value As Short)
            m_intSetTemperature = Value
        End Set
    End Property
    Public Property PressureCardFailed() As YES_NO
        Get
            Return m_enumPressureCardFailed
        End Get
        Set(ByVal Value As YES_NO)
            m_enumPressureCardFailed = Value
        End Set
    End Property
    Public Property ZeroPressure() As Single
        Get
            Return m_snlZeroPressure
        End Get
        Set(ByVal Value As Single)
            m_snlZeroPressure = Value
        End Set
    End Property

    Public Overridable Property TargetPressure() As Single
        Get
            Return m_snlTargetPressure
        End Get
        Set(ByVal Value As Single)
            m_snlTargetPressure = Value
        End Set
    End Property

    Public Property TemperatureSensors() As List(Of Short)
        Get
            Return m_intArrayTemperatureSensors
        End Get
        Set(ByVal Value As List(Of Short))
            ' Same copy-in rule: elements are copied, and Nothing or an empty list keeps the
            ' current sensors.
            If Value IsNot Nothing AndAlso Value.Count <> 0 Then
                If m_intArrayTemperatureSensors Is Nothing Then m_intArrayTemperatureSensors = New List(Of Short)
                m_intArrayTemperatureSensors.Clear()
                For intIndex As Integer = 0 To Value.Count - 1
                    m_intArrayTemperatureSensors.Add(Value.Item(intIndex))
                Next intIndex
            End If
        End Set
    End Property
    Public Overridable Property FeedInventory() As Single()
        Get
            Return m_snlArrayFeedInventory
        End Get
        Set(ByVal Value As Single())
            ' Nothing is ignored; any other array is stored by reference and shared with the
            ' caller.
            If Value Is Nothing Then Exit Property
            m_snlArrayFeedInventory = Value
        End Set
    End Property
    Public Property RelayStatus() As RelayStatus()
        Get
            Return m_enumArrayRelayStatus
        End Get
        Set(ByVal Value As RelayStatus())
            m_enumArrayRelayStatus = Value
        End Set
    End Property
    Public Property AnalogOutputs() As Object()
        Get
            Return m_arrayAnalogOutputs
        End Get
        Set(ByVal Value As Object())
            m_arrayAnalogOutputs = Value
        End Set
    End Property
    Public Overridable Property EmergencyCardSlotLocation() As List(Of Integer)
        Get
            Return m_intArrayEmergencyCardSlotLocation
        End Get
        Set(ByVal Value As List(Of Integer))
            ' Elements are copied; Nothing or an empty list leaves the current slot locations.
            If Value IsNot Nothing AndAlso Value.Count <> 0 Then
                If m_intArrayEmergencyCardSlotLocation Is Nothing Then m_intArrayEmergencyCardSlotLocation = New List(Of Integer)
                m_intArrayEmergencyCardSlotLocation.Clear()
                For intIndex As Integer = 0 To Value.Count - 1
                    m_intArrayEmergencyCardSlotLocation.Add(Value.Item(intIndex))
                Next intIndex
            End If
        End Set
    End Property
    Public Property PlatinumVersion301AndUp() As Object
        Get
            Return m_boolPlatinumVersion301AndUp
        End Get
        Set(ByVal Value As Object)
            ' CBool maps nonzero numbers to True, reads convertible strings, and throws
            ' InvalidCastException otherwise.
            m_boolPlatinumVersion301AndUp = CBool(Value)
        End Set
    End Property
    Public Property HumiditySensorsStatus() As EXIST_STATUS()
        Get
            Return _HumiditySensorsStatus
        End Get
        Set(ByVal Value As EXIST_STATUS())
            _HumiditySensorsStatus = Value
        End Set
    End Property
    Public Property NofAnalogInputCards() As Integer
        Get
            Return _NofAnalogInputCards
        End Get
        Set(ByVal Value As Integer)
            _NofAnalogInputCards = Value
        End Set
    End Property
    Public Property RelaysCardInfo() As List(Of Object)
        Get
            Return _RelaysCardInfo
        End Get
        Set(ByVal Value As List(Of Object))
            ' Same element-copy rule; Nothing or an empty list keeps the existing card info.
            If Value IsNot Nothing AndAlso Value.Count <> 0 Then
                If _RelaysCardInfo Is Nothing Then _RelaysCardInfo = New List(Of Object)
                _RelaysCardInfo.Clear()
                For intIndex As Integer = 0 To Value.Count - 1
                    _RelaysCardInfo.Add(Value.Item(intIndex))
                Next intIndex
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same conversion as the layers table's AirWeightConvertor. In POUND toward view, a capacity
    ''' result of 22.05 gives 22.05 / 2.2046 = 10.0018, written as "10.00" and parsed back as 10. A
    ''' weight unit other than KILOGRAM or POUND, or another direction, leaves the result at 0.
    ''' </summary>
    Protected Function AirWeightConvertor(ByVal value As Single, ByVal dataDirection As DataDirection, Optional ByVal FractionFormat As String = "{0:0.00}") As Single
        Dim Converted_value As Single
        Dim conv_value As Single

        Select Case dataDirection
            Case DataDirection.ViewToTransmit
                conv_value = CapacityToTransmit(value)
                Select Case weight_unit
                    Case WeightUnits.KILOGRAM
                        ' Rounding happens by formatting with FractionFormat and parsing the text
                        ' back to Single in the current culture.
                        Converted_value = CType(String.Format(FractionFormat, (conv_value)), Single)
                    Case WeightUnits.POUND
                        Converted_value = CType(String.Format(FractionFormat, (conv_value * 2.2046)), Single)
                    Case Else
                End Select

            Case DataDirection.TransmitToView
                conv_value = CapacityToView(value)
                Select Case weight_unit
                    Case WeightUnits.KILOGRAM
                        Converted_value = CType(String.Format(FractionFormat, (conv_value)), Single)
                    Case WeightUnits.POUND
                        Converted_value = CType(String.Format(FractionFormat, (conv_value / 2.2046)), Single)
                    Case Else
                End Select

        End Select
        Return Converted_value
    End Function
    ''' <summary>
    ''' Raw-to-display (convert = 1), pass-through (2) and display-to-raw (anything else), with the
    ''' same clamps and factors as the layers table; the result is a formatted String.
    ''' </summary>
    Public Overrides Function Pressure_Convert(ByVal Pressure As Single, ByVal Zero_Press As Single, ByVal convert As Single) As Object
        Dim Converted_value As Object
        Dim manometr_conv_factor As Single
        Dim manometr_display_format As String = "{0:0}"
        Dim mult_factor As Integer
        ' 890 by default and 679 for an ARM controller. Both directions use it, so converting to
        ' display and back returns the original raw value.
        mult_factor = 890
        If m_boolArmControllerType Then
            mult_factor = 679
        End If
        Select Case _PressureUnit
            Case PressureUnits.MILIBAR
                manometr_conv_factor = 2.49
                manometr_display_format = "{0:0.000}"

            Case PressureUnits.INWC
                manometr_conv_factor = 1
                manometr_display_format = "{0:0.000}"

            Case PressureUnits.PASCAL
                manometr_conv_factor = 249.08
                manometr_display_format = "{0:0}"

            Case PressureUnits.CMWC
                manometr_conv_factor = 2.54
                manometr_display_format = "{0:0.000}"

            Case PressureUnits.MMWC
                manometr_conv_factor = 25.4
                manometr_display_format = "{0:0.00}"

        End Select

        ' A raw 445 with mult_factor 679 in INWC gives 445 * 0.41 / 679 = 0.2687, shown as
        ' "0.269"; the reading is first clamped to 0 through 1023 minus Zero_Press.
        If convert = 1 Then
            If Pressure < 0 Then
                Pressure = 0
            Else
                If Pressure > (1023 - Zero_Press) Then
                    Pressure = 1023 - Zero_Press
                End If
            End If
            Converted_value = Pressure * 0.41 / mult_factor * manometr_conv_factor
        ElseIf convert = 2 Then
            Converted_value = Pressure
        Else
            If Pressure < 0 Then
                Pressure = 0
            Else
                ' Caps Pressure / factor at 0.41, so the raw result never exceeds mult_factor.
                If (Pressure / manometr_conv_factor) > 0.41 Then
                    Pressure = 0.41 * manometr_conv_factor
                End If
            End If
            Converted_value = (Pressure / manometr_conv_factor * mult_factor / 0.41)
        End If
        ' Turns the number into text in the unit's format using the current culture.
        Converted_value = String.Format(manometr_display_format, Converted_value)


        Return Converted_value
    End Function

    ''' <summary>
    ''' Scales by the factor at the unit's position and formats with the paired format, storing the
    ''' unformatted number in m_objConvertedValue.
    ''' </summary>
    Public Overridable Function PressureToView(ByVal Pressure As Single) As Object
        m_objConvertedValue = Pressure * m_arraySngPressureFactor(_PressureUnit)
        Return String.Format(m_arrayStrPressureDisplayFormat(_PressureUnit), m_objConvertedValue)
    End Function

    ''' <summary>
    ''' Divides by the same factor PressureToView multiplies by, and formats the result with the
    ''' display format.
    ''' </summary>
    Public Overridable Function PressureToTransmit(ByVal Pressure As Single) As Object
        m_objConvertedValue = Pressure / m_arraySngPressureFactor(_PressureUnit)
        Return String.Format(m_arrayStrPressureDisplayFormat(_PressureUnit), m_objConvertedValue)
    End Function
    ''' <summary>
    ''' Only delegates to the base initialization.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
    End Sub
    ''' <summary>
    ''' Nothing as Boolean is False, so the grid is reported as not prepared.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return Nothing
    End Function
    Public Overrides Sub SetRowsAndColsNum()
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer,
                                         col_num As Integer,
                                         ByRef dg_table As datagridTable)
    End Sub
End Class
''' <summary>
''' Holds an RSC2 type byte; its grid and transfer overrides have empty bodies, so this table fills
''' no grid and moves no data.
''' </summary>
Public Class cRSC2Table
    Inherits cTable
    Protected m_enumCurveSelector As Integer
    Protected m_enumRSC2Type As Byte
    ''' <summary>
    ''' Stores any byte without a range check.
    ''' </summary>
    Public Property RSC2Type() As Byte
        Get
            Return m_enumRSC2Type
        End Get
        Set(ByVal Value As Byte)
            m_enumRSC2Type = Value
        End Set
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    ''' <summary>
    ''' Reports the grid as not prepared without touching it.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return False
    End Function
End Class


#End Region
''' <summary>
''' Empty-table command that asks the controller for a table size. Its data is one 4-byte element,
''' converted into RequestedTableSize by CopyData.
''' </summary>
Public Class cCommandSize
    Inherits cEmptyTable
    ''' <summary>
    ''' Has no setter; in this class only CopyData passes it on, through ElementConverterA.
    ''' </summary>
    Private m_intRequestedTableSize As Integer
    Private m_boolLog As Boolean = False
    ''' <summary>
    ''' Sets the record size to 4 bytes before any initialization, with the table version fixed to
    ''' LAYERS_VER1.
    ''' </summary>
    Public Sub New()
        m_intRecordSize = 4
        m_enumTableVersion = TableVersion.LAYERS_VER1
    End Sub
    Public ReadOnly Property RequestedTableSize As Integer
        Get
            Return m_intRequestedTableSize
        End Get

    End Property
    Public Property Log As Boolean
        Get
            Return m_boolLog
        End Get
        Set(ByVal Value As Boolean)
            m_boolLog = Value
        End Set
    End Property
    ''' <summary>
    ''' The total data size is assigned after the base call, so 4 is the value in effect when this
    ''' method returns.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTotalTableDataSize = 4
    End Sub
    ''' <summary>
    ''' Buffer-based read: succeeds without reading anything from the buffer.
    ''' </summary>
    Public Overrides Function ReadData(ByRef buffer As Byte(), Primary As Byte, TableCommand As Byte, TableSize As UShort, Offset As UShort, TableVersion As TableVersion) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' This overload is the one that does work, delegating to the base GetCommandSize and returning
    ''' its success flag.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal offset As UShort) As Boolean
        Return MyBase.GetCommandSize()
    End Function
    ''' <summary>
    ''' Read by byte count: reports success without reading.
    ''' </summary>
    Public Overrides Function ReadData(Primary As Byte, bytes_to_read As UShort, offset As UShort) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' One call to ElementConverterA converts between conv_buf and the requested size in the given
    ''' direction; no other field takes part.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Counter starts at 1 and goes to ElementConverterA with each conversion; the position it
        ' marks in conv_buf is defined by that helper.
        Dim int_conv_counter As Short = 1
        ElementConverterA(conv_buf, m_intRequestedTableSize, data_direction, int_conv_counter)
    End Sub
End Class
