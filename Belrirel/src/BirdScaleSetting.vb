' Wraps a bird scale settings table that, after a read, chooses one of two mode tables, sexed or
' mixed, and forwards all table work to it. ReadData must succeed first: it reads and unpacks the
' base data, prunes the related tables with the mode table name matching ScaleMode, selects that
' mode, passes it the ScaleReference and ScaleTimes objects and initializes it. Every other
' override then calls straight through to the active mode, so calling one before a successful
' ReadData fails on an unset reference.
Imports DalnoMex

Public Class BirdScaleSetting
    Inherits ScaleGeneralSetting
    ''' <summary>
    ''' Declared without a type, so it is Object and every call through it is late-bound; it stays
    ''' Nothing until ReadData sets it.
    ''' </summary>
    Private _ActiveScaleSettingMode
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 133

        _ShowColumnsHeader = False
        enable_send_to = False  'send to unit not supported
    End Sub

    ''' <summary>
    ''' Size and header values come from the active mode, so the header flag set in the constructor
    ''' is not what callers read.
    ''' </summary>
    Public Overrides ReadOnly Property TableTotalRows() As Integer
        Get
            Return _ActiveScaleSettingMode.TableTotalRows
        End Get
    End Property
    Public Overrides ReadOnly Property TableTotalColumns() As Integer
        Get
            Return _ActiveScaleSettingMode.TableTotalColumns
        End Get
    End Property
    Public Overrides ReadOnly Property ColumnsToDisplay() As Integer
        Get
            Return _ActiveScaleSettingMode.ColumnsToDisplay
        End Get
    End Property
    Public Overrides ReadOnly Property ShowColumnsHeader() As Boolean
        Get
            Return _ActiveScaleSettingMode.ShowColumnsHeader
        End Get
    End Property
    Public Overrides ReadOnly Property EnableColumnSorting() As Boolean
        Get
            Return _ActiveScaleSettingMode.EnableColumnSorting
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        ' Unpacking uses the base CopyData, not the override below, since the override forwards to
        ' a mode that is not chosen yet.
        If MyBase.ReadData(Primery, Secondery, offset) Then
            MyBase.CopyData(DataDirection.Read)
            'open relevnt Table
            If Me.ScaleMode = ScaleMode.Sexed Then
                RemoveUnUsedRelatedTables("BirdScaleSetting_SEXED")
            Else
                RemoveUnUsedRelatedTables("BirdScaleSetting_MIXED")
            End If

            ' If several mode tables remain in the list, the last one found wins.
            For i = 0 To _RelatedObjects.Count - 1
                Select Case _RelatedObjects(i).GetType.Name
                    Case "BirdScaleSetting_SEXED"
                        _ActiveScaleSettingMode = _RelatedObjects(i)
                    Case "BirdScaleSetting_MIXED"
                        _ActiveScaleSettingMode = _RelatedObjects(i)
                End Select
            Next

            ' Only after the mode is chosen can the shared ScaleReference and ScaleTimes objects
            ' be appended to its own list, where its InitializeTable finds them by type name.
            For i = 0 To _RelatedObjects.Count - 1
                Select Case _RelatedObjects(i).GetType.Name
                    Case "ScaleReference"
                        _ActiveScaleSettingMode.RelatedObjects.add(_RelatedObjects(i))
                    Case "ScaleTimes"
                        _ActiveScaleSettingMode.RelatedObjects.add(_RelatedObjects(i))
                End Select
            Next

            m_strTableCaption = _ActiveScaleSettingMode.tablename
            _ActiveScaleSettingMode.InitializeTable(Nothing, _ActiveScaleSettingMode.RelatedObjects)
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        ' For the sexed mode this also sends ScaleReference and ScaleTimes after its own data.
        Return _ActiveScaleSettingMode.TransmitData(Primery, Secondery, offset)
    End Function
    Public Overrides Sub AddRowsAndColumnsToDatatable(ByRef dg_table As DalnoMex.datagridTable)
        ' Counts come from the active mode, so its SetRowsAndColsNum must run first; the sexed
        ' mode at version 6 gives 2 columns and 6 rows.
        dg_table.AddColumns(_ActiveScaleSettingMode.TableTotalColumns)
        dg_table.AddRows(_ActiveScaleSettingMode.TableTotalRows)
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        _ActiveScaleSettingMode.CopyData(data_direction)
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Return _ActiveScaleSettingMode.PrepareGridForDisplay(dg_display)
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        _ActiveScaleSettingMode.SetRowsAndColsNum()
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        _ActiveScaleSettingMode.ConvertDataFromStructureToDataTable(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        _ActiveScaleSettingMode.UpdateStruct(dg_table, dg_display, AbortTransmit)
    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        _ActiveScaleSettingMode.ValueValidation(row_num, col_num, dg_table)
    End Sub
    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Return _ActiveScaleSettingMode.LoadChart(dg_table, file_path, form_title)
    End Function

End Class
