' Holds one system-parameters record for a communication-protocol table and exposes selected
' fields of it as read-only byte values. The constructor initializes the record and sets inherited
' table flags before any property reads it. The field lists build fixed option sets for analog
' outputs. TempUnitSetup turns the stored unit code into a TempUnits value.
Imports DalnoMex

'''-------------------------SystemParameters----------------------
''' <summary>
''' class for communication protocol System  Parameters
''' </summary>
Partial Public Class SystemParameters : Inherits cSmartTable


    Private Const ParamNameColumn As Byte = 2


    Private m_intValue As Object
    Protected combo_rows As New List(Of Object)
    Protected Cellformat As New SortedList(Of Short, String)

    Private m_structSystemParameters As structSystemParameters

    Private m_dgt As datagridTable
    Private m_intRowIndex As Integer

    Private m_listIntRelaysRowsIndexes As New SortedList(Of RelaysNames, Integer)

    Private m_listStrTunnelWithTriacSmart4 As New List(Of String)
    Private m_listStrTunnelWithTriacSmart8 As New List(Of String)
    Private m_listStrTunnelWithTriacSmart10 As New List(Of String)
    Private m_listStrTunnelNoTriacSmart4 As New List(Of String)
    Private m_listStrTunnelNoTriacSmart8 As New List(Of String)
    Private m_listStrTunnelNoTriacSmart10 As New List(Of String)
    Private m_listTunnelobj1 As New SortedList(Of Short, List(Of String))
    Private m_listTunnelobj2 As New SortedList(Of Short, List(Of String))

    ''' <summary>
    ''' Nested lookup: a Boolean key picks an inner map, and a Short key in that map picks a list of
    ''' strings.
    ''' </summary>
    Private m_listTunnelobj As New SortedList(Of Boolean, SortedList(Of Short, List(Of String)))


    '--------analog output----
    Private m_listStrTempCurve As New List(Of String)

    Private m_listStrTemp3_In_Out As New List(Of String)

    Private m_listStrAllow_Natural As New List(Of String)

    Private m_listAnalog1 As New SortedList(Of Analog_Outputs, String)
    Private m_listAnalog2 As New SortedList(Of Analog_Outputs, String)

    ''' <summary>
    ''' Fixed option set for the first analog output. Each option set starts with NONE, so "no
    ''' output" is always a choice.
    ''' </summary>
    Private AnalogTransmit1 As New List(Of Analog_Outputs)({Analog_Outputs.NONE, Analog_Outputs.VAR_FAN, Analog_Outputs.INLET})
    Private AnalogTransmit2 As New List(Of Analog_Outputs)({Analog_Outputs.NONE, Analog_Outputs.VAR_HEATER})
    ''' <summary>
    ''' Same as AnalogTransmit2 but also offers VAR_FAN, so the second output can drive either the
    ''' fan or the heater.
    ''' </summary>
    Private AnalogTransmit2New As New List(Of Analog_Outputs)({Analog_Outputs.NONE, Analog_Outputs.VAR_FAN, Analog_Outputs.VAR_HEATER})

    Private m_listStrTempUnit As New List(Of String)
    Private m_listStrVarFanBy As New List(Of String)

    Private m_listStrm_Digital As New List(Of String)
    Private m_listStrm_Pot As New List(Of String)

    Private m_listStrm_History As New List(Of String)

    Private m_listStrm_Empty_House As New List(Of String)
    Private m_objRelayHelper As RelayOptionManager

    Public Sub New()
        MyBase.New()
        ' The record is initialized first so the read-only properties below never return values
        ' from an uninitialized record.
        m_structSystemParameters.initialize()
        ' Sets the inherited command identifier for this table, hides its column headers and turns
        ' off sending.
        m_intTableCommandID = 27
        _ShowColumnsHeader = False
        enable_send_to = False
    End Sub

    Public ReadOnly Property mTemp_Curve() As Byte
        Get
            Return Me.m_structSystemParameters.Temp_Curve
        End Get
    End Property
    Public ReadOnly Property mTemp3_In_Out() As Byte
        Get
            Return Me.m_structSystemParameters.Temp3_In_Out
        End Get
    End Property
    Public ReadOnly Property mAllow_Natural() As Byte
        Get
            Return Me.m_structSystemParameters.Allow_Natural
        End Get
    End Property
    Public ReadOnly Property mAnalogOutput1() As Byte
        Get
            ' CByte raises an OverflowException if the stored value falls outside 0–255, instead
            ' of silently truncating it.
            Return CByte(Me.m_structSystemParameters.Ana_Output1)
        End Get
    End Property
    Public ReadOnly Property mAnalogOutput2() As Byte
        Get
            Return CByte(Me.m_structSystemParameters.Ana_Output2)
        End Get
    End Property
    Public ReadOnly Property mEmptyHouse() As Byte
        Get
            Return Me.m_structSystemParameters.Empty_House
        End Get
    End Property


    Public ReadOnly Property TempUnitSetup() As TempUnits
        Get
            ' Only a stored 0 means Fahrenheit; any other code, for example 1 or 7, gives Celsius.
            If m_structSystemParameters.Temp_Unit = 0 Then
                Return DalnoMex.TempUnits.Fahrenheit
            Else
                Return DalnoMex.TempUnits.Celcius
            End If
        End Get
    End Property

End Class
