' Maps the command 64 controller table between a transfer buffer and a four-column grid. The table
' holds eight analog outputs, each with a function code and a minimum and maximum output voltage.
' InitializeTable must run before display or conversion, because it builds the localized label
' list that fills the function combo and turns stored codes into text. CopyData moves the array to
' or from conv_buf. ConvertDataFromStructureToDataTable fills the grid, ValueValidation checks
' voltage edits against 0 to 10, and UpdateStruct writes the grid back into the array.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

Public Class AnalogOutput
    Inherits cPlatinumTable

    ''' <summary>
    ''' Sets both the grid row count and the number of entries CopyData walks, so the buffer layout
    ''' and the display both stay eight entries long.
    ''' </summary>
    Protected Const ARRAY_SIZE As Short = 8
    Protected Structure AnalogOutput_Struct
        Dim Func As Byte
        Dim MinimumVolt_Out As Single
        Dim MaxsimumVolt_Out As Single
    End Structure

    ''' <summary>
    ''' One entry per grid row; grid row i always reads and writes element i here.
    ''' </summary>
    Protected m_objArrayAnalogOutput(ARRAY_SIZE - 1) As AnalogOutput_Struct
    ''' <summary>
    ''' SortedList orders by key, so Values yields the labels in enum order, and that is the order
    ''' the combo shows them.
    ''' </summary>
    Protected m_listStrAnalogOutput As New SortedList(Of modConsts.Analog_Outputs, String)

    Public Sub New()
        MyBase.m_intTableCommandID = 64
        Me._ShowColumnsHeader = True
    End Sub


    Default Overloads ReadOnly Property AnalogOut(ByVal index As Integer) As Byte
        Get
            Return m_objArrayAnalogOutput(index).Func
        End Get
    End Property
    Overloads ReadOnly Property AnalogOutCount() As Byte
        Get
            Return ARRAY_SIZE
        End Get
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_listStrAnalogOutput.Clear()
        ' Precision mode offers codes from NONE through DERATE, and every other mode stops at
        ' FINAL_VENT, so which codes have a label depends on the vent mode at initialization.
        If m_enumVentMode = DalnoMex.VentMode.Precision Then
            For analog_out As Analog_Outputs = Analog_Outputs.NONE To Analog_Outputs.DERATE
                ' Label keys are built from the enum member name, so renaming a member changes
                ' which text is looked up.
                m_listStrAnalogOutput.Add(analog_out, Language("PP_AnalogOutput" & analog_out.ToString()))
            Next analog_out
        Else
            For analog_out As Analog_Outputs = Analog_Outputs.NONE To Analog_Outputs.FINAL_VENT
                m_listStrAnalogOutput.Add(analog_out, Language("PP_AnalogOutput" & analog_out.ToString()))
            Next analog_out
        End If
    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim dummy As Byte
        ' A single padding byte comes before the entries; every call passes data_direction, so
        ' this one sequence defines the buffer layout for both directions.
        Utilities.ElementConverterA(conv_buf, dummy, data_direction, 1)
        For i As Integer = 0 To ARRAY_SIZE - 1
            Utilities.ElementConverterA(conv_buf, m_objArrayAnalogOutput(i).Func, data_direction, 1)
            ' Padding byte between the function code and the two Single voltages; each entry is
            ' laid out as code, pad, minimum, maximum.
            Utilities.ElementConverterA(conv_buf, dummy, data_direction, 1)
            Utilities.ElementConverterA(conv_buf, m_objArrayAnalogOutput(i).MinimumVolt_Out, data_direction, 1)
            Utilities.ElementConverterA(conv_buf, m_objArrayAnalogOutput(i).MaxsimumVolt_Out, data_direction, 1)
        Next i

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Analog Output").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Ana_Out0").ToString
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_Ana_Out1").ToString
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("PP_Ana_Out2").ToString


        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell()


        dg_display.ColumnFormat(2) = "{0:0.0}"
        dg_display.ColumnFormat(3) = "{0:0.0}"

        'Fill the Combo data grid viwe cell with the data 
        For index As Integer = 0 To MyBase.m_intTableTotalRows - 1
            ' Each row's combo gets the full label list.
            For Each temp As String In m_listStrAnalogOutput.Values
                dg_display.ComboCellList(index, 1) = temp
            Next
        Next index
        Return True
    End Function


    Public Overrides Sub SetRowsAndColsNum()
        MyBase.m_intTableTotalColumns = 4
        MyBase.m_intTableTotalRows = ARRAY_SIZE
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Dim analog_out As Analog_Outputs

        For i As Integer = 0 To MyBase.m_intTableTotalRows - 1
            ' The function is read from the display cell rather than dg_table and converted to an
            ' Analog_Outputs code before being stored as a byte.
            analog_out = dg_display.Item(i, 1)
            m_objArrayAnalogOutput(i).Func = analog_out

            m_objArrayAnalogOutput(i).MinimumVolt_Out = dg_table(i, 2)
            m_objArrayAnalogOutput(i).MaxsimumVolt_Out = dg_table(i, 3)
        Next i

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim analog_out As Analog_Outputs

        For i As Integer = 0 To MyBase.m_intTableTotalRows - 1
            analog_out = m_objArrayAnalogOutput(i).Func
            dg_table.AddData(i + 1, i, 0)
            ' SortedList.Item throws KeyNotFoundException when the stored code has no label, for
            ' example a code above DERATE while in Precision mode.
            dg_table.AddData(m_listStrAnalogOutput.Item(analog_out), i, 1)
            dg_table.AddData(m_objArrayAnalogOutput(i).MinimumVolt_Out, i, 2)
            dg_table.AddData(m_objArrayAnalogOutput(i).MaxsimumVolt_Out, i, 3)
        Next i
        ' Called only after every row is filled, so it sees the complete table.
        MyBase.UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim minimum_value As Object = 0
        Dim maximum_value As Object = 0
        Dim current_value As Object = Trim(dg_table(row_num, col_num))
        ' The function column is not checked here; only other columns reach the numeric and range
        ' tests.
        If col_num <> 1 Then
            'test if the size is right  
            If (Utilities.CheckMinus(current_value) = False) Or (IsNumeric(current_value)) = False Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
            If col_num = 1 Then
                current_value = [Enum].Parse(GetType(Analog_Outputs), current_value)
            End If

            'chek type of Analog Out
            Select Case col_num
                Case 1
                    Dim flag As Boolean = False
                    For enum_temp_index As Analog_Outputs = Analog_Outputs.VARIABLE_SPEED_1 To Analog_Outputs.ADDITIONAL_VARIABLE_5
                        If current_value = enum_temp_index Then
                            flag = True
                        End If
                    Next enum_temp_index

                    For enum_temp_index As Analog_Outputs = Analog_Outputs.VARIABLE_STIR_FAN_1 To Analog_Outputs.VARIABLE_COOL_PAD_1
                        If current_value = enum_temp_index Then
                            flag = True
                        End If
                    Next enum_temp_index

                    If m_boolPlatinumVersion301AndUp And (m_enumVentMode = DalnoMex.VentMode.Heat) And flag Then
                        MessageBox.Show(Language("Analog_output_Precision_only_msg"), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)

                        Exit Sub
                    End If

                ' Voltages must lie between 0 and 10; typing 12.5 in column 2 shows the range
                ' message and restores the previous value.
                Case 2, 3
                    minimum_value = 0
                    maximum_value = 10

                Case Else
                    Exit Sub

            End Select
            'Chek if value is in range    
            If Not Utilities.CheckMinMaxValue(current_value, minimum_value, maximum_value) Then
                Utilities.ShowMinMaxMsg(Language("PP_Message5"), minimum_value, maximum_value)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
            Else
                ' An accepted value becomes the new restore point for later rejected edits in that
                ' cell.
                help_array(row_num, col_num) = current_value
            End If

        End If

    End Sub

    ''' <summary>
    ''' Create an array of analog output 
    ''' </summary>
    ''' <param name="analog_output_array">list to store analog output codes</param>
    ''' <remarks></remarks>
    Public Overridable Sub UpdateAnalogOutputArray(ByRef analog_output_array As List(Of Object))

        Dim analog_in As Analog_Outputs
        ' Writes by index, so the caller's list must already hold at least eight items; the List
        ' indexer throws ArgumentOutOfRangeException otherwise.
        For index As Integer = 0 To m_objArrayAnalogOutput.Length - 1
            analog_in = m_objArrayAnalogOutput(index).Func
            analog_output_array(index) = analog_in
        Next

    End Sub
End Class
