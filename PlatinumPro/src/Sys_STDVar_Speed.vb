' Edits two variable-speed fan settings, an off value and a day value, in a two-row grid whose
' layout follows Table_Version. CopyData picks a buffer layout by version: version 1 moves a day
' byte, a padding byte, then off; version 2 moves off then the day byte; every other version moves
' off then a 16-bit day value. The off value goes through DiffToView for display and through
' DiffToTransmit on the way back. The day row's label, backing field and upper limit follow the
' same version split. help_array holds the accepted cell values that rejected edits fall back to.
Option Strict Off

Imports Velvono.Commands
Imports Velvono.Sections.HE_EN
Imports DalnoMex

Public Class Sys_STDVar_Speed
    Inherits cPlatinumProTable

    'new optimization variables
    Public m_objSetVarSpeedFan As SetVariableSpeedFans_Struct
    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 163
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case 2
                CopyDataVer2(data_direction)
            ' Every version other than 1 or 2, including unexpected ones, uses the 16-bit day
            ' layout.
            Case Else
                CopyDataVer3(data_direction)
        End Select
    End Sub

    Public Sub CopyDataVer1(data_direction As DataDirection)
        Dim current_version As Integer = 1
        ElementConverterA(conv_buf, m_objSetVarSpeedFan.MV_Day, data_direction, current_version)
        ' Dummy takes the byte between the day and off values in the version 1 layout and never
        ' appears in the grid.
        ElementConverterA(conv_buf, m_objSetVarSpeedFan.Dummy, data_direction, current_version)
        ElementConverterA(conv_buf, m_objSetVarSpeedFan.MV_Off, data_direction, current_version)
    End Sub

    Public Sub CopyDataVer2(data_direction As DataDirection)
        Dim current_version As Integer = 1
        ElementConverterA(conv_buf, m_objSetVarSpeedFan.MV_Off, data_direction, current_version)
        ElementConverterA(conv_buf, m_objSetVarSpeedFan.MV_Day, data_direction, current_version)
    End Sub
    Public Sub CopyDataVer3(data_direction As DataDirection)
        Dim current_version As Integer = 1
        ElementConverterA(conv_buf, m_objSetVarSpeedFan.MV_Off, data_direction, current_version)
        ElementConverterA(conv_buf, m_objSetVarSpeedFan.MV_Day_New, data_direction, current_version)
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True

        ' Row 0 (off) shows one decimal place and row 1 (day) shows a whole number.
        dg_display.CellFormat(0, 1) = "{0:0.0}"
        dg_display.CellFormat(1, 1) = "{0:0}"


        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 2
        m_intTableTotalColumns = 2

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        dg_table(0, 0) = Language("Sys_SpeedFan_struct.MV_Off")
        Select Case Table_Version
            Case 1, 2
                dg_table(1, 0) = Language("Sys_SpeedFan_struct.MV_Day")
            Case Else
                dg_table(1, 0) = Language("Sys_SpeedFan_struct.MV_Day_New")
        End Select

        ' Off is stored in transmit form and converted here for display; UpdateStruct reverses
        ' this with DiffToTransmit.
        dg_table(0, 1) = DiffToView(m_objSetVarSpeedFan.MV_Off)
        ' For every version this value is replaced by the version switch below.
        dg_table(1, 1) = m_objSetVarSpeedFan.MV_Day

        Select Case Table_Version
            Case 1, 2
                dg_table(1, 1) = m_objSetVarSpeedFan.MV_Day
            Case Else
                dg_table(1, 1) = m_objSetVarSpeedFan.MV_Day_New
        End Select

        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        m_objSetVarSpeedFan.MV_Off = DiffToTransmit(CSng(dg_display(0, 1)))
        Select Case Table_Version
            Case 1, 2
                ' CByte overflows above 255, so versions 1 and 2 rely on ValueValidation capping
                ' row 1 at 255.
                m_objSetVarSpeedFan.MV_Day = CByte(dg_display(1, 1))
            Case Else
                ' CUShort would accept values up to 65535, so the 999 limit comes only from
                ' ValueValidation.
                m_objSetVarSpeedFan.MV_Day_New = CUShort(dg_display(1, 1))
        End Select
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' Declare a variables for input validation
        Dim min As Object = 0
        Dim max As Object = 0
        Dim value As Object = dg_table(row_num, col_num)
        'check validity
        Select Case row_num
            Case 0
                ' The off row's limits are the stored range -20..0 passed through DiffToView, so
                ' they are compared in display units.
                min = DiffToView(-20)
                max = DiffToView(0)
            Case 1
                ' This range follows MemoryVersion. The one-byte field of table versions 1 and 2
                ' caps it at 255.
                If MemoryVersion >= 24 Then
                    min = 0
                    ' For example, MemoryVersion 24 with Table_Version 3 allows 0..999, but with
                    ' Table_Version 2 it still allows only 0..255.
                    max = If(Table_Version = 1 OrElse Table_Version = 2, 255, 999)
                Else
                    min = 0
                    max = 255
                End If
        End Select

        ' A value outside the range shows the limits and goes back to the help_array value.
        If Not CheckMinMaxValue(value, min, max) Then
            ShowMinMaxMsg(Language("PP_Message5"), min, max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If

        ' An accepted value becomes what later rejected edits of this cell fall back to.
        help_array(row_num, col_num) = value

    End Sub

    Public Structure SetVariableSpeedFans_Struct
        Public MV_Day As Byte
        Public MV_Day_New As UInt16
        Public Dummy As Byte
        Public MV_Off As Single
    End Structure

End Class
