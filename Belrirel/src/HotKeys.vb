' Holds the hot-key data block read from the controller in a fixed-layout structure and moves its
' fields to and from the byte buffer. The constructor sets the command identifier and allocates
' the structure's arrays; CopyData then converts the fields one by one in declaration order. Only
' table version 6 is handled. Other tables, such as HK_TempAndHumidity, read hot_keys directly,
' which is why this class's own grid overrides are empty.
Imports SolnoLio.cTable
Imports DalnoMex.Utilities
''' <summary>
''' Array sizes are given as upper bounds: VBFixedArray(1) means two elements, and Curtain(11, 1)
''' means 12 rows by 2 columns.
''' </summary>
Friend Structure HotKeys_Struct
    Dim Min_Level_pre As Byte
    Dim Max_Level_pre As Byte
    <VBFixedArray(1)> Dim Silo_Status As Byte()

    <VBFixedArray(11, 1)> Dim Curtain(,) As Byte '12 rows and 2 columns 

    Dim Cycle_On As Int16
    Dim Cycle_Off As Int16

    Dim Low_Alarm As Int16
    Dim Hi_Alarm As Int16
    Dim circuit_breaker As Int16
    Dim Heat_Temp_pre As Int16
    Dim Tunnel_Temp_pre As Int16
    Dim Tunnel_Temp_On_std As Int16
    Dim Tunnel_Temp_Off_std As Int16
    Dim Natural_Temp_On_std As Int16
    Dim Natural_Temp_Off_std As Int16
    Dim Target_Humidity As Int16
    ''' <summary>
    ''' Four entries, indexed by growing zone in HK_TempAndHumidity.
    ''' </summary>
    <VBFixedArray(3)> Dim Brood_Temp As Int16()
    <VBFixedArray(5)> Dim Min_Vent As Int16()

    <VBFixedArray(1)> Dim Bird_Ref As UInt16()
    <VBFixedArray(2)> Dim Bird_Avg As UInt16()
    <VBFixedArray(2)> Dim Bird_Last As UInt16()
    <VBFixedArray(2)> Dim Bird_Count As UInt16()

    <VBFixedArray(1)> Dim Silo_a2d As UInt16()
    <VBFixedArray(1)> Dim Silo_zero As UInt16()
    <VBFixedArray(1)> Dim Silo_weight As UInt16()

    ''' <summary>
    ''' The VBFixedArray attributes do not allocate anything in a Structure, so the arrays stay
    ''' Nothing until this runs. The ReDim bounds must match the attributes and the loops in
    ''' CopyDataVer6, or element access there throws.
    ''' </summary>
    Public Sub Initialize()
        ReDim Silo_Status(1)
        ReDim Curtain(11, 1)

        ReDim Brood_Temp(3)
        ReDim Min_Vent(5)

        ReDim Bird_Ref(1)

        ReDim Bird_Avg(2)
        ReDim Bird_Last(2)
        ReDim Bird_Count(2)


        ReDim Silo_a2d(1)
        ReDim Silo_zero(1)
        ReDim Silo_weight(1)
    End Sub
End Structure

Public Class HotKeys
    Inherits cTable

    ''' <summary>
    ''' Friend so that other tables in the assembly can read the decoded values.
    ''' </summary>
    Friend hot_keys As HotKeys_Struct

    Public Sub New()
        m_intTableCommandID = &H78I
        ' Must run before CopyData, which indexes every array in the structure.
        hot_keys.Initialize()
    End Sub

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        ' For any Table_Version other than 6, nothing is converted, and hot_keys keeps its
        ' previous contents.
        If Table_Version = 6 Then
            CopyDataVer6(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' All fields go through ElementConverter in one fixed sequence sharing a single cell_num that
    ''' starts at 1. Reordering, adding or removing a call therefore shifts which buffer position
    ''' every later field maps to. The same sequence serves both directions.
    ''' </summary>
    Private Sub CopyDataVer6(data_direction As DalnoMex.DataDirection)
        Dim i As Integer
        Dim k As Integer
        Dim j As Integer
        Dim cell_num As Integer = 1

        ElementConverter(conv_buf, hot_keys.Min_Level_pre, data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Max_Level_pre, data_direction, cell_num, IsBigEndian)

        ' Silo_Status is converted next. Each field uses its declared width: Byte for the first 28
        ' converted values, then Int16, then UInt16.
        ElementConverter(conv_buf, hot_keys.Silo_Status(0), data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Silo_Status(1), data_direction, cell_num, IsBigEndian)

        ' Curtain is walked row by row, converting both columns of a row before moving on, so 24
        ' bytes are converted in the order (0,0), (0,1), (1,0) and so on up to (11,1).
        For i = 0 To 11
            ElementConverter(conv_buf, hot_keys.Curtain(i, 0), data_direction, cell_num, IsBigEndian)
            ElementConverter(conv_buf, hot_keys.Curtain(i, 1), data_direction, cell_num, IsBigEndian)
        Next

        ElementConverter(conv_buf, hot_keys.Cycle_On, data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Cycle_Off, data_direction, cell_num, IsBigEndian)

        ElementConverter(conv_buf, hot_keys.Low_Alarm, data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Hi_Alarm, data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.circuit_breaker, data_direction, cell_num, IsBigEndian)

        ElementConverter(conv_buf, hot_keys.Heat_Temp_pre, data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Tunnel_Temp_pre, data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Tunnel_Temp_On_std, data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Tunnel_Temp_Off_std, data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Natural_Temp_On_std, data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Natural_Temp_Off_std, data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Target_Humidity, data_direction, cell_num, IsBigEndian)

        ' Brood_Temp must have exactly four elements (0 to 3) to match Initialize; Min_Vent
        ' likewise needs six (0 to 5).
        For j = 0 To 3
            ElementConverter(conv_buf, hot_keys.Brood_Temp(j), data_direction, cell_num, IsBigEndian)
        Next

        For k = 0 To 5
            ElementConverter(conv_buf, hot_keys.Min_Vent(k), data_direction, cell_num, IsBigEndian)
        Next

        ' The unsigned groups follow in declaration order: Bird_Ref, Bird_Avg, Bird_Last and
        ' Bird_Count, then the three silo pairs.
        ElementConverter(conv_buf, hot_keys.Bird_Ref(0), data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Bird_Ref(1), data_direction, cell_num, IsBigEndian)

        ElementConverter(conv_buf, hot_keys.Bird_Avg(0), data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Bird_Avg(1), data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Bird_Avg(2), data_direction, cell_num, IsBigEndian)

        ElementConverter(conv_buf, hot_keys.Bird_Last(0), data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Bird_Last(1), data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Bird_Last(2), data_direction, cell_num, IsBigEndian)


        ElementConverter(conv_buf, hot_keys.Bird_Count(0), data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Bird_Count(1), data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Bird_Count(2), data_direction, cell_num, IsBigEndian)


        ElementConverter(conv_buf, hot_keys.Silo_a2d(0), data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Silo_a2d(1), data_direction, cell_num, IsBigEndian)


        ElementConverter(conv_buf, hot_keys.Silo_zero(0), data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Silo_zero(1), data_direction, cell_num, IsBigEndian)


        ElementConverter(conv_buf, hot_keys.Silo_weight(0), data_direction, cell_num, IsBigEndian)
        ElementConverter(conv_buf, hot_keys.Silo_weight(1), data_direction, cell_num, IsBigEndian)
    End Sub

    ''' <summary>
    ''' Left empty: this table has no grid of its own, since its values are displayed through other
    ''' tables that read hot_keys.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

    End Function

    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

    End Sub

    ''' <summary>
    ''' Nothing is written back from a grid, so hot_keys changes only through CopyData.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub
End Class
