' Holds the standard ammonia settings (a delay, a cycle minimum off time and a below-heat flag),
' moves them to and from conv_buf, and shows them as a three-row grid.
' ConvertDataFromStructureToDataTable copies values from the struct to the table. ValueValidation
' checks each cell against help_array, and UpdateStruct copies the values back to the struct. Rows
' 0 and 1 are typed numbers; row 2 is a yes/no combo.
Imports DalnoMex

Public Class Sys_Ammonia_STD
    Inherits cPlatinumProTable

    Public Sub New()
    End Sub

    ''' <summary>The Platinum controller class (CyroTix) names the memory version on creation.</summary>
    Public Sub New(ByVal MemoryVersion As Integer)
        Me.New()
        m_intMemoryVersion = CShort(MemoryVersion)
    End Sub

    ''' <summary>
    ''' This is a structure, so m_objStruct can be used with zeroed fields as soon as the object
    ''' exists.
    ''' </summary>
    Private Structure Ammonia_STD_SetPoint
        Dim Delay As Integer
        Dim MinOffTime As Integer
        ' For backward compatibility:
        Dim BelowHeat As Byte
    End Structure

    Private m_objStruct As Ammonia_STD_SetPoint

    Public Property Delay As Integer
        Get
            Return m_objStruct.Delay
        End Get
        Set(value As Integer)
            m_objStruct.Delay = value
        End Set
    End Property
    Public Property MinOffTime As Integer
        Get
            Return m_objStruct.MinOffTime
        End Get
        Set(value As Integer)
            m_objStruct.MinOffTime = value
        End Set
    End Property

    Public Property BelowHeat As Byte
        Get
            Return m_objStruct.BelowHeat
        End Get
        Set(value As Byte)
            m_objStruct.BelowHeat = value
        End Set
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim i As Integer = 1

        ' The conversion order sets the layout in conv_buf: Delay, then MinOffTime, then
        ' BelowHeat.
        Utilities.ElementConverterA(conv_buf, m_objStruct.Delay, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_objStruct.MinOffTime, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_objStruct.BelowHeat, data_direction, i)
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' The format "{0:0}" shows both numbers with no decimals.
        dg_display.CellFormat(0, 1) = "{0:0}"           ' Delay
        dg_display.CellFormat(1, 1) = "{0:0}"           ' max off time
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("Sys_Param_Ammonia_Header")
        dg_display.TheDataGrid.Columns(1).HeaderText = ""
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.CellPresentation(2, 1) = New DataGridViewComboBoxCell
        ' The entry order matches the stored byte: index 0 is Yes_No0 and index 1 is Yes_No1.
        dg_display.ComboCellList(2, 1) = Language("PP_Yes_No0")
        dg_display.ComboCellList(2, 1) = Language("PP_Yes_No1")

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 3
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        dg_table(0, 0) = Language("Sys_Ammonia_STD.DelayBeforeTreatment")
        dg_table(1, 0) = Language("Sys_Ammonia_STD.CycleMinimumOFFtime")
        dg_table(2, 0) = Language("Sys_Ammonia_STD.TreatmentbelowHeat")

        dg_table(0, 1) = m_objStruct.Delay
        dg_table(1, 1) = m_objStruct.MinOffTime
        ' Trim turns the byte into text, so BelowHeat 1 gives the key "PP_Yes_No1".
        dg_table(2, 1) = Language("PP_Yes_No" & Trim(m_objStruct.BelowHeat))

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        m_objStruct.Delay = dg_table(0, 1)
        m_objStruct.MinOffTime = dg_table(1, 1)
        ' Row 2's combo value is converted to a byte here, while the two numeric rows come from
        ' the table.
        m_objStruct.BelowHeat = CByte(dg_display.Item(2, 1))
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_value = 0
        Dim max_value = 0
        Dim value = dg_table(row_num, col_num)
        ' Row 2 is a combo and skips these checks.
        If row_num <> 2 Then
            ' A value that fails CheckMinus or is not numeric is silently replaced by the last
            ' accepted value in help_array.
            If Not Utilities.CheckMinus(value) Or Not IsNumeric(value) Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            Else
                Select Case row_num
                    Case 0
                        ' Delay accepts 0 to 9999 and minimum off time accepts 0 to 300. For
                        ' example, entering 301 in row 1 shows the range message and reverts the
                        ' cell.
                        min_value = 0
                        max_value = 9999
                    Case 1
                        min_value = 0
                        max_value = 300
                End Select
            End If
            If Not Utilities.CheckMinMaxValue(value, min_value, max_value) Then
                Utilities.ShowMinMaxMsg(Language("PP_Message5"), min_value, max_value)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
            ' Only a value that passes both checks becomes the new fallback.
            help_array(row_num, col_num) = value
        End If

    End Sub

End Class
