''' <summary>Digital card location.<br/>
''' -Has up to 2 slots.<br/>
''' -Emergency card slot preference is responsibility of the relevant LPC. See related LPC for more details.<br/>
''' -8 bit array for software version 2.22 and below. 24 bit array for software version 2.31 and up.<br/>
''' -Values:<br/>
'''    00    Not installed<br/>
'''    01    CPU in slot 1<br/>
'''    02    CPU in slot 2<br/>
'''    03    Emergency card</summary>
Public Class DigitalCard
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' Two entries, index 0 and 1; the version 8 layout fills only the first.
    ''' </summary>
    Private Const ARRAY_SIZE As Short = 2
    'for software version 2.22 and lower is defined by yes / no for each of the result 0 to 7. This means that only 1 slot can be defined at each version (double cards modules appeared on version 2.31 - 2.20682D]
    'For software version 2.31 and up is defined by byte [locaiton of emergency card] for each of the results 0 to 23. This means that 2 slots can be defined for those versions.
    Private digital_cards(ARRAY_SIZE - 1) As Byte

    Public Sub New()
        m_intTableCommandID = 21
        _ShowColumnsHeader = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' Base initialization runs first, then the version is forced to 8 for 3.01 and up, so this
        ' is the version CopyData sees.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        'change the table version for platinum version 3.01 and up
        If PlatinumVersion301AndUp Then Me.Table_Version = 8
    End Sub

    Public Overrides Function ReadRelatedTables() As Boolean
        ' The base result is ignored; this method always returns True.
        MyBase.ReadRelatedTables(True)
        Return True
    End Function

#Region "properties"
    ''' <summary>Returns the status of a card according to the card index... if index is x than the result shows the expected card position (or emergency card position)</summary>
    ''' <value>index 0 to 1</value>
    ''' <returns> Value
    '''            00    Not installed
    '''            01    CPU in slot 1
    '''            02    CPU in slot 2
    '''            03    Emergency card </returns>
    Default Public ReadOnly Property r(ByVal index As Integer) As Byte
        Get
            ' No range check: an index other than 0 or 1 throws IndexOutOfRangeException.
            Return digital_cards(index)
        End Get
    End Property
#End Region

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Every version other than 1 uses the version 8 layout, not only version 8 itself.
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        Else
            CopyDataVer8(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        DalnoMex.Utilities.ElementConverter(conv_buf, digital_cards(0), data_direction, 1)
        DalnoMex.Utilities.ElementConverter(conv_buf, digital_cards(1), data_direction, 2)
    End Sub


    Private Sub CopyDataVer8(ByVal data_direction As DalnoMex.DataDirection)
        DalnoMex.Utilities.ElementConverter(conv_buf, digital_cards(0), data_direction, 1)
        ' The version 8 layout has one element, so the second entry is set to 0 (not installed) to
        ' drop any value left from an earlier read.
        digital_cards(1) = 0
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
