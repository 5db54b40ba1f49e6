' Holds the settings of a Smart controller table as protected fields behind pass-through
' properties, on top of the cTable grid base class. The grid overrides inherited from cTable do
' nothing here: copying, sizing, converting, struct updates and per-cell validation are empty, and
' grid preparation just reports success. The real grid work is left to derived tables. Those
' tables can call the shared ValueValidationVer5 helper, which puts back the value held in
' help_array whenever an entered cell is rejected.
Imports DalnoMex

Public Class cSmartTable
    Inherits cTable

    ''' <summary>
    ''' Holds a function that maps a relay code to its display string. It is Protected, so derived
    ''' tables set it and call it themselves.
    ''' </summary>
    Protected _SetRelayLanguageGetStringFunction As GetRelayLanguageStringDelegate

    ''' <summary>
    ''' Stored as a raw Byte. It is exposed only through the read-only SmartCurve, so only this
    ''' class or a subclass can change it.
    ''' </summary>
    Protected m_enumSmartCurve As Byte '(SMART_CURVE)
    Protected m_enumSmartType As DalnoMex.ControllerSubType
    Protected m_boolIsTriac As Boolean

    ''' <summary>
    ''' Holds a TemperatureSensor3Function value as a plain Byte. Temp3_OR_InOut reads and writes it
    ''' with no range check, so values other than 0 and 1 are accepted.
    ''' </summary>
    Protected m_enumSmartTemp3Function As Byte
    Protected m_strCalib_Sensor1, m_strCalib_Sensor2 As String
    Protected m_strCalib_Sensor3, m_strCalib_Sensor4 As String
    Protected m_strCalib_Sensor5 As Integer
    Protected m_byteAllowNatural As Byte
    Protected m_int16Analogoutput1 As Short
    Protected m_int16Analogoutput2 As Short
    Protected m_byteSmartRelay1 As Byte
    Protected m_byteSmartRelay2 As Byte
    Protected m_byteSmartRelay3 As Byte
    Protected m_byteSmartRelay4 As Byte
    Protected m_byteSmartRelay6 As Byte
    Protected m_byteSmartEmptyHouse As Byte

    ''' <summary>
    ''' Signature that any relay-text provider must match: it takes an integer relay code and
    ''' returns a String.
    ''' </summary>
    Public Delegate Function GetRelayLanguageStringDelegate(ByVal RelayCode As Integer) As String

    ''' <summary>
    ''' Function of temperature sensor 3 (m_enumSmartTemp3Function): 0 labels the heater sensor row
    ''' SM_Setting80, 1 labels it SM_Setting17 (names the Smart 4/6 setting tables and calibration use).
    ''' </summary>
    Public Enum TemperatureSensor3Function As Byte
        Room_Temp = 0
        Hum_Set = 1
        ''' <summary>
        ''' These aliases reuse the two base values. A stored 0 equals Room_Temp,
        ''' room_temp_lower_lower and U676_Function, and a stored 1 equals the other three names, so
        ''' a comparison against any name in a group matches the same byte.
        ''' </summary>
        room_temp_lower_lower = Room_Temp
        room_temp_upper_lower = Hum_Set
        U676_Function = Room_Temp
        U909_Function = Hum_Set
    End Enum

    Public Property SmartType() As DalnoMex.ControllerSubType
        Get
            Return m_enumSmartType
        End Get
        Set(ByVal Value As DalnoMex.ControllerSubType)
            m_enumSmartType = Value
        End Set
    End Property

    Public ReadOnly Property SmartCurve() As DalnoMex.SMART_CURVE
        Get
            ' Widens the stored Byte to SMART_CURVE without checking it. A byte with no matching
            ' enum member is still returned, as an unnamed enum value.
            Return m_enumSmartCurve
        End Get
    End Property

    Public Property IsTriac() As Boolean
        Get
            Return m_boolIsTriac
        End Get
        Set(ByVal Value As Boolean)
            m_boolIsTriac = Value
        End Set
    End Property

    Public Property Temp3_OR_InOut() As Byte
        Get
            Return m_enumSmartTemp3Function
        End Get
        Set(ByVal Value As Byte)
            m_enumSmartTemp3Function = Value
        End Set
    End Property

    Public Property CalibSensor1() As String
        Get
            Return m_strCalib_Sensor1
        End Get
        Set(ByVal Value As String)
            m_strCalib_Sensor1 = Value
        End Set
    End Property

    Public Property CalibSensor2() As String
        Get
            Return m_strCalib_Sensor2
        End Get
        Set(ByVal Value As String)
            m_strCalib_Sensor2 = Value
        End Set
    End Property

    Public Property CalibSensor3() As String
        Get
            Return m_strCalib_Sensor3
        End Get
        Set(ByVal Value As String)
            m_strCalib_Sensor3 = Value
        End Set
    End Property

    Public Property CalibSensor4() As String
        Get
            Return m_strCalib_Sensor4
        End Get
        Set(ByVal Value As String)
            m_strCalib_Sensor4 = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer-typed, unlike CalibSensor1 to CalibSensor4, which hold strings. Callers must convert
    ''' accordingly.
    ''' </summary>
    Public Property CalibSensor5() As Integer
        Get
            Return m_strCalib_Sensor5
        End Get
        Set(ByVal Value As Integer)
            m_strCalib_Sensor5 = Value
        End Set
    End Property

    Public Property Allow_Natural() As Byte
        Get
            Return m_byteAllowNatural
        End Get
        Set(ByVal Value As Byte)
            m_byteAllowNatural = Value
        End Set
    End Property

    ''' <summary>
    ''' Both analog outputs are signed Shorts. Any value from -32768 to 32767 is stored as given,
    ''' and no scaling or limit is applied here.
    ''' </summary>
    Public Property Analog_output1() As Short
        Get
            Return m_int16Analogoutput1
        End Get
        Set(ByVal Value As Short)
            m_int16Analogoutput1 = Value
        End Set
    End Property

    Public Property Analog_output2() As Short
        Get
            Return m_int16Analogoutput2
        End Get
        Set(ByVal Value As Short)
            m_int16Analogoutput2 = Value
        End Set
    End Property

    ''' <summary>
    ''' The relay properties are plain Byte pass-throughs, so any value from 0 to 255 is kept. No
    ''' Relay5 exists in this class.
    ''' </summary>
    Public Property Relay1() As Byte
        Get
            Return m_byteSmartRelay1
        End Get
        Set(ByVal Value As Byte)
            m_byteSmartRelay1 = Value
        End Set
    End Property

    Public Property Relay2() As Byte
        Get
            Return m_byteSmartRelay2
        End Get
        Set(ByVal Value As Byte)
            m_byteSmartRelay2 = Value
        End Set
    End Property

    Public Property Relay3() As Byte
        Get
            Return m_byteSmartRelay3
        End Get
        Set(ByVal Value As Byte)
            m_byteSmartRelay3 = Value
        End Set
    End Property

    Public Property Relay4() As Byte
        Get
            Return m_byteSmartRelay4
        End Get
        Set(ByVal Value As Byte)
            m_byteSmartRelay4 = Value
        End Set
    End Property

    Public Property Relay6() As Byte
        Get
            Return m_byteSmartRelay6
        End Get
        Set(ByVal Value As Byte)
            m_byteSmartRelay6 = Value
        End Set
    End Property

    Public Property EmptyHouse() As Byte
        Get
            Return m_byteSmartEmptyHouse
        End Get
        Set(ByVal Value As Byte)
            m_byteSmartEmptyHouse = Value
        End Set
    End Property

    '---------------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

    End Sub
    '---------------------------------------------------------------------------------------------------------------------------------
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Reports success without touching dg_display. A derived table that needs a real layout
        ' must override this again.
        Return True
    End Function
    '---------------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub SetRowsAndColsNum()

    End Sub
    '---------------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

    End Sub
    '---------------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    '---------------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub
    '---------------------------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Version 5 check shared by the Smart setting tables: an empty or non-numeric entry gets the
    ''' last accepted value back.
    ''' </summary>
    Protected Sub ValueValidationVer5(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim cell_value As Object = dg_table(row_num, col_num)
        ' OrElse short-circuits left to right, so ToString is never called on Nothing. An empty
        ' string is rejected before the CheckMinus and IsNumeric tests run. A cell that
        ' Utilities.CheckMinus rejects is also restored, even if it is numeric.
        If cell_value Is Nothing OrElse cell_value.ToString = "" OrElse Not Utilities.CheckMinus(cell_value) OrElse Not IsNumeric(cell_value) Then
            ' Example: if cell (2, 3) holds "abc", IsNumeric fails, so the cell gets help_array(2,
            ' 3) back. A valid entry such as "15" is left as typed.
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        End If
    End Sub

    ''' <summary>
    ''' Empty Overridable hook. Callers get nothing copied, and length and data_direction have no
    ''' effect unless a derived table overrides it.
    ''' </summary>
    Public Overridable Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DataDirection)

    End Sub
End Class
