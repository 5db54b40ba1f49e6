''' <summary>
''' Holds a single alarm-card byte for table command 75. CopyData acts only when Table_Version is 1,
''' passing the field to ElementConverter with conv_buf and element position 1. Any other version
''' leaves the byte unchanged, and it is 0 before the first version-1 copy. The grid and validation
''' overrides do no work, so the value is reached only through the read-only AlarmCard property.
''' </summary>
Public Class AlarmCards
    Inherits SolnoLio.cTable


    Private alarm_card As Byte

    Public Sub New()
        m_intTableCommandID = 75
        _ShowColumnsHeader = True
    End Sub

#Region "properties"
    Public ReadOnly Property AlarmCard() As Byte
        Get
            Return alarm_card
        End Get
    End Property
#End Region

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        ' data_direction is passed straight through, so this one call covers both directions of
        ' the copy.
        DalnoMex.Utilities.ElementConverter(conv_buf, alarm_card, data_direction, 1)
    End Sub

    ''' <summary>
    ''' Returns True without touching dg_display.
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

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
    End Sub

End Class
