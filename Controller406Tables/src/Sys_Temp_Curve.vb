' Adds two variable-heater output temperature differences to the inherited temperature-curve
' table, keeping them in a related Sys_VariabletHeaters table and showing them as grid rows 12 to
' 14 only in precision vent mode. InitializeTable picks that related table out of the supplied
' objects. SetRowsAndColsNum, ConvertDataFromStructureToDataTable and PrepareGridForDisplay add,
' fill and format the extra rows. ValueValidation checks edits against help_array, UpdateStruct
' writes them back into the heater structure, and TransmitData sends the heater table along with
' the base table.
Option Strict Off

Imports DalnoMex
Imports SolnoLio

Public Class Sys_Temp_Curve
    Inherits Controller_403_Tables.Sys_Temp_Curve

    ''' <summary>
    ''' Set only by InitializeTable; while it is Nothing, the extra rows, their validation and the
    ''' heater transmission are all skipped.
    ''' </summary>
    Private m_objSysVariabletHeaters As Sys_VariabletHeaters

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)


        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        'Get Related Objects
        Dim i As Integer
        ' Matching is by exact type name, so if several related objects have that type, the last
        ' one in the list is kept.
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "Sys_VariabletHeaters"
                    m_objSysVariabletHeaters = _RelatedObjects(i)

            End Select
        Next

    End Sub
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean

        ' The base table is sent first with secondary and offset zero, and that result is not
        ' checked. The heater table is sent next, then the base table again with the caller's
        ' arguments, and only that last result is returned.
        MyBase.TransmitData(Primery, 0, 0)
        If Not m_objSysVariabletHeaters Is Nothing Then
            ' The heater values go through CopyData with DataDirection.Write before the heater
            ' table is transmitted. If that transmit fails, the method returns False and the final
            ' base transmit does not run.
            m_objSysVariabletHeaters.CopyData(DataDirection.Write)
            If Not m_objSysVariabletHeaters.TransmitData(Primery, Secondery, offset) Then Return False
        End If

        Return MyBase.TransmitData(Primery, Secondery, offset)

    End Function
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim res As Boolean

        res = MyBase.PrepareGridForDisplay(dg_display)
        If Not m_objSysVariabletHeaters Is Nothing Then
            If m_enumVentMode = DalnoMex.VentMode.PRECISION Then
                ' Gives the low and high heater values one decimal place and makes row 12 a
                ' label-only header.
                dg_display.CellFormat(13, 1) = "{0:0.0}"
                dg_display.CellFormat(14, 1) = "{0:0.0}"
                dg_display.SetRowAsHeader(12, 0)
            End If
        End If
        Return res
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        MyBase.SetRowsAndColsNum()

        ' These are three extra rows, shown only in the precision (CO2) mode: row 12 is the header, row 13 is
        ' low and row 14 is high.
        If Not m_objSysVariabletHeaters Is Nothing And m_enumVentMode = DalnoMex.VentMode.PRECISION Then

            ' The three added rows must line up with indices 12 to 14, which the other overrides
            ' use directly.
            m_intTableTotalRows += 3

        End If
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        MyBase.ConvertDataFromStructureToDataTable(dg_table)

        If Not m_objSysVariabletHeaters Is Nothing Then
            If m_enumVentMode = DalnoMex.VentMode.PRECISION Then
                'keep left bottom corner free & add values
                dg_table(12, 0, -1) = Language("PP_Set_Points.Var_Heater0")
                dg_table(13, 0, -1) = Language("PP_Set_Points.Var_Heater1")
                dg_table(14, 0, -1) = Language("PP_Set_Points.Var_Heater2")

                dg_table(12, 1, -1) = ""
                ' Stored differences are converted with DiffToView for display, and UpdateStruct
                ' reverses this with DiffToTransmit.
                dg_table(13, 1, -1) = DiffToView(m_objSysVariabletHeaters.m_structVariableHeaters.Low_Output_Temp_Diff)
                dg_table(14, 1, -1) = DiffToView(m_objSysVariabletHeaters.m_structVariableHeaters.High_Output_Temp_Diff)

                ' Takes a snapshot of the table so ValueValidation can restore the last accepted
                ' value when input is rejected.
                UpdateHelpArray(dg_table)

            End If
        End If

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        MyBase.UpdateStruct(dg_table, dg_display, AbortTransmit)
        If Not m_objSysVariabletHeaters Is Nothing Then
            If m_enumVentMode = DalnoMex.VentMode.PRECISION Then
                ' The cells can be converted with CSng because ValueValidation has already
                ' replaced any empty or non-numeric entry with its saved value.
                m_objSysVariabletHeaters.m_structVariableHeaters.Low_Output_Temp_Diff = DiffToTransmit(CSng(dg_table(13, 1, -1)))
                m_objSysVariabletHeaters.m_structVariableHeaters.High_Output_Temp_Diff = DiffToTransmit(CSng(dg_table(14, 1, -1)))
            End If
            UpdateHelpArray(dg_table)
        End If


    End Sub

    ''' <summary>
    ''' The base validation runs first for every cell, and for rows other than 13 and 14 it runs a
    ''' second time through Case Else.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim min, max, value As Object
        Dim done As Boolean

        MyBase.ValueValidation(row_num, col_num, dg_table)

        If Not m_objSysVariabletHeaters Is Nothing Then
            min = 0
            max = 0
            value = dg_table(row_num, col_num, -1)
            done = False

            If Not done Then
                ' An empty entry, or one that fails CheckMinus or IsNumeric, is replaced with the
                ' saved value from help_array and nothing more is checked.
                If value.ToString = "" Then
                    dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                    Exit Sub
                ElseIf Not Utilities.CheckMinus(value) Or Not IsNumeric(value) Then
                    dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                    Exit Sub
                End If
            End If
            Select Case row_num
                Case 13
                    min = DiffToView(2.5 / 9)
                    max = DiffToView(10)
                    done = False
                    If Utilities.CheckMinMaxValue(value, min, max) Then
                        ' Keeps high at least as large as low. For example, if low is entered as
                        ' 3.0 while high is 2.0, high is set to "3.0" and also saved to
                        ' help_array.
                        If Val(dg_table(row_num, col_num, -1)) > Val(dg_table(row_num + 1, col_num, -1)) Then
                            dg_table(row_num + 1, col_num, -1) = String.Format("{0:0.0}", Val(dg_table(row_num, col_num, -1)))
                            help_array(row_num + 1, col_num) = dg_table(row_num + 1, col_num, -1)
                        End If

                    End If

                Case 14
                    ' The lower limit for high is whatever the low cell currently holds.
                    min = dg_table(row_num - 1, col_num, -1)
                    max = DiffToView(10)
                    done = False

                Case Else
                    MyBase.ValueValidation(row_num, col_num, dg_table)
                    done = True
            End Select

            If Not done Then
                ' If the value is out of range, a min/max message is shown and the previous value
                ' is restored. Otherwise the value becomes the new restore point.
                If Not Utilities.CheckMinMaxValue(value, min, max) Then
                    Utilities.ShowMinMaxMsg(Language("PP_Message5"), min, max)
                    dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                    Exit Sub
                End If
                help_array(row_num, col_num) = value
            End If
        End If
    End Sub

End Class
''' <summary>
''' Holds the two heater differences and sends them with the WRITE_VariablerHeatersEvent command.
''' </summary>
Public Class Sys_VariabletHeaters
    Inherits cPlatinumTable

    Public m_structVariableHeaters As Sys_VariableHeaters_Struct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = com_io.eVelvonoCommandsID.WRITE_VariablerHeatersEvent 'Write
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        Dim curr_num As Integer
        curr_num = 1

        ' The order of these two calls decides the order of Low and High in conv_buf, starting at
        ' position 1.
        Utilities.ElementConverterA(conv_buf, m_structVariableHeaters.Low_Output_Temp_Diff, data_direction, curr_num)
        Utilities.ElementConverterA(conv_buf, m_structVariableHeaters.High_Output_Temp_Diff, data_direction, curr_num)

    End Sub
End Class
Public Structure Sys_VariableHeaters_Struct

    Public Low_Output_Temp_Diff, High_Output_Temp_Diff As Single

End Structure

Friend Structure WaterOnDemand_Struct

    Public Valve, Day, FromTime, ToTime As Short


End Structure
