' Holds AC2000 controller settings as properties with defaults, for other code to read and set.
' The cTable overrides here do no work, and Collect_CopyData is an overridable method with an
' empty body. Relay codes are turned into display names through a delegate of the cPlatinumTable
' type.
Imports DalnoMex

Public Class cAC2000Table
    Inherits cTable

    ''' <summary>
    ''' These defaults apply until the values are set: type 2, version 0.0.0, limits and levels 1,
    ''' and not a breeder.
    ''' </summary>
    Public Property ControllerType As Int32 = 2
    Public Property ControllerVersionMajor As Int32 = 0
    Public Property ControllerVersionMinor As Int32 = 0
    Public Property ControllerVersionRevision As Int32 = 0
    Public Property SensorTemperatureLimit As Int32 = 1
    Public Property MinMaxMode As Int32 = 1
    Public Property IsBreeder As Boolean = False
    Public Property VentLevel As Int32 = 1
    Public Property TunnelLevel As Int32 = 1
    ''' <summary>Hardware sub-type of the AC2000 (AC2000Type), set like the others from the preferences.</summary>
    Public Property ACType As AC2000Type = AC2000Type.BROILER

    ''' <summary>Models compared with ControllerType; the numbers are those of DalnoMex.ControllerType.</summary>
    Public Enum ControllerTypes
        AC2000XL = DalnoMex.ControllerType.AC2000_BROILER
        TEMPO = DalnoMex.ControllerType.AC2000_HP_BROILER
    End Enum
    ''' <summary>
    ''' A protected constant that names the AC2 sub-type for derived classes.
    ''' </summary>
    Protected Const objAC2 As AC2000Type = AC2000Type.AC2

    ''' <summary>
    ''' Relay function names come from the program's function, as for cPlatinumTable; with none set
    ''' the function code itself is shown.
    ''' </summary>
    Public Property SetRelayLanguageGetStringFunction As cPlatinumTable.GetRelayLanguageStringDelegate
    ''' <summary>
    ''' For example, with no function set, relay code 7 returns "7"; otherwise the delegate's result
    ''' is returned unchanged.
    ''' </summary>
    Public ReadOnly Property GetRelayLanguageString(ByVal RelayCode As Integer) As String
        Get
            If SetRelayLanguageGetStringFunction Is Nothing Then Return RelayCode.ToString
            Return SetRelayLanguageGetStringFunction(RelayCode)
        End Get
    End Property

    Protected m_intOffset As Int32

#Region "FromBase"

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable,
                                      ByRef dg_display As datagridDisplay,
                                      Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer,
                                         col_num As Integer,
                                         ByRef dg_table As datagridTable)

    End Sub

#End Region
    ''' <summary>
    ''' Takes a length and a direction. Derived classes override it, since here it does nothing.
    ''' </summary>
    Public Overridable Sub Collect_CopyData(length As Integer, data_direction As DalnoMex.DataDirection)

    End Sub

End Class
