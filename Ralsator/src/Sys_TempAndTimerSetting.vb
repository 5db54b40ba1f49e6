' Presents one combined settings grid whose values belong to four other tables (temperature curve,
' ventilation levels, stir fan and radiant heaters); it holds no data of its own. InitializeTable
' finds those tables among the related objects. ConvertDataFromStructureToDataTable fills the grid
' from their structures, ValueValidation checks each edit, and UpdateStruct writes accepted values
' back. TransmitData then has each owning table serialize and send its own data. Rows 7 to 9 exist
' only when CheckRadiant finds a radiant relay in the layout, so every grid method repeats that
' check.
Imports SolnoLio
Imports System.Runtime.InteropServices
Imports DalnoMex

Public Class Sys_TempAndTimerSetting
    Inherits cPlatinumTable

    Private _Sys_RadiantHeaters As Sys_RadiantHeaters
    Private _Sys_VentilationLevels As Sys_VentilationLevels
    Private _Sys_StirFan As Sys_StirFan
    Private _Sys_Temp_Curve As Sys_Temp_Curve

    Public Sub New()
        _ShowColumnsHeader = False
        m_strTableName = ""
        _RelaysLayout = RelaysLayout
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Related objects are matched by runtime type name, so a subclass of one of these tables
        ' is not recognised, and unmatched objects are ignored.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name

                Case "Sys_VentilationLevels"
                    _Sys_VentilationLevels = CType(_RelatedObjects(i), Sys_VentilationLevels)
                Case "Sys_Temp_Curve"
                    _Sys_Temp_Curve = CType(_RelatedObjects(i), Sys_Temp_Curve)
                Case "Sys_StirFan"
                    _Sys_StirFan = CType(_RelatedObjects(i), Sys_StirFan)
                Case "Sys_RadiantHeaters"
                    _Sys_RadiantHeaters = CType(_RelatedObjects(i), Sys_RadiantHeaters)
            End Select
        Next
        ' The temperature curve and radiant heaters tables must be among the related objects,
        ' because these lines read from them without a null check.
        _RelaysLayout = _Sys_Temp_Curve.RelaysLayout
        Language = _Sys_RadiantHeaters.LangCollection
        TemperatureUnit = _Sys_RadiantHeaters.TemperatureUnit
    End Sub
    ''' <summary>
    ''' Nothing is read here; only the addresses are stored, since the values live in the related
    ''' tables, which read their own data.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        m_intControllerID = Primery
        curr_secondery = Secondery
        Return True
    End Function

    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal bytes_to_read As UShort, ByVal offset As UShort) As Boolean
        m_intControllerID = Primery
        curr_secondery = Secondery
        Return True
    End Function
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean

        ' Each owning table first serializes its structure, which UpdateStruct may have changed,
        ' into its buffer, and the sends below depend on that.
        _Sys_RadiantHeaters.CopyData(DataDirection.ToDataTable)
        _Sys_VentilationLevels.CopyData(DataDirection.ToDataTable)
        _Sys_StirFan.CopyData(DataDirection.ToDataTable)
        _Sys_Temp_Curve.CopyData(DataDirection.ToDataTable)


        ' Tables are sent in this order and the first failure stops the rest, so tables already
        ' sent keep their new values.
        If _Sys_RadiantHeaters.TransmitData(Primery, Secondery, offset) = False Then
            Return False
        End If
        If _Sys_VentilationLevels.TransmitData(Primery, Secondery, offset) = False Then
            Return False
        End If
        If _Sys_StirFan.TransmitData(Primery, Secondery, offset) = False Then
            Return False
        End If
        If _Sys_Temp_Curve.TransmitData(Primery, Secondery, offset) = False Then
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Empty because this table has no buffer of its own; TransmitData calls CopyData on each
    ''' related table instead.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

    End Sub
    '**************************************************************************
    ' Name: PrepareGridForDisplay
    ' Description: The function prepares column and row layout of the table
    '***************************************************************************
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        ' Row 6 is the stir flag choice; its entries are the PP_Stop_Cont0 and PP_Stop_Cont1
        ' texts, the same keys ConvertDataFromStructureToDataTable builds from StirFlag.
        dg_display.CellPresentation(6, 1) = New DataGridViewComboBoxCell

        dg_display.ComboCellList(6, 1) = Language("PP_Stop_Cont0")
        dg_display.ComboCellList(6, 1) = Language("PP_Stop_Cont1")

        ' Rows 3 and 7 are headings: their value cells are left empty and UpdateStruct skips them.
        dg_display.SetRowAsHeader(3, 0)

        dg_display.CellFormat(2, 1) = "{0:0.0}"
        If CheckRadiant() Then
            dg_display.SetRowAsHeader(7, 0)
            dg_display.CellFormat(8, 1) = "{0:0.0}"
        End If

        Return True
    End Function

    '**************************************************************************
    ' Name: SetRowsAndColsNum
    ' Description: The function that sets number of rows and columns of the table.
    '***************************************************************************
    Public Overrides Sub SetRowsAndColsNum()
        ' Rows 0 to 6 are always shown; the radiant heading, high radiant diff and ignition time
        ' rows are added only when a radiant relay is configured.
        m_intTableTotalColumns = 2
        If CheckRadiant() Then
            m_intTableTotalRows = 10
        Else
            m_intTableTotalRows = 7
        End If
        
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        For row As Integer = 0 To m_intTableTotalRows - 1

            ' Labels come from consecutive language keys offset by 21, e.g. row 0 uses
            ' PP_S_Set_Points21 and row 9 uses PP_S_Set_Points30.
            dg_table(row, 0) = Language(CStr("PP_S_Set_Points" & CStr(row + 21)))
        Next
        dg_table(0, 1) = _Sys_Temp_Curve.SysTempCurve.Min_Tun_Fan_On
        dg_table(1, 1) = _Sys_VentilationLevels.SysVentLevels.Tunnel_Exit_Delay
        dg_table(2, 1) = DiffToView(_Sys_Temp_Curve.SysTempCurve.Non_Brood_diff)
        dg_table(3, 1) = ""
        dg_table(4, 1) = _Sys_StirFan.stir_fan.Stir_Dev
        dg_table(5, 1) = _Sys_StirFan.stir_fan.stir_Duration
        dg_table(6, 1) = Language(CStr("PP_Stop_Cont" & _Sys_StirFan.stir_fan.StirFlag))
        If CheckRadiant() Then
            dg_table(7, 1) = ""
            dg_table(8, 1) = DiffToView(_Sys_RadiantHeaters.rad.High_Rad_Diff)
            dg_table(9, 1) = _Sys_RadiantHeaters.rad.Ignition_Rad_Time
        End If
        ' Snapshots the loaded values so ValueValidation can restore a cell after a rejected edit.
        UpdateHelpArray(dg_table)
    End Sub
  
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Writes only into the related tables' in-memory structures; nothing is sent until
        ' TransmitData. The stir flag below is read from dg_display, not dg_table.
        _Sys_Temp_Curve.SysTempCurve.Min_Tun_Fan_On = dg_table(0, 1)
        _Sys_VentilationLevels.SysVentLevels.Tunnel_Exit_Delay = dg_table(1, 1)
        _Sys_Temp_Curve.SysTempCurve.Non_Brood_diff = DiffToTransmit(dg_table(2, 1))

        _Sys_StirFan.stir_fan.Stir_Dev = dg_table(4, 1)
        _Sys_StirFan.stir_fan.stir_Duration = dg_table(5, 1)
        _Sys_StirFan.stir_fan.StirFlag = dg_display(6, 1)

        If CheckRadiant() Then
            _Sys_RadiantHeaters.rad.High_Rad_Diff = DiffToTransmit(dg_table(8, 1))
            _Sys_RadiantHeaters.rad.Ignition_Rad_Time = dg_table(9, 1)
        End If


    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim Cell_Min As Object = 0
        Dim Cell_Max As Object = 0
        Dim CellValue As Object = dg_table(row_num, col_num)
        If row_num = 6 Then
            Exit Sub
        End If

        ' Empty or non-numeric input is replaced by the last accepted value from help_array
        ' without a message.
        If CellValue.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        If CheckMinus(CellValue) = False Or IsNumeric(CellValue) = False Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If


        ' Rows with no case here (the headings) keep the 0 to 0 range. The difference limits go
        ' through DiffToView, the same conversion used to display those cells.
        Select Case row_num
            Case 0

                Cell_Max = CInt(60)
                Cell_Min = 0


            Case 1
                Cell_Max = CInt(300)
                Cell_Min = 1
            Case 2
                Cell_Max = DiffToView(10.0)
                Cell_Min = DiffToView(-55.5)
            Case 4
                Cell_Max = CInt(999)
                Cell_Min = CInt(-999)
            Case 5
                Cell_Max = CInt(999)
                Cell_Min = 0

            Case 8
                Cell_Max = DiffToView(10)
                Cell_Min = CInt(0)
            Case 9
                Cell_Max = CInt(240)
                Cell_Min = CInt(0)
        End Select

        ' Example: entering 400 in row 1 exceeds 300, so the 1 to 300 message shows and the cell
        ' reverts; a value that passes becomes the new revert value.
        If CheckMinMaxValue(CellValue, Cell_Min, Cell_Max) = False Then
            ShowMinMaxMsg(Language("PP_Message5"), Cell_Min, Cell_Max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        Else
            help_array(row_num, col_num) = CellValue
        End If
    End Sub
    Private Function CheckRadiant() As Boolean

        ' Scans relay values from RADIANT1LOW up to 64 and stops at the first one found in
        ' _RelaysLayout. Utilities.SearchedValue is set before each Array.Exists call for the
        ' FindItemInArray predicate to use.
        For i As Relays = Relays.RADIANT1LOW To CType(64, Relays)
            Utilities.SearchedValue = i
            If Array.Exists(CType(_RelaysLayout, Object()), AddressOf Utilities.FindItemInArray) Then
                Return True
            End If
        Next
        Return False
    End Function

End Class
