
''' <summary>
''' System parameters of the 4.03 controllers: one grid over the system sub-tables (the Sys_*
''' related objects), each read and sent as its own table. The precision and standard layouts are
''' written by UpdateDataGridPrecision / UpdateDataGridVerStandard and read back by
''' UpdateStructPrecision / UpdateStructStandard, which each controller version overrides.
''' </summary>
Public Class SystemParameters
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' Typed handles on the individual sub-tables. The shown methods reach the sub-tables only
    ''' through _RelatedObjects, in its list order.
    ''' </summary>
    Protected m_objSys_Temp_Curve As Sys_Temp_Curve
    Protected m_objSys_RadiantHeaters As Ralsator.Sys_RadiantHeaters
    Protected m_objSys_VentilationLevels As Ralsator.Sys_VentilationLevels
    Protected m_objSys_StirFan As Ralsator.Sys_StirFan
    Protected m_objSys_StaticPressure As Sys_StaticPressure
    Protected m_objSys_CoolPad As Ralsator.Sys_CoolPad
    Protected m_objSys_Foggers As Ralsator.Sys_Foggers
    Protected m_objSys_Humidity As Ralsator.Sys_Humidity
    Protected m_objSys_SoftMinMaxLevel As Ralsator.Sys_SoftMinMaxLevel
    Protected m_objSys_VentAndCurtainLevels As Sys_VentAndCurtainLevels
    Protected m_objFeedQuantityUpdate As Ralsator.FeedQuantityUpdate
    Protected m_objActiveSilo As Ralsator.ActiveSilo
    Protected m_objSys_EmergencySet As Ralsator.Sys_EmergencySet
    Protected m_objSys_Alarm_Setting As Ralsator.Sys_Alarm_Setting
    Protected m_objSys_MinimumVentTimer As Ralsator.Sys_MinimumVentTimer
    Protected m_objSys_CO2 As Sys_CO2
    Protected m_objSys_WaterAndFeed As Sys_WaterAndFeed

    ''' <summary>Feed bins, indexing FeedQuantityUpdate.Quantity.</summary>
    Protected Enum FeedInvBin
        ''' <summary>
        ''' FeedBin1 is 0, so each name is a zero-based index.
        ''' </summary>
        FeedBin1
        FeedBin2
        FeedBin3
        FeedBin4
    End Enum

    ''' <summary>
    ''' combo_rows, header_rows_list and Decimal_rows are emptied before each layout is built and
    ''' are refilled by it.
    ''' </summary>
    Protected combo_rows As New List(Of Object)
    Protected header_rows_list As New List(Of Integer)
    Protected Decimal_rows As New List(Of Object)
    Protected m_strListActiveFeeder As New List(Of String)
    ''' <summary>
    ''' Entries 0, 1 and 2 are the outside, inside and attic texts in upper case.
    ''' </summary>
    Protected m_listStrInOutAtticText As New List(Of String)

    Public Sub New()
        ' No header row; the layouts put their own headings into the rows.
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_listStrInOutAtticText.AddRange({Language("PP_Out").ToString.ToUpper, Language("PP_Inside").ToString.ToUpper, Language("PP_Attic").ToString.ToUpper})
    End Sub

    ''' <summary>The values live in the sub-tables: each is read and unpacked in turn.</summary>
    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        ' The IDs are stored so that ReadRelatedTables reads each sub-table from this controller;
        ' offset is not used.
        m_intControllerID = Primary
        curr_secondery = Secondery
        Return ReadRelatedTables()
    End Function

    ''' <summary>Packs and sends every sub-table; False when one of them fails.</summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        ' Each sub-table is packed and then sent with the same IDs. A failure is logged and the
        ' loop continues, so later tables are still sent, and the result is False if any of them
        ' failed.
        Dim bRes As Boolean = True
        m_intControllerID = Primery
        For Each objTable As SolnoLio.cTable In _RelatedObjects
            objTable.CopyData(DataDirection.DATA_TO_CONTROLLER)
            If Not objTable.TransmitData(Primery, Secondery, offset) Then
                Utilities.WriteErrorToFile("SystemParameters", "TransmitData", Primery, 0, "Failed To Transmit table: " & objTable.GetType.Name)
                bRes = False
            End If
        Next
        Return bRes
    End Function

    ''' <summary>Each sub-table holds its own buffer.</summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Delegation only: this table has no buffer of its own.
        For Each objTable As SolnoLio.cTable In _RelatedObjects
            objTable.CopyData(data_direction)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Rows start at 0 and are counted after a layout fills the grid. Four columns exist, but
        ' only two are shown.
        m_intTableTotalRows = 0
        m_intTableTotalColumns = 4
        m_intNumberOFColumnsToDisplay = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        header_rows_list.Clear()
        combo_rows.Clear()
        Decimal_rows.Clear()
        ' The vent mode picks the layout. UpdateStruct tests the same mode, so the mode must not
        ' change between showing the grid and reading it back, or the rows would be read with the
        ' other layout.
        If m_enumVentMode = DalnoMex.VentMode.PRECISION Then
            UpdateDataGridPrecision(dg_table)
        Else
            UpdateDataGridVerStandard(dg_table)
        End If
        ' The layouts add their rows one by one.
        m_intTableTotalRows = dg_table.GetDataTable.Rows.Count
        ' The grid is snapshot into help_array only after its row count is known, for use by
        ' ValueValidation.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If m_enumVentMode = DalnoMex.VentMode.PRECISION Then
            UpdateStructPrecision(dg_table, dg_display)
        Else
            UpdateStructStandard(dg_table, dg_display)
        End If
    End Sub

    ''' <summary>Only numbers are taken; anything else goes back to the shown value.</summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If IsNumeric(dg_table(row_num, col_num)) Then
            help_array(row_num, col_num) = dg_table(row_num, col_num)
        Else
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        End If
    End Sub

    ''' <summary>
    ''' The base layouts add no rows. A version that overrides none of these four shows an empty
    ''' grid and writes nothing back.
    ''' </summary>
    Public Overridable Sub UpdateDataGridPrecision(ByRef dg_table As datagridTable)
    End Sub

    Public Overridable Sub UpdateDataGridVerStandard(ByRef dg_table As datagridTable)
    End Sub

    Public Overridable Sub UpdateStructPrecision(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
    End Sub

    Public Overridable Sub UpdateStructStandard(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
    End Sub

End Class
