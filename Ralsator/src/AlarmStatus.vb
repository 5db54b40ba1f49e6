Imports System.Windows.Forms

''' <summary>
''' Status of 124 alarms, read by alarm number 1 to 124.
''' </summary>
Public Class AlarmStatus
    Inherits SolnoLio.cTable

    ''' <summary> (array) Number of alarms (124 for software revision 20)[read only] </summary>
    Private alarm_status(123) As Byte

    Public Sub New()
        m_intTableCommandID = 95
    End Sub

#Region "properties"
    ''' <summary> Array of the status of alarms </summary>
    ''' <remarks>Value:  
    '''           1 - jumped to on-alert status<br/>
    '''           2 - jumped to in-alert status<br/>
    '''           3 - jumped to latched-in-alert status<br/>
    '''           4 - alarm back to active status but latched status is on<br/>
    '''           255 - masked<br/>
    '''           0 - active (after value is changed from one of the 4 items above) </remarks>
    Default Public ReadOnly Property Status(ByVal index As Integer) As Object
        Get
            ' Valid numbers are 1 to 124, mapping to positions 0 to 123.
            If index > 0 And index < 125 Then
                ' The Byte is returned boxed as Object, while the fallback returns a boxed Integer
                ' 0, so a type check sees Byte for real entries and Integer for the fallback.
                Return alarm_status(index - 1)
            Else
                MessageBox.Show("No alarm status " & index)
                Return 0
            End If
        End Get
    End Property
#End Region

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            ' Table version 1 is read with the CopyDataVer4 layout; other versions leave the
            ' statuses unchanged.
            CopyDataVer4(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer4(ByVal data_direction As DalnoMex.DataDirection)

        Dim index As Integer = 1
        For i As Integer = 1 To 124
            DalnoMex.Utilities.ElementConverterA(conv_buf, alarm_status(i - 1), data_direction, index)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Nothing converts to False for a Boolean result.
        Return Nothing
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
