' Stands in front of one of several related level tables and forwards nearly every table operation
' to whichever one matches the controller's level control mode. ReadData reads through the base
' class, drops the related tables that do not fit the mode, then picks the active object from the
' rest by type name and takes its table name. Until a successful ReadData has set
' m_objActiveMinMaxLevelObject, the forwarded properties and methods have no object to call. Calls
' on the active object are late-bound because it is typed as Object.
Imports DalnoMex

Public Class MinMaxLevel : Inherits ControlMode
    ''' <summary>
    ''' This is the related table chosen in ReadData. It is typed Object, so member calls are
    ''' resolved at runtime by name.
    ''' </summary>
    Private m_objActiveMinMaxLevelObject As Object
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 43
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub
#Region "Table Properties"
    ''' <summary>
    ''' The size and header properties report the active object's values, not this class's own
    ''' fields.
    ''' </summary>
    Public Overrides ReadOnly Property TableTotalRows() As Integer
        Get
            Return m_objActiveMinMaxLevelObject.TableTotalRows
        End Get
    End Property
    Public Overrides ReadOnly Property TableTotalColumns() As Integer
        Get
            Return m_objActiveMinMaxLevelObject.TableTotalColumns
        End Get
    End Property
    Public Overrides ReadOnly Property ColumnsToDisplay() As Integer
        Get
            Return m_objActiveMinMaxLevelObject.ColumnsToDisplay
        End Get
    End Property
    Public Overrides ReadOnly Property ShowColumnsHeader() As Boolean
        Get
            Return m_objActiveMinMaxLevelObject.ShowColumnsHeader
        End Get
    End Property
    Public Overrides ReadOnly Property EnableColumnSorting() As Boolean
        Get
            Return m_objActiveMinMaxLevelObject.EnableColumnSorting
        End Get
    End Property
#End Region
#Region "Read And Send Data"
    Public Overloads Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
    Public Overloads Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        ' If the base read fails, nothing is copied or selected and False is returned.
        If MyBase.ReadData(Primery, Secondery, offset) Then
            ' Base CopyData is called directly because this class's own CopyData override needs
            ' the active object, which is not chosen yet.
            MyBase.CopyData(DataDirection.FromStructToGrid)
            ' The mode decides which related tables are removed before the selection loop.
            Select Case m_enumLevelControl
                Case DalnoMex.LevelControl.MinMaxLevelByTime
                    RemoveUnUsedRelatedTables({"MinMaxLevelDay", "MinMaxLevelWeight"})
                Case DalnoMex.LevelControl.MinMaxLevelDay
                    RemoveUnUsedRelatedTables({"MinMaxLevelByTime", "MinMaxLevelWeight"})
                Case DalnoMex.LevelControl.MinMaxLevelWeight
                    RemoveUnUsedRelatedTables({"MinMaxLevelByTime", "MinMaxLevelWeight"})
                    ' In weight mode the caption gets the PP_Soft text as a prefix.
                    m_strTableCaption = Language("PP_Soft") & " " & m_strTableCaption
            End Select
            ' The remaining objects are matched by runtime type name. If both a day object and a
            ' by-time object remain, the later one in the list wins, and only the day object is
            ' given a LevelControl value.
            For i As Integer = 0 To _RelatedObjects.Count - 1
                Select Case _RelatedObjects(i).GetType.Name
                    Case "MinMaxLevelDay"
                        m_objActiveMinMaxLevelObject = _RelatedObjects(i)
                        m_objActiveMinMaxLevelObject.LevelControl = MinMaxLevel
                    Case "MinMaxLevelByTime"
                        m_objActiveMinMaxLevelObject = _RelatedObjects(i)
                End Select
            Next
            ' The table name is taken from the active object, so this wrapper reports that table's
            ' name.
            Me.m_strTableName = m_objActiveMinMaxLevelObject.TableName
            Return True
        End If
        Return False
    End Function
    Public Overloads Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        ' Transmission goes straight to the active object, and the base transmit is not used.
        Return m_objActiveMinMaxLevelObject.TransmitData(Primery, Secondery, offset)
    End Function
#End Region
#Region "Add columns and rows"
    Public Overrides Sub AddRowsAndColumnsToDatatable(ByRef dg_table As datagridTable)
        ' The grid is sized from the active object's counts, not from this class's fields.
        dg_table.AddColumns(m_objActiveMinMaxLevelObject.TableTotalColumns)
        dg_table.AddRows(m_objActiveMinMaxLevelObject.TableTotalRows)
    End Sub
#End Region
#Region "Access to Table structure"
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        m_objActiveMinMaxLevelObject.CopyData(data_direction)
    End Sub
#End Region
#Region "Display data in grid"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return m_objActiveMinMaxLevelObject.PrepareGridForDisplay(dg_display)
    End Function
#End Region
#Region "All about the table size"
    Public Overrides Sub SetRowsAndColsNum()
        m_objActiveMinMaxLevelObject.SetRowsAndColsNum()
    End Sub
#End Region
#Region "Copy data from struct to grid and back"
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        m_objActiveMinMaxLevelObject.ConvertDataFromStructureToDataTable(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' AbortTransmit is not passed on, so the active object's call uses its own value for it.
        m_objActiveMinMaxLevelObject.UpdateStruct(dg_table, dg_display)
    End Sub
#End Region
#Region "Validate values before transmitting to controller"
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        m_objActiveMinMaxLevelObject.ValueValidation(row_num, col_num, dg_table)
    End Sub
#End Region
#Region "Chart Methods"
    Public Overloads Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Return m_objActiveMinMaxLevelObject.LoadChart(dg_table, file_path, form_title)
    End Function
#End Region


End Class
