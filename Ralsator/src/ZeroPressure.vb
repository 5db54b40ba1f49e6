''' <summary>
''' Holds one Single zero-pressure value for table command 14, returned by the Zero_Pressure
''' property. Unlike the other tables here, its constructor also sets m_strTableName and sets the
''' controller access level to the RO member of ControllerTableFunctionalityType. CopyData moves the
''' value through conv_buf at position 1, only when Table_Version is 1.
''' </summary>
Public Class ZeroPressure
    Inherits SolnoLio.cTable

    Private zero_press As Single

    Public Sub New()
        m_intTableCommandID = 14
        m_strTableName = "TableName_ZeroPressure"
        _controllerTableAccessLevel = DalnoMex.ControllerTableFunctionalityType.RO
    End Sub

#Region "Properties Section"
    Public ReadOnly Property Zero_Pressure() As Single
        Get
            Return zero_press
        End Get
    End Property
#End Region

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        DalnoMex.Utilities.ElementConverter(conv_buf, zero_press, data_direction, 1)
    End Sub

    ''' <summary>
    ''' Returns True without building any grid.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
    End Sub

    Public Overrides Sub UpdateStruct( _
            ByRef dg_table As DalnoMex.datagridTable, _
            ByRef dg_display As DalnoMex.datagridDisplay, _
            Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    ''' <summary>
    ''' The body is empty, so every edited value is accepted.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
    End Sub

End Class
