''' <summary>
''' Set points of the curtains, the attic and the zone inlets. The rows are those of the curtain
''' part of SystemParameters, shown for this table alone; each version has its own layout
''' (Sys_VentAndCurtainLevelsNew, TableVer5, TableVer7).
''' </summary>
Public Class Sys_VentAndCurtainLevels
    Inherits SystemParameters

    ''' <summary>
    ''' Zone inlet settings grouped so that TableVer5 and TableVer7 can pack them through one shared
    ''' helper. CopyZoneInletData writes IsByPosition, Compensation, CompensationDelay,
    ''' MaxCompnsationOpening and Hysteresis, and only TableVer7 appends MotorDelay and
    ''' AbsMinPosition after them.
    ''' </summary>
    Public Structure ZoneInletSet_Struct
        Dim IsByPosition As Byte
        Dim Compensation As Byte
        Dim CompensationDelay As Byte
        Dim MaxCompnsationOpening As Byte
        Dim NumStepsToCalib As Byte
        Dim MotorDelay As Byte
        Dim AbsMinPosition As Byte
        Dim Dummy As Byte
        Dim Hysteresis As Single
    End Structure

    ''' <summary>
    ''' The public fields cover every layout, and each CopyData override picks its own subset and
    ''' order. TempChoice is packed only from TableVer5 on, AtticStopFanNew only from the New layout
    ''' on, and CurtainStep and TRCurtStopFan only by this base layout.
    ''' </summary>
    Public CurtainStep As Byte
    Public Inlet2Calib As Byte
    Public PowerUpCalib As Byte
    Public Inlet2Level As Byte
    Public AtticToLevel As Byte
    Public TempChoice As Byte
    Public Dummy As Byte
    Public Inlet2Day As Short
    Public TRCurtStopFan As Short
    Public AtticFromTime As Short
    Public AtticToTime As Short
    Public AtticStopFanNew As Integer
    Public AtticMinTemp As Single
    Public AtticMaxTemp As Single
    Public MaxTempForAttic As Single
    Public m_structZoneInletSet As ZoneInletSet_Struct
    ''' <summary>
    ''' Language key of the tunnel curtain step row.
    ''' </summary>
    Protected m_strCurtainsTunnelStepDisplayString As String

    Public Sub New()
        MyBase.New()
        ' Command 141 is the default for every layout; TableVer7 writes 142 after this constructor
        ' has run, so its value wins.
        m_intTableCommandID = 141
        ' Each constructor in the chain stores Me in its own field, so a TableVer7 instance is
        ' reachable through the base, New, TableVer5 and TableVer7 fields at once.
        m_objSys_VentAndCurtainLevels = Me
    End Sub

    ''' <summary>
    ''' Sends its own command, where SystemParameters sends its related tables (this one among them).
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean
        ' Forwards to the three-argument overload with 0 as the middle byte argument, keeping the
        ' offset unchanged.
        Return TransmitData(Primery, CByte(0), offset)
    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' One running index is handed to every converter call, so the order of the calls below
        ' fixes the order of the fields in the buffer; packing starts at position 1.
        Dim index As Integer = 1
        ' ReDim takes an upper bound, so the buffer gets m_intTotalTableDataSize + 1 elements,
        ' indexed 0 through m_intTotalTableDataSize; a buffer that already exists is reused at its
        ' current size.
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ElementConverterA(conv_buf, CurtainStep, data_direction, index)
        ElementConverterA(conv_buf, Inlet2Calib, data_direction, index)
        ElementConverterA(conv_buf, PowerUpCalib, data_direction, index)
        ElementConverterA(conv_buf, Inlet2Level, data_direction, index)
        ElementConverterA(conv_buf, AtticToLevel, data_direction, index)
        ElementConverterA(conv_buf, Dummy, data_direction, index)
        ElementConverterA(conv_buf, Inlet2Day, data_direction, index)
        ElementConverterA(conv_buf, TRCurtStopFan, data_direction, index)
        ElementConverterA(conv_buf, AtticFromTime, data_direction, index)
        ElementConverterA(conv_buf, AtticToTime, data_direction, index)
        ElementConverterA(conv_buf, AtticMinTemp, data_direction, index)
        ' In this layout MaxTempForAttic is written before AtticMaxTemp, unlike their declaration
        ' order, and swapping these lines would swap the two values in the table.
        ElementConverterA(conv_buf, MaxTempForAttic, data_direction, index)
        ElementConverterA(conv_buf, AtticMaxTemp, data_direction, index)
    End Sub

    ''' <summary>
    ''' Packs the zone inlet set points (TableVer5 and TableVer7).
    ''' </summary>
    Protected Sub CopyZoneInletData(ByVal data_direction As DataDirection, ByRef index As Integer)
        ' The index comes in by reference, so these fields land right after whatever the caller
        ' wrote, and the caller carries on from where this block ends; NumStepsToCalib,
        ' MotorDelay, AbsMinPosition and Dummy are not written here.
        ElementConverterA(conv_buf, m_structZoneInletSet.IsByPosition, data_direction, index)
        ElementConverterA(conv_buf, m_structZoneInletSet.Compensation, data_direction, index)
        ElementConverterA(conv_buf, m_structZoneInletSet.CompensationDelay, data_direction, index)
        ElementConverterA(conv_buf, m_structZoneInletSet.MaxCompnsationOpening, data_direction, index)
        ElementConverterA(conv_buf, m_structZoneInletSet.Hysteresis, data_direction, index)
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ConvertDataPrecision(dg_table)
    End Sub

    Protected Overridable Sub ConvertDataPrecision(ByRef dg_table As datagridTable)
        Dim lRow As Integer = 0
        Dim lCombo_row_index As Integer = 0
        Dim lHeader_row_index As Integer = 0
        Dim lDecimal_row_index As Integer = 0

        ' Fills the rows of the base layout; each subclass overrides the whole method only to call
        ' its own filler, keeping the same counters and closing steps.
        UpdateCurtainSetInGrid(dg_table, lRow, lCombo_row_index, lHeader_row_index, lDecimal_row_index)

        ' lRow is read after the filler, which has moved it past the last row written, and it is
        ' stored before UpdateHelpArray runs.
        m_intTableTotalRows = lRow
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' No layout shown overrides UpdateStruct or UpdateTunnelCurtainsStruct, so every one
        ' writes the grid back through UpdateCurtainsStruct.
        UpdateTunnelCurtainsStruct(dg_table, dg_display)
    End Sub

    ''' <summary>
    ''' Overridable step between UpdateStruct and UpdateCurtainsStruct, so a layout can replace just
    ''' the write-back.
    ''' </summary>
    Protected Overridable Sub UpdateTunnelCurtainsStruct(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        UpdateCurtainsStruct(dg_table, dg_display)
    End Sub

End Class

''' <summary>
''' Curtain and attic set points of memory versions 16 and 17.
''' </summary>
Public Class Sys_VentAndCurtainLevelsNew
    Inherits Sys_VentAndCurtainLevels

    Public Sub New()
        MyBase.New()
        ' Runs after the base constructor, so this field and m_objSys_VentAndCurtainLevels refer
        ' to the same instance, and the command stays 141.
        m_objSys_VentAndCurtainLevelsNew = Me
    End Sub

    ''' <summary>
    ''' This layout drops CurtainStep, the calibration bytes, Dummy, TRCurtStopFan and
    ''' MaxTempForAttic of the base layout, and adds AtticStopFanNew between the attic times and
    ''' temperatures.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ElementConverterA(conv_buf, Inlet2Level, data_direction, index)
        ElementConverterA(conv_buf, AtticToLevel, data_direction, index)
        ElementConverterA(conv_buf, Inlet2Day, data_direction, index)
        ElementConverterA(conv_buf, AtticFromTime, data_direction, index)
        ElementConverterA(conv_buf, AtticToTime, data_direction, index)
        ElementConverterA(conv_buf, AtticStopFanNew, data_direction, index)
        ElementConverterA(conv_buf, AtticMinTemp, data_direction, index)
        ElementConverterA(conv_buf, AtticMaxTemp, data_direction, index)
    End Sub

    Protected Overrides Sub ConvertDataPrecision(ByRef dg_table As datagridTable)
        Dim lRow As Integer = 0
        Dim lCombo_row_index As Integer = 0
        Dim lHeader_row_index As Integer = 0
        Dim lDecimal_row_index As Integer = 0

        UpdateCurtainNEWSetInGrid(dg_table, lRow, lCombo_row_index, lHeader_row_index, lDecimal_row_index)

        m_intTableTotalRows = lRow
        UpdateHelpArray(dg_table)
    End Sub

End Class

''' <summary>
''' Layers variant of memory versions 16 and 17.
''' </summary>
Public Class Sys_VentAndCurtainLevelsLayerNew
    Inherits Sys_VentAndCurtainLevelsNew
End Class

''' <summary>
''' Curtain, attic and zone inlet set points of memory versions 18 to 23.
''' </summary>
Public Class Sys_VentAndCurtainLevelsTableVer5
    Inherits Sys_VentAndCurtainLevelsNew

    Public Sub New()
        MyBase.New()
        ' Third registration in the chain; the command ID inherited from the base constructor
        ' stays 141.
        m_objSys_VentAndCurtainLevelsTableVer5 = Me
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ' TempChoice leads this layout, and Dummy is packed between AtticToLevel and Inlet2Day.
        ElementConverterA(conv_buf, TempChoice, data_direction, index)
        ElementConverterA(conv_buf, Inlet2Level, data_direction, index)
        ElementConverterA(conv_buf, AtticToLevel, data_direction, index)
        ElementConverterA(conv_buf, Dummy, data_direction, index)
        ElementConverterA(conv_buf, Inlet2Day, data_direction, index)
        ElementConverterA(conv_buf, AtticFromTime, data_direction, index)
        ElementConverterA(conv_buf, AtticToTime, data_direction, index)
        ElementConverterA(conv_buf, AtticStopFanNew, data_direction, index)
        ElementConverterA(conv_buf, AtticMinTemp, data_direction, index)
        ElementConverterA(conv_buf, AtticMaxTemp, data_direction, index)
        ' Continues from the running index, so the zone inlet block follows AtticMaxTemp directly.
        CopyZoneInletData(data_direction, index)
    End Sub

    Protected Overrides Sub ConvertDataPrecision(ByRef dg_table As datagridTable)
        Dim lRow As Integer = 0
        Dim lCombo_row_index As Integer = 0
        Dim lHeader_row_index As Integer = 0
        Dim lDecimal_row_index As Integer = 0

        UpdateCurtainSetInGridVer5(dg_table, lRow, lCombo_row_index, lHeader_row_index, lDecimal_row_index)

        m_intTableTotalRows = lRow
        UpdateHelpArray(dg_table)
    End Sub

End Class

''' <summary>
''' Curtain, attic and zone inlet set points from memory version 24.
''' </summary>
Public Class Sys_VentAndCurtainLevelsTableVer7
    Inherits Sys_VentAndCurtainLevelsTableVer5

    ''' <summary>
    ''' Day and level of the second, third and fourth curtain stage.
    ''' </summary>
    Public Shadows Inlet2Day(2) As Short
    ''' <summary>
    ''' Shadows hides the scalar fields of the same names only for code that sees this type;
    ''' TableVer5's CopyData and other code typed to a base class still read the scalars. An upper
    ''' bound of 2 gives three elements each.
    ''' </summary>
    Public Shadows Inlet2Level(2) As Byte

    Public Sub New()
        MyBase.New()
        ' Set after MyBase.New, replacing the 141 written by the base constructor.
        m_intTableCommandID = 142
        m_objSys_VentAndCurtainLevelsTableVer7 = Me
    End Sub

    ''' <summary>
    ''' The stage levels, under the name the grid rows read them by.
    ''' </summary>
    Public ReadOnly Property InletLevel() As Byte()
        Get
            ' Returns the array itself rather than a copy, so a caller writing into an element
            ' changes the value that CopyData packs.
            Return Inlet2Level
        End Get
    End Property

    ''' <summary>
    ''' Here the three stage levels follow TempChoice, then come AtticToLevel and the three stage
    ''' days; Dummy is not packed in this layout.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ElementConverterA(conv_buf, TempChoice, data_direction, index)
        ' Length is 3, so this writes Inlet2Level(0) through Inlet2Level(2); the bounds in the
        ' field declaration decide how many entries the layout holds.
        For i As Integer = 0 To Inlet2Level.Length - 1
            ElementConverterA(conv_buf, Inlet2Level(i), data_direction, index)
        Next
        ElementConverterA(conv_buf, AtticToLevel, data_direction, index)
        For i As Integer = 0 To Inlet2Day.Length - 1
            ElementConverterA(conv_buf, Inlet2Day(i), data_direction, index)
        Next
        ElementConverterA(conv_buf, AtticFromTime, data_direction, index)
        ElementConverterA(conv_buf, AtticToTime, data_direction, index)
        ElementConverterA(conv_buf, AtticStopFanNew, data_direction, index)
        ElementConverterA(conv_buf, AtticMinTemp, data_direction, index)
        ElementConverterA(conv_buf, AtticMaxTemp, data_direction, index)
        ' The shared zone inlet block comes first, and MotorDelay and AbsMinPosition follow
        ' Hysteresis, in this layout only.
        CopyZoneInletData(data_direction, index)
        ElementConverterA(conv_buf, m_structZoneInletSet.MotorDelay, data_direction, index)
        ElementConverterA(conv_buf, m_structZoneInletSet.AbsMinPosition, data_direction, index)
    End Sub

    Protected Overrides Sub ConvertDataPrecision(ByRef dg_table As datagridTable)
        Dim lRow As Integer = 0
        Dim lCombo_row_index As Integer = 0
        Dim lHeader_row_index As Integer = 0
        Dim lDecimal_row_index As Integer = 0

        ' Rows come from the Ver7 filler; the counters and closing steps match the other layouts.
        UpdateCurtainSetInGridVer7(dg_table, lRow, lCombo_row_index, lHeader_row_index, lDecimal_row_index)

        m_intTableTotalRows = lRow
        UpdateHelpArray(dg_table)
    End Sub

End Class
