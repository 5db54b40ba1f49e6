''' <summary>
''' Exposes one unsigned 16-bit run-time value for table command 9 through the read-only Item
''' property. CopyData copies it between the field and conv_buf at element position 1, but only
''' while Table_Version is 1. Any other version skips the copy and keeps the previous value. The
''' grid and validation overrides are empty.
''' </summary>
Public Class DayRunTime
    Inherits SolnoLio.cTable

    Private day_run_time As UInt16

    Public Sub New()
        m_intTableCommandID = 9
    End Sub

#Region "Properties Section"
    ''' <summary>
    ''' Returns 0 until a version-1 copy has run.
    ''' </summary>
    Public ReadOnly Property Item() As UInt16
        Get
            Return day_run_time
        End Get
    End Property
#End Region

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        DalnoMex.Utilities.ElementConverter(conv_buf, day_run_time, data_direction, 1)
    End Sub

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
