' Presents the controller's analog output table as a four-column grid (row number, output function
' chosen from a combo, and two voltage limits) and moves it to and from the record array
' m_objArrayAnalogOutput. InitializeTable fills the ordered list of localized function names that
' the other methods depend on, so it must run before grid preparation, conversion or validation.
' ConvertDataFromStructureToDataTable writes the records into the table and the user edits cells.
' ValueValidation then keeps each edit or restores the previous value from help_array, and
' UpdateStruct copies combo positions and voltages back into the records.
Imports DalnoMex.Utilities
Imports DalnoMex.modConsts
Imports Ralsator
Imports SolnoLio
Imports DalnoMex
Imports System.Windows.Forms

Public Class AnalogOutput
    Inherits Controller_405_Tables.AnalogOutput

    ''' <summary>
    ''' Localized function names keyed by output code; being a SortedList, its Values come out in
    ''' ascending code order, which is the order the combo shows.
    ''' </summary>
    Protected m_listStrAnalogOutput As SortedList(Of Analog_Outputs, String)

    Public Sub New()
        m_listStrAnalogOutput = New SortedList(Of Analog_Outputs, String)

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        Dim ana_out_indx As Analog_Outputs

        '-------------------------------------
        ' Call Base class
        '--------------------------------------
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Cleared before refilling because Add throws on a key already present, so a second
        ' InitializeTable call would fail without it.
        m_listStrAnalogOutput.Clear()

        ' The loop covers every value from NONE to LIGHT_DIMMER_4, the outputs that are not variable. UpdateStruct reads a
        ' combo position as the enum value, so the list must hold consecutive values starting at
        ' NONE.
        For ana_out_indx = Analog_Outputs.NONE To Analog_Outputs.LIGHT_DIMMER_4 Step 1
            m_listStrAnalogOutput.Add(ana_out_indx, Language("PP_AnalogOutput" & ana_out_indx.ToString()))
        Next

        '------------------------------------------
        ' Insert Variable options:
        '------------------------------------------
        If m_enumVentMode = DalnoMex.VentMode.VentModeStaticPressure Then
            For ana_out_indx = Analog_Outputs.VARIABLE_STIR_FAN_1 To Analog_Outputs.VARIABLE_AIR_AUGER3 Step 1
                m_listStrAnalogOutput.Add(ana_out_indx, Language("PP_AnalogOutput" & ana_out_indx.ToString()))
            Next
        End If

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Dim Row As Integer
        Dim output As String


        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter

        '---------------------------------------------------------------------------------------
        '  Set SMA1 cell to be Combo Box
        '---------------------------------------------------------------------------------------
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Analog Output").ToString()
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Ana_Out0").ToString()
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_Ana_Out1").ToString()
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("PP_Ana_Out2").ToString()


        ' Column 0 holds the 1-based row number written by ConvertDataFromStructureToDataTable and
        ' is not editable; column 1 is the function combo, and columns 2 and 3 are the voltage
        ' limits shown with one decimal.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True


        dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell()

        dg_display.ColumnFormat(2) = "{0:0.0}"
        dg_display.ColumnFormat(3) = "{0:0.0}"


        ' Every row's combo gets the same entries in ascending code order, so a given combo
        ' position means the same code on every row.
        For Row = 0 To m_intTableTotalRows - 1

            For Each output In m_listStrAnalogOutput.Values
                dg_display.ComboCellList(Row, 1) = output
            Next

        Next Row

        Return True

    End Function

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Dim i As Integer


        Dim ana_out_indx As Analog_Outputs


        For i = 0 To m_intTableTotalRows - 1 Step 1

            ' The combo position is taken directly as the code: position 0 becomes NONE, position
            ' 1 the next code, and so on.
            ana_out_indx = CType(CByte(dg_display(i, 1)), Analog_Outputs)

            m_objArrayAnalogOutput(i).Func = CByte(ana_out_indx)


            m_objArrayAnalogOutput(i).MinimumVolt_Out = CType(dg_table(i, 2), Single)
            m_objArrayAnalogOutput(i).MaxsimumVolt_Out = CType(dg_table(i, 3), Single)

        Next i


    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Dim i As Integer
        Dim l_func As Analog_Outputs

        For i = 0 To m_intTableTotalRows - 1 Step 1

            l_func = CType(m_objArrayAnalogOutput(i).Func, Analog_Outputs)

            dg_table.AddData(i + 1, i, 0)
            ' The SortedList indexer throws KeyNotFoundException when Func is not a key, for
            ' example a variable code while the list was built outside static pressure mode.
            dg_table.AddData(m_listStrAnalogOutput(l_func), i, 1)
            dg_table.AddData(m_objArrayAnalogOutput(i).MinimumVolt_Out, i, 2)
            dg_table.AddData(m_objArrayAnalogOutput(i).MaxsimumVolt_Out, i, 3)

        Next

        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Validation of grid value
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)


        Dim l_value, l_min, l_max As Object
        Dim l_analog_output_index As Analog_Outputs

        l_min = 0
        l_max = 0

        l_value = dg_table(row_num, col_num)

        If col_num = 1 Then
            ' The function cell holds text, which Enum.Parse turns into a code; text that names no
            ' code makes Parse throw ArgumentException.
            l_value = System.Enum.Parse(GetType(Analog_Outputs), CType(l_value, String))
        End If

        Select Case col_num
            Case 1

                ' The variable codes are VARIABLE_SPEED_1 to VARIABLE_SPEED_4, and
                ' VARIABLE_STIR_FAN_1 to VARIABLE_STIR_FAN_4.
                Dim l_variable_selected As Boolean = False
                '---------------------------------------------------------------
                ' Checks if variable was selected, and if Platinum version, srtup ver is 3.01 and up 
                '---------------------------------------------------------------
                For l_analog_output_index = Analog_Outputs.VARIABLE_SPEED_1 To Analog_Outputs.VARIABLE_SPEED_4
                    If l_value = l_analog_output_index Then
                        l_variable_selected = True
                    End If
                Next

                For l_analog_output_index = Analog_Outputs.VARIABLE_STIR_FAN_1 To Analog_Outputs.VARIABLE_STIR_FAN_4
                    If l_value = l_analog_output_index Then
                        l_variable_selected = True
                    End If
                Next

                ' On a version 3.01 and up Platinum controller in STANDARD vent mode, variable
                ' speed and variable stir fan choices are refused: the message is shown and the
                ' cell reverts to its last accepted value.
                If m_boolPlatinumVersion301AndUp And m_enumVentMode = DalnoMex.VentMode.STANDARD And l_variable_selected Then

                    MessageBox.Show(Language("Analog_output_Precision_only_msg"), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub

                End If

                ' The range runs from NONE to the highest code in the list, so it widens when the
                ' static pressure entries were added.
                l_min = Analog_Outputs.NONE
                l_max = m_listStrAnalogOutput.Keys(m_listStrAnalogOutput.Count - 1)

            Case 2, 3
                ' Text that fails CheckMinus or is not numeric is reverted without a message;
                ' numbers must then lie from 0 to 10, so 12.5 is rejected while 7.5 is kept.
                If Not CheckMinus(l_value) Or Not IsNumeric(l_value) Then
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If

                l_min = 0
                l_max = 10

            Case Else
                Exit Sub

        End Select


        ' A rejected value is replaced from help_array; an accepted one is stored there and
        ' becomes the value any later rejected edit of this cell returns to.
        If Not CheckMinMaxValue(l_value, l_min, l_max) Then

            ShowMinMaxMsg(Language("PP_Message5"), l_min, l_max)

            dg_table(row_num, col_num) = help_array(row_num, col_num)

        Else

            help_array(row_num, col_num) = l_value

        End If

    End Sub


    ''' <summary>
    ''' The caller's array must have at least as many elements as m_objArrayAnalogOutput, and each
    ''' element receives that record's Func as a code.
    ''' </summary>
    Public Overrides Sub UpdateAnalogOutputArray(ByRef analog_output_array() As Object)

        Dim i As Integer

        For i = 0 To m_objArrayAnalogOutput.Length - 1 Step 1
            analog_output_array(i) = CType(m_objArrayAnalogOutput(i).Func, Analog_Outputs)
        Next


    End Sub

End Class
