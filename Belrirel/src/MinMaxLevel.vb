' Wraps whichever level-control table object is active, so the shared grid and transmit code can
' drive it through one class. InitializeTable picks the active object from the related objects by
' type name. ReadData reads from the unit, copies the data into the table, removes the two related
' types the current level-control mode does not use, and stamps the mode on each remaining object.
' Almost every table override then forwards to the active object, so InitializeTable must run
' before any of them.
Imports DalnoMex

Public Class MinMaxLevel
    Inherits ControlMode

    ''' <summary>
    ''' Declared without a type, so it is Object and every member call on it is late bound; the
    ''' object it holds decides rows, columns, display, validation and transmit.
    ''' </summary>
    Private _ActiveMinMaxLevelObject
    Sub New()
        m_intTableCommandID = 39            'The speciphic command number on the unit -1
        _ShowColumnsHeader = True           'Headers with columns number
        m_strTableName = "Menu_1_8P"
        enable_send_to = True               'Allow data transmit
    End Sub
    ''' <summary>
    ''' Table shape and header flag come from the active object, not from the fields set in the
    ''' constructor.
    ''' </summary>
    Public Overrides ReadOnly Property TableTotalRows As Integer
        Get
            Return _ActiveMinMaxLevelObject.TableTotalRows
        End Get
    End Property
    Public Overrides ReadOnly Property TableTotalColumns As Integer
        Get
            Return _ActiveMinMaxLevelObject.TableTotalColumns
        End Get
    End Property
    Public Overrides ReadOnly Property ColumnsToDisplay As Integer
        Get
            Return _ActiveMinMaxLevelObject.ColumnsToDisplay
        End Get
    End Property
    Public Overrides ReadOnly Property ShowColumnsHeader As Boolean
        Get
            Return _ActiveMinMaxLevelObject.ShowColumnsHeader
        End Get
    End Property
    Public Overrides ReadOnly Property EnableColumnSorting As Boolean
        Get
            Return _ActiveMinMaxLevelObject.EnableColumnSorting
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        Dim I As Integer
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        'Create the relavent objects 
        For I = 0 To _RelatedObjects.Count - 1
            ' The loop does not stop at a match, so if several known types are present the last
            ' one in the list becomes active; objects of any other type are ignored.
            Select Case _RelatedObjects.item(I).GetType().Name
                Case "MinMaxLevelDay"
                    _ActiveMinMaxLevelObject = _RelatedObjects.item(I)
                Case "MinMaxLevelByTime"
                    _ActiveMinMaxLevelObject = _RelatedObjects.item(I)
                Case "MinMaxLevelWeight"
                    _ActiveMinMaxLevelObject = _RelatedObjects.item(I)
            End Select
        Next
        ' The caption shown for this table is taken from the chosen object's TableName.
        m_strTableCaption = _ActiveMinMaxLevelObject.TableName
    End Sub
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        Dim I As Integer

        ' Data is copied into the table and related objects are pruned only after a successful
        ' base read; on failure nothing changes and False is returned.
        If MyBase.ReadData(Primery, Secondery, offset) Then
            MyBase.CopyData(DataDirection.DataStructToTable)

            'Find out The correct data structure and remove unused ones
            Select Case MinMaxLevel
                ' CM_ByDay and CM_SoftMin both keep MinMaxLevelDay, CM_ByWeight and
                ' CM_ByFlexWeight both keep MinMaxLevelWeight, and any other mode removes nothing.
                Case LevelControl.CM_ByTime
                    RemoveUnUsedRelatedTables("MinMaxLevelWeight", "MinMaxLevelDay")
                Case LevelControl.CM_ByDay
                    RemoveUnUsedRelatedTables("MinMaxLevelWeight", "MinMaxLevelByTime")
                Case LevelControl.CM_SoftMin
                    RemoveUnUsedRelatedTables("MinMaxLevelWeight", "MinMaxLevelByTime")
                Case LevelControl.CM_ByWeight
                    RemoveUnUsedRelatedTables("MinMaxLevelByTime", "MinMaxLevelDay")
                Case LevelControl.CM_ByFlexWeight
                    RemoveUnUsedRelatedTables("MinMaxLevelByTime", "MinMaxLevelDay")
            End Select

            ' Each remaining object is given the current mode, and the active object ends up as
            ' the last one in the list; if pruning left a single object, for example
            ' MinMaxLevelByTime in CM_ByTime, that object becomes active.
            For I = 0 To _RelatedObjects.Count - 1
                _ActiveMinMaxLevelObject = _RelatedObjects.Item(I)
                _ActiveMinMaxLevelObject.LevelControl = MinMaxLevel
            Next

            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Transmission is done by the active object alone, not by the base class.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        Return _ActiveMinMaxLevelObject.TransmitData(Primery, Secondery, offset)
    End Function

    ''' <summary>
    ''' Columns are added before rows, both sized by the active object.
    ''' </summary>
    Public Overrides Sub AddRowsAndColumnsToDatatable(ByRef dg_table As datagridTable)
        dg_table.AddColumns(_ActiveMinMaxLevelObject.TableTotalColumns)
        dg_table.AddRows(_ActiveMinMaxLevelObject.TableTotalRows)
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        _ActiveMinMaxLevelObject.CopyData(data_direction)
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return _ActiveMinMaxLevelObject.PrepareGridForDisplay(dg_display)
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        _ActiveMinMaxLevelObject.SetRowsAndColsNum()
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        _ActiveMinMaxLevelObject.ConvertDataFromStructureToDataTable(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        _ActiveMinMaxLevelObject.UpdateStruct(dg_table, dg_display)
    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        _ActiveMinMaxLevelObject.ValueValidation(row_num, col_num, dg_table)
    End Sub
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Return _ActiveMinMaxLevelObject.LoadChart(dg_table, file_path, form_title)
    End Function

End Class
