Imports System.Windows.Forms

''' <summary> Relay cards<br/>
'''             Size of array depends on the software version of the LPC: 
'''             - up to Rev. 15 (2.20682D) = 8   
'''             - from Rev. 17 (3.01) = 16
''' </summary>
Public Class RelayCards
    Inherits SolnoLio.cTable

    ''' <summary>
    ''' Sixteen entries; card numbers 1 to 16 map to positions 0 to 15.
    ''' </summary>
    Private Const Max_Value As Short = 16
    Private relay_cards(Max_Value - 1) As Byte

    Public Sub New()
        m_intTableCommandID = 74
        _ShowColumnsHeader = True
    End Sub

    ''' <summary>Returns the values of the relays.<br/> 
    '''             Values:<br/>
    '''                 0 - No card<br/>
    '''                 1 - A reset card<br/>
    '''                 2 - An ICT date and time card<br/>
    '''                 3 - A control / 12 relay card. 
    '''             </summary>
    '''<value>index : relay number 1 to 16</value>
    ''' <returns> Byte relay card value</returns>
    ''' <remarks>Default message shown when table does not contain value</remarks>
    Default Public ReadOnly Property RelayCard(ByVal index As Integer) As Byte
        Get
            ' Out-of-range numbers show a message box and return 0, the same value as "No card",
            ' so the result alone cannot tell the two apart.
            If index > 0 And index < 17 Then
                Return relay_cards(index - 1)
            Else
                MessageBox.Show("No relay card " & index)
                Return 0
            End If
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' For any version other than 1 the array keeps its previous contents.
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        For i As Integer = 0 To Max_Value - 1
            ' Element i + 1 fills relay_cards(i); all 16 elements are converted on every call.
            DalnoMex.Utilities.ElementConverter(conv_buf, relay_cards(i), data_direction, i + 1)
        Next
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
