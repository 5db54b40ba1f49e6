Imports DalnoMex

''' <summary>
''' Base table for this controller model. The version and layout settings are auto properties with
''' defaults, and all table overrides do nothing.
''' </summary>
Public Class cAC2000Table
    Inherits cTable

    Public Property ControllerType As Int32 = 2
    Public Property ControllerVersionMajor As Int32 = 0
    Public Property ControllerVersionMinor As Int32 = 0
    Public Property ControllerVersionRevision As Int32 = 0
    Public Property SensorTemperatureLimit As Int32 = 1
    Public Property MinMaxMode As Int32 = 1
    Public Property IsBreeder As Boolean = False
    Public Property VentLevel As Int32 = 1
    Public Property TunnelLevel As Int32 = 1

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
    ''' Overridable hook that takes an explicit length. It does nothing here.
    ''' </summary>
    Public Overridable Sub Collect_CopyData(length As Integer, data_direction As DalnoMex.DataDirection)

    End Sub

End Class
