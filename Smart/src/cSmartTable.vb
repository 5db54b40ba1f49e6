' Base class for the controller settings tables. It stores decoded settings in protected fields
' that derived tables such as ReceiveOnce fill while parsing, and exposes them through read/write
' properties. The setters store values as given, without range checks. Two collections, the
' relay-count list and the analog output function list, are handed out by reference, so edits made
' through their getters change this object's state.
Imports DalnoMex
Imports SolnoLio

Public Class cSmartTable
    Inherits cEmptyTable

#Region "Protected _:"
    Protected m_enumSmartCurve As enumSmartCurve
    Protected m_enumSmartType As SmartType
    ''' <summary>
    ''' Holds the smart type exactly as received. ReceiveOnce may lower the working type in
    ''' m_enumSmartType, so a received 5 becomes 4 there while this keeps 5.
    ''' </summary>
    Protected m_enumOriginalSmartType As SmartType
    Protected m_boolIsTriac As Boolean
    Protected m_enumTemperatureSensor3Function As TemperatureSensor3Function
    Protected m_strCalib_Sensor1 As String
    Protected m_strCalib_Sensor2 As String
    Protected m_strCalib_Sensor3 As String
    Protected m_strCalib_Sensor4 As String
    Protected m_strCalib_Sensor5 As Integer
    Protected m_enumAllowNatural As YES_NO
    ''' <summary>
    ''' This list is only cleared and refilled, never replaced, so a reference obtained from
    ''' AnalogOutputsFunctions follows later parses and setter calls.
    ''' </summary>
    Protected m_listEnumAnalogOutputsFunctions As New List(Of Analog_Outputs)
    Protected m_enumEmptyHouse As YES_NO
    Protected m_enumIsHumEnable As YES_NO
    Protected m_enumMinimumVentilation As YES_NO
    Protected m_enumNaturalVentilation As YES_NO
    Protected m_enumTunnelVentilation As YES_NO
    Protected m_enumVentMode As enumSmartVentMode
    Protected Const SPACE As String = " "
    Protected m_strTempOn As String
    Protected m_strTempOff As String
    Protected m_strFromDay As String
    Protected m_strToDay As String
    Protected m_strFromTime As String
    Protected m_strToTime As String
    Protected m_strDegree As String
    Protected m_strSec As String
    Protected m_objDeviceManager As DeviceManager.clsDeviceManager
    ''' <summary>
    ''' Relay count per smart type, kept sorted by type. ReceiveOnce fills it in its constructor,
    ''' but the NOFRelayForType setter can swap in another list.
    ''' </summary>
    Protected m_listIntNOFRelayForType As New SortedList(Of SmartType, Short)
    Protected m_enumTempUnit As TempUnits
    Protected m_enumVarFanBy As VAR_FAN_BY
    Public Property ControllerVersionMinor As Integer = 0

#End Region


    Public Sub New()
    End Sub

#Region "Public Properties:"
    ''' <summary>
    ''' Returns the live list, not a copy. The setter replaces the reference, so callers holding the
    ''' earlier list keep the old one.
    ''' </summary>
    Public Property NOFRelayForType As SortedList(Of SmartType, Short)
        Get
            Return m_listIntNOFRelayForType
        End Get
        Set(ByVal value As SortedList(Of SmartType, Short))
            m_listIntNOFRelayForType = value
        End Set
    End Property

    Public Property DeviceManager As DeviceManager.clsDeviceManager
        Get
            Return m_objDeviceManager
        End Get
        Set(ByVal value As DeviceManager.clsDeviceManager)
            m_objDeviceManager = value
        End Set
    End Property

    Public Property SmartType As SmartType
        Get
            Return m_enumSmartType
        End Get
        Set(ByVal value As SmartType)
            m_enumSmartType = value
        End Set
    End Property

    Public Property SmartTypeOriginal As SmartType
        Get
            Return m_enumOriginalSmartType
        End Get
        Set(ByVal value As SmartType)
            m_enumOriginalSmartType = value
        End Set
    End Property

    Public Property SmartCurve As enumSmartCurve
        Get
            Return m_enumSmartCurve
        End Get
        Set(ByVal value As enumSmartCurve)
            m_enumSmartCurve = value
        End Set
    End Property

    Public Property VentMode As enumSmartVentMode
        Get
            Return m_enumVentMode
        End Get
        Set(ByVal value As enumSmartVentMode)
            m_enumVentMode = value
        End Set
    End Property

    Public Property TemperatureSensor3Function As TemperatureSensor3Function
        Get
            Return m_enumTemperatureSensor3Function
        End Get
        Set(ByVal value As TemperatureSensor3Function)
            m_enumTemperatureSensor3Function = value
        End Set
    End Property

    Public Property AllowNatural As YES_NO
        Get
            Return m_enumAllowNatural
        End Get
        Set(ByVal value As YES_NO)
            m_enumAllowNatural = value
        End Set
    End Property

    Public Property EmptyHouse As YES_NO
        Get
            Return m_enumEmptyHouse
        End Get
        Set(ByVal value As YES_NO)
            m_enumEmptyHouse = value
        End Set
    End Property

    Public Property IsHumEnable As YES_NO
        Get
            Return m_enumIsHumEnable
        End Get
        Set(ByVal value As YES_NO)
            m_enumIsHumEnable = value
        End Set
    End Property

    Public Property CalibSensor1 As String
        Get
            Return m_strCalib_Sensor1
        End Get
        Set(ByVal value As String)
            m_strCalib_Sensor1 = value
        End Set
    End Property

    Public Property CalibSensor2 As String
        Get
            Return m_strCalib_Sensor2
        End Get
        Set(ByVal value As String)
            m_strCalib_Sensor2 = value
        End Set
    End Property

    Public Property CalibSensor3 As String
        Get
            Return m_strCalib_Sensor3
        End Get
        Set(ByVal value As String)
            m_strCalib_Sensor3 = value
        End Set
    End Property

    Public Property CalibSensor4 As String
        Get
            Return m_strCalib_Sensor4
        End Get
        Set(ByVal value As String)
            m_strCalib_Sensor4 = value
        End Set
    End Property

    Public Property CalibSensor5 As Integer
        Get
            Return m_strCalib_Sensor5
        End Get
        Set(ByVal value As Integer)
            m_strCalib_Sensor5 = value
        End Set
    End Property

    ''' <summary>
    ''' Boxes each function into an Object array in list order. An empty list yields a zero-length
    ''' array because the upper bound is -1.
    ''' </summary>
    Public Property AnalogOutputs As Object()
        Get
            Dim objAnalogOutputs(m_listEnumAnalogOutputsFunctions.Count - 1) As Object
            For intI = 0 To objAnalogOutputs.Length - 1
                objAnalogOutputs(intI) = m_listEnumAnalogOutputsFunctions(intI)
            Next intI
            Return objAnalogOutputs
        End Get
        Set(ByVal value As Object())
            Dim intX As Integer

            ' Each element is converted to Integer and then to Analog_Outputs. Because the list is
            ' cleared first, an element that fails to convert leaves only the entries before it,
            ' and a Nothing array fails on Length.
            m_listEnumAnalogOutputsFunctions.Clear()
            For intI = 0 To value.Length - 1
                intX = value(intI)
                m_listEnumAnalogOutputsFunctions.Add(CType(intX, Analog_Outputs))
            Next intI
        End Set
    End Property

    Public Property AnalogOutputsFunctions As List(Of Analog_Outputs)
        Get
            Return m_listEnumAnalogOutputsFunctions
        End Get
        Set(ByVal value As List(Of Analog_Outputs))
            ' The incoming list is copied to an array before clearing because it may be the same
            ' instance the getter returns. Clearing first would empty the source and leave the
            ' property empty.
            Dim arrAnalogOutputs As Analog_Outputs() = value.ToArray
            m_listEnumAnalogOutputsFunctions.Clear()
            m_listEnumAnalogOutputsFunctions.AddRange(arrAnalogOutputs)
        End Set
    End Property

    Public Property MinimumVentilation As YES_NO
        Get
            Return m_enumMinimumVentilation
        End Get
        Set(ByVal value As YES_NO)
            m_enumMinimumVentilation = value
        End Set
    End Property

    Public Property NaturalVentilation As YES_NO
        Get
            Return m_enumNaturalVentilation
        End Get
        Set(ByVal value As YES_NO)
            m_enumNaturalVentilation = value
        End Set
    End Property

    Public Property TunnelVentilation As YES_NO
        Get
            Return m_enumTunnelVentilation
        End Get
        Set(ByVal value As YES_NO)
            m_enumTunnelVentilation = value
        End Set
    End Property

    ''' <summary>
    ''' ReceiveOnce sets this to True while parsing when any analog output function is TRIAC.
    ''' </summary>
    Public Property IsTriac As Boolean
        Get
            Return m_boolIsTriac
        End Get
        Set(ByVal value As Boolean)
            m_boolIsTriac = value
        End Set
    End Property

    Public Property VarFanBy As VAR_FAN_BY
        Get
            Return m_enumVarFanBy
        End Get
        Set(ByVal value As VAR_FAN_BY)
            m_enumVarFanBy = value
        End Set
    End Property

    ''' <summary>
    ''' Only passes the preferences to the base class. ReceiveOnce calls this first and then applies
    ''' its own version-specific setup.
    ''' </summary>
    Public Overloads Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
#End Region

End Class
