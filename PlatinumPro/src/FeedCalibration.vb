' Defines the controller tables for feed, feed-line and water-meter calibration, plus a
' potentiometer table and a fixed-size nipple-flush record. Each table class converts between the
' controller buffer (conv_buf) and its private fields in CopyData, then moves those fields into
' grid cells in ConvertDataFromStructureToDataTable. The base class drives the order of calls, and
' sizing depends on it: device counts found in InitializeTable or CopyData feed SetRowsAndColsNum.
' Edited cells go through ValueValidation against help_array, the last accepted value of each
' cell.
Imports DalnoMex
Imports DevicesGroupsManager
Imports System.Math

#Region "Feed Calibration"
Public Class FeedCalibration
    Inherits cPlatinumProTable

    Public Sub New()
        ' Command 47 selects this table on the controller. The grid shape comes from the
        ' controller and the device count, not from constants.
        m_intTableCommandID = 47
        _ShowColumnsHeader = True
        m_boolShowVentPanel = True
        m_boolReadTableSizeFromController = True
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Memory versions 17 and later count silos by the Feed output group, and older ones by the
        ' Silo input group. NumOfSilos sizes the array, the grid and every CopyData loop.
        If m_intMemoryVersion >= 17 Then
            NumOfSilos = m_objDevicesGroupsManager.MaxDevicesInGroup("Feed", TypeOfIO.Output)
        Else
            NumOfSilos = m_objDevicesGroupsManager.MaxDevicesInGroup("Silo", TypeOfIO.Input)
        End If
        ' Gives one element per silo. With zero silos the upper bound is -1, so the array is empty
        ' and every loop over it runs no times.
        ReDim m_structFeedCalibration(NumOfSilos - 1)

        ' The vent panel is created and filled before the type check. On the Compact type it is
        ' then hidden and disposed again.
        m_structVentPanelProperties = New VentPanelProperties(0)
        SetVentPanelProperties()

        If m_enumPlatinumType = ePlatinumPro_Type.W_Platinum_Compact Then
            m_boolShowVentPanel = False
            Utilities.DisposeObject(m_structVentPanelProperties)
        End If

    End Sub

    ''' <summary>
    ''' System is an index into the method-name lists: 0 is pulse, 1 is time, and 2 is current
    ''' sense, which exists only on types other than Compact. Amount is the calibration factor.
    ''' </summary>
    Private Structure FeedCalibration_Struct
        Public System As Byte
        Public Amount As Single
    End Structure

    Private m_structFeedCalibration() As FeedCalibration_Struct
    Private NumOfSilos As Byte
    ''' <summary>
    ''' Every ElementConverterA call shares CopyDataA in sequence, so the order of calls here fixes
    ''' the byte layout of each row.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim RowHolder As Integer

        ' Takes the third byte of each row. It is held in a local that starts at 0 and is never
        ' stored in the struct.
        Dim tempEnableData As Byte = Nothing

        Dim CopyDataA As Integer = 1

        Select Case Table_Version
            ' Version 1 lays out each row as System, spare byte, Amount.
            Case 1
                For RowHolder = 0 To NumOfSilos - 1
                    ElementConverterA(conv_buf, m_structFeedCalibration(RowHolder).System, data_direction, CopyDataA)
                    ElementConverterA(conv_buf, tempEnableData, data_direction, CopyDataA)
                    ElementConverterA(conv_buf, m_structFeedCalibration(RowHolder).Amount, data_direction, CopyDataA)
                Next
            ' Version 2 and every later version use the same order: Amount, System, spare byte.
            Case 2
                For RowHolder = 0 To NumOfSilos - 1
                    ElementConverterA(conv_buf, m_structFeedCalibration(RowHolder).Amount, data_direction, CopyDataA)
                    ElementConverterA(conv_buf, m_structFeedCalibration(RowHolder).System, data_direction, CopyDataA)
                    ElementConverterA(conv_buf, tempEnableData, data_direction, CopyDataA)
                Next
            Case Else
                For RowHolder = 0 To NumOfSilos - 1
                    ElementConverterA(conv_buf, m_structFeedCalibration(RowHolder).Amount, data_direction, CopyDataA)
                    ElementConverterA(conv_buf, m_structFeedCalibration(RowHolder).System, data_direction, CopyDataA)
                    ElementConverterA(conv_buf, tempEnableData, data_direction, CopyDataA)
                Next
        End Select

    End Sub

    ''' <summary>
    ''' The grid is transposed, with one column per silo. Row 0 holds the method name and row 1 the
    ''' factor. Column 0 holds the labels, so silo index i is shown in column i + 1.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim RowHolder As Integer = 0
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Feed")
        For RowHolder = 1 To NumOfSilos
            dg_display.ColumnAlignment(RowHolder) = DataGridViewContentAlignment.MiddleCenter

            dg_display.TheDataGrid.Columns(RowHolder).HeaderText = RowHolder

            ' Shows three decimals only for the factor row of each silo column.
            dg_display.CellFormat(1, RowHolder) = "{0:0.000}"
        Next

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        Return True
    End Function
    ''' <summary>
    ''' Formats a vertical layout where values sit in column 1. Rows 2 and 3 always get three
    ''' decimals except on Compact. For table version 3 and later, rows 4 through NumOfSilos - 1 do
    ''' too; with 6 silos these are rows 4 and 5. With 4 or fewer silos that loop does nothing.
    ''' </summary>
    Private Function DisplayDataGridVer(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.TheDataGrid.Columns(1).HeaderText = ""

        If m_enumPlatinumType <> ePlatinumPro_Type.W_Platinum_Compact Then
            dg_display.CellFormat(2, 1) = "{0:0.000}"
            dg_display.CellFormat(3, 1) = "{0:0.000}"
            If Table_Version >= 3 Then
                For index As Byte = 4 To NumOfSilos - 1
                    dg_display.CellFormat(index, 1) = "{0:0.000}"
                Next
            End If
        End If

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        Return True
    End Function
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim RowHolder As Integer = 0

        ' The list position must match the System code. System must stay within the list after the
        ' Compact removal, because List indexing throws for an index out of range.
        Dim FeedText As New List(Of String)(New String() {Language("PP_Pulse"), Language("PP_Time"), Language("RelayCardTypeNames_CURRENT_SENSE")})
        If m_enumPlatinumType = ePlatinumPro_Type.W_Platinum_Compact Then
            ' Removes the entry by its translated text, which leaves only pulse and time on
            ' Compact.
            FeedText.Remove(Language("RelayCardTypeNames_CURRENT_SENSE"))
        End If

        dg_table.Item(0, 0) = Language("PP_Method")
        dg_table.Item(1, 0) = Language("PP_Factor")

        ' Column RowHolder shows silo RowHolder - 1. For example, column 3 shows array element 2.
        For RowHolder = 1 To NumOfSilos
            dg_table.Item(0, RowHolder) = FeedText.Item(m_structFeedCalibration(RowHolder - 1).System)
            dg_table.Item(1, RowHolder) = WeightToViewNoFormat(m_structFeedCalibration(RowHolder - 1).Amount)
        Next

    End Sub
    ''' <summary>
    ''' Fills a vertical two-feed layout. Rows 0 and 1 carry the method of feeds 1 and 2, and rows 2
    ''' and 3 carry their factors. It needs at least two array elements, and System must be 0 or 1
    ''' for this two-entry list.
    ''' </summary>
    Private Sub UpdateDataGrid(ByRef dg_table As datagridTable)
        Dim FeedText() = {
            Language("PP_Pulse"),
              Language("PP_Time")
             }
        dg_table.AddData(Language("PP_Feed") & " 1 " & Language("PP_CountMethod"), 0, 0)
        dg_table.AddData(Language("PP_Feed") & " 2 " & Language("PP_CountMethod"), 1, 0)

        ' The label of the factor row depends on the method: System 0 takes the FeedWater3 text,
        ' and any other value takes FeedWater4.
        If m_structFeedCalibration(0).System = 0 Then
            dg_table.AddData(Language("PP_Feed") & " 1 - " & Language("PP_Service_FeedWater3"), 2, 0)
        Else
            dg_table.AddData(Language("PP_Feed") & " 1 - " & Language("PP_Service_FeedWater4"), 2, 0)
        End If

        If m_structFeedCalibration(1).System = 0 Then
            dg_table.AddData(Language("PP_Feed") & " 2 - " & Language("PP_Service_FeedWater3"), 3, 0)
        Else
            dg_table.AddData(Language("PP_Feed") & " 2 - " & Language("PP_Service_FeedWater4"), 3, 0)
        End If

        dg_table.Item(0, 1) = FeedText(m_structFeedCalibration(0).System)
        dg_table.Item(1, 1) = FeedText(m_structFeedCalibration(1).System)

        If m_enumPlatinumType <> ePlatinumPro_Type.W_Platinum_Compact Then
            dg_table.Item(2, 1) = WeightToViewNoFormat(m_structFeedCalibration(0).Amount)
            dg_table.Item(3, 1) = WeightToViewNoFormat(m_structFeedCalibration(1).Amount)
        End If

        ' Seeds help_array with the values just shown, so a rejected edit can fall back to them.
        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 2
        ' There are two rows (method and factor) and one column per silo plus the label column.
        ' For example, 4 silos give 5 columns.
        m_intTableTotalColumns = NumOfSilos + 1
    End Sub
    Protected Overrides Sub SetVentPanelProperties()
        m_structVentPanelProperties.CycleHelperStrings.Clear()
        m_structVentPanelProperties.ShowInfoHelper = True
        m_structVentPanelProperties.InfoHelperString = Language("PP_FeedCalibrationLowerTextRow1") & vbNewLine & Language("PP_FeedCalibrationLowerTextRow2") & vbNewLine & Language("PP_FeedCalibrationLowerTextRow3") & vbNewLine

    End Sub
    ''' <summary>
    ''' Cells in rows 0 (Type) and 1 (Factor) are passed over untouched. Only rows 2 and 3 are
    ''' checked, and both are bounded to 0..999. Any other row would keep MinVal = MaxVal = 0, so
    ''' only 0 could pass there.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim MinVal = 0
        Dim MaxVal = 0
        Dim Val = dg_table.Item(row_num, col_num)
        If Not (row_num = enumFeedRows.Type Or row_num = enumFeedRows.Factor) Then

            ' An empty, invalid or out-of-range entry is replaced with the help_array value. An
            ' accepted entry becomes the new help_array value.
            If Val.ToString = "" Then
                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

            If Not (Utilities.CheckMinus(Val) = True And IsNumeric(Val)) Then
                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

            Select Case row_num
                Case 2 To 3
                    MinVal = 0
                    MaxVal = 999
            End Select

            If Not Utilities.CheckMinMaxValue(Val, MinVal, MaxVal) Then
                ShowMinMaxMsg(Language("PB_Message5"), MinVal, MaxVal)
                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            Else
                help_array(row_num, col_num) = Val
            End If

        End If

    End Sub

    ''' <summary>
    ''' These values match the grid row indexes used by ValueValidation.
    ''' </summary>
    Private Enum enumFeedRows
        Type = 0
        Factor = 1
        NA1 = 2
        NA2 = 3
    End Enum

End Class
#End Region

#Region "FeedLine Calibration"
Public Class FeedLineCalibration
    Inherits cPlatinumProTable


    Public Sub New()
        ' Command 235. The table is a fixed 4 x 2 grid, so it does not read its size from the
        ' controller.
        m_intTableCommandID = 235
        _ShowColumnsHeader = True
    End Sub

    Private Structure FeedLineCalibration_Struct
        Public FeedUp1 As Int16
        Public FeedDown1 As Int16
        Public FeedUp2 As Int16
        Public FeedDown2 As Int16
    End Structure

    Private m_structFeedCalibration As FeedLineCalibration_Struct

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim CopyDataA As Integer = 1

        ElementConverterA(conv_buf, m_structFeedCalibration.FeedUp1, data_direction, CopyDataA)
        ElementConverterA(conv_buf, m_structFeedCalibration.FeedDown1, data_direction, CopyDataA)
        ElementConverterA(conv_buf, m_structFeedCalibration.FeedUp2, data_direction, CopyDataA)
        ElementConverterA(conv_buf, m_structFeedCalibration.FeedDown2, data_direction, CopyDataA)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Dim RowHolder As Integer = 0

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_FeedLine_Header0")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_FeedLine_Header1")

        ' Uses m_intTableTotalRows, so SetRowsAndColsNum must already have set it to 4. Values are
        ' shown as whole numbers.
        For RowHolder = 0 To m_intTableTotalRows - 1
            dg_display.CellFormat(RowHolder, 1) = "{0:0}"
        Next

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        Return True
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        dg_table.Item(0, 0) = Language("PP_FeedLine_1")
        dg_table.Item(1, 0) = Language("PP_FeedLine_2")
        dg_table.Item(2, 0) = Language("PP_FeedLine_3")
        dg_table.Item(3, 0) = Language("PP_FeedLine_4")

        ' Row order follows the struct order, and UpdateStruct reads back the same cells.
        dg_table.Item(0, 1) = m_structFeedCalibration.FeedUp1
        dg_table.Item(1, 1) = m_structFeedCalibration.FeedDown1
        dg_table.Item(2, 1) = m_structFeedCalibration.FeedUp2
        dg_table.Item(3, 1) = m_structFeedCalibration.FeedDown2


        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        ' Each cell value is converted implicitly to Int16. The 0..999 limit in ValueValidation
        ' keeps accepted values within that range.
        m_structFeedCalibration.FeedUp1 = dg_table.Item(0, 1)
        m_structFeedCalibration.FeedDown1 = dg_table.Item(1, 1)
        m_structFeedCalibration.FeedUp2 = dg_table.Item(2, 1)
        m_structFeedCalibration.FeedDown2 = dg_table.Item(3, 1)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 4
        m_intTableTotalColumns = 2
    End Sub

    ''' <summary>
    ''' Every cell gets the same 0..999 bound, because there is a single value column. A rejected
    ''' entry falls back to help_array.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim MinVal = 0
        Dim MaxVal = 0
        Dim Val = dg_table.Item(row_num, col_num)

        If Val.ToString = "" Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        If Not (Utilities.CheckMinus(Val) = True And IsNumeric(Val)) Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If


        MinVal = 0
        MaxVal = 999


        If Not Utilities.CheckMinMaxValue(Val, MinVal, MaxVal) Then
            ShowMinMaxMsg(Language("PB_Message5"), MinVal, MaxVal)
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        Else
            help_array(row_num, col_num) = Val
        End If

    End Sub

End Class
#End Region

#Region "Water Calibration"
Public Class WaterCalibration
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Holds one factor per water meter, in meter order. The cool pad and fogger factors follow as
    ''' two separate Single fields.
    ''' </summary>
    Private m_listWaterCalib As New List(Of Single)
    Private m_intWaterCalib_Cool As Single
    Private m_intWaterCalib_Fogger As Single
    Private m_intMaxWaterMeterInGroup As Int16
    Public Sub New()
        m_intTableCommandID = 48
        _ShowColumnsHeader = False
        m_boolReadTableSizeFromController = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim tempWaterCalib As Single
        Dim RowsHolder As Integer = 0
        Dim CopyDataC As Integer = 1

        ' The meter count is looked up again on every call, and the list is rebuilt from scratch.
        ' SetRowsAndColsNum and the conversion to the table both rely on CopyData having run
        ' first.
        m_intMaxWaterMeterInGroup = m_objDevicesGroupsManager.MaxDevicesInGroup("WaterMeter", TypeOfIO.Input)

        m_listWaterCalib.Clear()
        ' Buffer layout: one Single per meter, then cool pad, then fogger.
        For RowsHolder = 0 To m_intMaxWaterMeterInGroup - 1
            ElementConverterA(conv_buf, tempWaterCalib, data_direction, CopyDataC)
            m_listWaterCalib.Add(tempWaterCalib)
        Next
        ElementConverterA(conv_buf, m_intWaterCalib_Cool, data_direction, CopyDataC)
        ElementConverterA(conv_buf, m_intWaterCalib_Fogger, data_direction, CopyDataC)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean


        ' The whole grid is read-only, so ValueValidation is never reached for this table.
        dg_display.TheDataGrid.ReadOnly = True

        Return DisplayDataGridVer(dg_display)

    End Function

    Private Function DisplayDataGridVer(ByRef dg_display As datagridDisplay) As Boolean


        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.TheDataGrid.Columns(1).HeaderText = ""

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        For RowHolder As Integer = 0 To m_intTableTotalRows - 1
            dg_display.CellFormat(RowHolder, 1) = "{0:0.000}"
        Next

        dg_display.TheDataGrid.Columns(0).ReadOnly = True


        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' One row per meter plus the cool pad and fogger rows. For example, 3 meters give 5 rows:
        ' rows 0 to 2 for the meters, row 3 for the cool pad and row 4 for the fogger.
        m_intTableTotalRows = m_intMaxWaterMeterInGroup + 2
        m_intTableTotalColumns = 2
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim RowHolder As Integer

        For RowHolder = 0 To m_intMaxWaterMeterInGroup - 1
            dg_table.Item(RowHolder, 0) = Language("PP_service_Water_Com") & " " & (RowHolder + 1) & " - " & Language("PP_service_Water_PerPulse_Com")
        Next
        ' After the loop, RowHolder is one past the last meter (equal to the meter count, or 0
        ' with no meters), so the cool pad row comes right after the meters.
        dg_table.Item(RowHolder, 0) = Language("PP_service_Water_CoolPad_Com") & " - " & Language("PP_service_Water_PerPulse_Com")
        RowHolder += 1
        dg_table.Item(RowHolder, 0) = Language("PP_service_Water_Fogger_Com") & " - " & Language("PP_service_Water_PerPulse_Com")
        For RowHolder = 0 To m_listWaterCalib.Count - 1
            dg_table.Item(RowHolder, 1) = m_listWaterCalib(RowHolder)
        Next
        ' The list count equals the meter count after CopyData, so these land in the same two rows
        ' as their labels.
        dg_table.Item(RowHolder, 1) = m_intWaterCalib_Cool
        RowHolder += 1
        dg_table.Item(RowHolder, 1) = m_intWaterCalib_Fogger

        UpdateHelpArray(dg_table)
    End Sub

End Class
#End Region

#Region "Potentiometer Calibration"
Public Class PotentiometerCalibration
    Inherits cPlatinumProTable

    Public Sub New()
        ' Shares command ID 48 with WaterCalibration and overrides nothing but the constructor.
        m_intTableCommandID = 48
        _ShowColumnsHeader = False
    End Sub

End Class
#End Region

#Region "Nipple Flushing"

Friend Structure NippleFlush_Struct

    ''' <summary>
    ''' VBFixedArray(19) gives 20 elements, indexes 0 to 19, for file-record I/O that uses fixed
    ''' sizes. The arrays themselves stay Nothing until Initialize runs.
    ''' </summary>
    <VBFixedArray(19)> Dim From_T() As Int16
    <VBFixedArray(19)> Dim On_T() As Byte
    <VBFixedArray(19)> Dim Status() As Byte

    ''' <summary>
    ''' Must be called before any element is used. Each ReDim allocates 20 elements, which matches
    ''' the declared fixed size.
    ''' </summary>
    Public Sub Initialize()
        ReDim From_T(19)
        ReDim On_T(19)
        ReDim Status(19)
    End Sub

End Structure


#End Region
