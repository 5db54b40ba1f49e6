''' <summary>
''' Shows outside sensor readings in a read-only table of two columns and six rows: labels on the
''' left from language keys, values on the right taken from fields inherited from MainScreen. Each
''' reading is checked against its own sentinel value, and a match shows "- - -" instead of a
''' number. Humidity, wind speed and rain flow are stored in tenths and divided by ten before
''' display.
''' </summary>
Public Class HK_SensorOutScreen
    Inherits MainScreen

    'Holds a reference to the main screen object
    Private m_objMainScreen As MainScreen

    Public Sub New()
        Me._ShowColumnsHeader = False
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        ' Only forwards to the base class; unlike HK_NaturalStatus, the related-object list is not
        ' searched here.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    ''' <summary>
    ''' Configure the grid
    ''' </summary>
    ''' <returns>true/false</returns>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Only the value column is centred; the label column keeps the grid's default alignment.
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.ColumnHeadersHeight = 27
        Return True
    End Function
    ''' <summary>
    ''' Set the table size
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2
        ' Six rows match the six readings written below, and the label keys
        ' PPE_HK_SensorOutScreen0 to 5.
        Me.m_intTableTotalRows = 6

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        For i As Integer = 0 To Me.m_intTableTotalRows - 1
            dg_table(i, 0) = Me.Language("PPE_HK_SensorOutScreen" & CStr(i))
        Next
        With Me.k
            If .OutTemp = 10000 Then
                dg_table(0, 1) = "- - -"
            Else
                dg_table(0, 1) = Me.TempToView_Int(.OutTemp)
            End If
            If .Hum_Sensors(1) = -10 Then
                dg_table(1, 1) = "- - -"
            Else
                ' A stored value of 563 shows as "56.3".
                dg_table(1, 1) = System.String.Format("{0:0.0}", .Hum_Sensors(1) / 10)
            End If
            If .Wind_Dir = -1 Then
                dg_table(2, 1) = "- - -"
            Else
                dg_table(2, 1) = .Wind_Dir
            End If
            If .Wind_Speed = -10 Then
                dg_table(3, 1) = "- - -"
            Else
                ' Scaled before WindSpeedView converts the unit, so a stored 125 is passed as
                ' 12.5.
                dg_table(3, 1) = Me.WindSpeedView(.Wind_Speed / 10)
            End If
            If .Rain_Flow = -10 Then
                dg_table(4, 1) = "- - -"
            Else
                dg_table(4, 1) = System.String.Format("{0:0.0}", .Rain_Flow / 10)
            End If
            If .Rain = 255 Then
                dg_table(5, 1) = "- - -"
            Else
                ' The raw value is appended to the key, so Rain = 1 looks up PPE_Combo_Yes_No1.
                dg_table(5, 1) = Me.Language("PPE_Combo_Yes_No" & .Rain)
            End If

        End With

    End Sub

    ''' <summary>
    ''' Empty, like ValueValidation: the grid is read-only, so nothing is copied back.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub

End Class
