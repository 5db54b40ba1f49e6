' Reads bird-scale results from the controller and shows them in a 5-column read-only grid whose
' layout has two variants. InitializeTable must run first: from the controller type and memory
' version it picks the scale count (2 or 4) and the layout flag, then sizes the arrays and the
' record. CopyData moves the per-scale values and the two totals entries through conv_buf.
' SetRowsAndColsNum and PrepareGridForDisplay shape the grid from the layout flag, and
' ConvertDataFromStructureToDataTable fills it.
Imports DalnoMex
Public Class HK_BirdsScalesNew
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Parallel arrays, one slot per scale; the constructor allocates Scales entries in each.
    ''' </summary>
    Private Structure HK_Per_Scales_Struct
        Dim Gender() As Short
        Dim AverageWeight() As UShort
        Dim NumberOfWeights() As UShort
        Dim LastWeight() As UShort
        Public Sub New(ByVal Scales As Integer)
            ReDim Gender(Scales - 1)
            ReDim AverageWeight(Scales - 1)
            ReDim NumberOfWeights(Scales - 1)
            ReDim LastWeight(Scales - 1)
        End Sub
    End Structure
    ''' <summary>
    ''' Each array gets two entries (indexes 0 and 1) whatever argument is passed.
    ''' </summary>
    Private Structure HK_Total_Scales_Struct
        Dim AverageWeight() As UShort
        Dim Uniformity() As UShort
        Dim ReferenceWeight() As UShort
        Dim DailyGain() As Short
        Dim CurveOffset() As Short
        Public Sub New(ByVal Total As Integer)
            ReDim AverageWeight(1)
            ReDim Uniformity(1)
            ReDim ReferenceWeight(1)
            ReDim DailyGain(1)
            ReDim CurveOffset(1)
        End Sub
    End Structure
    Private m_PerScale As HK_Per_Scales_Struct
    Private m_TotalScale As HK_Total_Scales_Struct
    ''' <summary>
    ''' Either 2 or 4, set in InitializeTable; it drives array sizes, record length and the number
    ''' of scale rows.
    ''' </summary>
    Private m_intTotalBirdScales As Byte

    ''' <summary>
    ''' True selects the single-totals layout (7 rows); False selects the female/male layout (8
    ''' rows).
    ''' </summary>
    Private P_Bro_Or_Bre As Boolean

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Select Case m_enumPlatinumType
            Case ControllerType.CWT_1101, ControllerType.CWT_1102, ControllerType.CWT_1103, ControllerType.CWT_1107, ControllerType.CWT_1108, ControllerType.CWT_1109, ControllerType.CWT_1118, ControllerType.cMini, ControllerType.cFans

                ' For the listed types, memory version 26 or later reports 4 scales and earlier
                ' versions 2; every other type always reports 4.
                If m_intMemoryVersion >= 26 Then
                    m_intTotalBirdScales = 4
                Else
                    m_intTotalBirdScales = 2
                End If
            Case Else
                m_intTotalBirdScales = 4
        End Select
        Select Case m_enumPlatinumType
            Case ControllerType.CWT_1102, ControllerType.CWT_1107, ControllerType.CWT_1109, ControllerType.CWT_1113, ControllerType.CWT_1115, ControllerType.CWT_1116, ControllerType.CWT_1118, ControllerType.CWT_1119
                P_Bro_Or_Bre = False
            Case Else
                P_Bro_Or_Bre = True
        End Select

        m_PerScale = New HK_Per_Scales_Struct(m_intTotalBirdScales)
        m_TotalScale = New HK_Total_Scales_Struct(1)

        ' The record length therefore depends on the scale count, so InitializeTable must run
        ' before any copy.
        struct_size = Utilities.sizeof(m_PerScale) + Utilities.sizeof(m_TotalScale)
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim m As Integer = 1
        ' Per scale, the four values are interleaved (gender, average, count, last) rather than
        ' grouped by field; the two totals entries follow the same pattern.
        For i = 0 To m_intTotalBirdScales - 1
            Utilities.ElementConverterA(conv_buf, m_PerScale.Gender(i), data_direction, m)
            Utilities.ElementConverterA(conv_buf, m_PerScale.AverageWeight(i), data_direction, m)
            Utilities.ElementConverterA(conv_buf, m_PerScale.NumberOfWeights(i), data_direction, m)
            Utilities.ElementConverterA(conv_buf, m_PerScale.LastWeight(i), data_direction, m)
        Next

        For i = 0 To 1
            Utilities.ElementConverterA(conv_buf, m_TotalScale.AverageWeight(i), data_direction, m)
            Utilities.ElementConverterA(conv_buf, m_TotalScale.Uniformity(i), data_direction, m)
            Utilities.ElementConverterA(conv_buf, m_TotalScale.ReferenceWeight(i), data_direction, m)
            Utilities.ElementConverterA(conv_buf, m_TotalScale.DailyGain(i), data_direction, m)
            Utilities.ElementConverterA(conv_buf, m_TotalScale.CurveOffset(i), data_direction, m)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' Relies on SetRowsAndColsNum having set the column count.
        For i As Short = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        ' Header rows are 0 and 2 in the single-totals layout, and 0 and 3 in the female/male
        ' layout, matching where the caption rows are written.
        Select Case P_Bro_Or_Bre
            Case True
                dg_display.SetRowAsHeader(0, 0)
                dg_display.SetRowAsHeader(2, 0)
            Case False
                dg_display.SetRowAsHeader(0, 0)
                dg_display.SetRowAsHeader(3, 0)
        End Select
        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        Select Case P_Bro_Or_Bre
            Case True
                ' Caption row, totals row, caption row and four scale rows; with 2 scales the last
                ' two rows are left unwritten here.
                m_intTableTotalRows = 7
            Case False
                m_intTableTotalRows = 8
        End Select
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim i As Integer
        Select Case P_Bro_Or_Bre
            Case True

                ' Caption keys are "HotKeyBirdScalePerBro0" to "HotKeyBirdScalePerBro4", one per
                ' column.
                For i = 0 To m_intTableTotalColumns - 1
                    dg_table(0, i) = Language("HotKeyBirdScalePerBro" & CStr(i))
                Next

                ' Only totals entry 0 is shown in this layout; weights are in thousandths, so 2150
                ' is passed as 2.15.
                dg_table(1, 0) = WeightToView(CSng(m_TotalScale.AverageWeight(0) / 1000))
                dg_table(1, 1) = WeightToView(CSng(m_TotalScale.DailyGain(0) / 1000))
                dg_table(1, 2) = m_TotalScale.Uniformity(0)
                dg_table(1, 3) = WeightToView(CSng(m_TotalScale.ReferenceWeight(0) / 1000))
                dg_table(1, 4) = WeightToView(CSng(m_TotalScale.CurveOffset(0) / 1000))
                For i = 0 To m_intTableTotalColumns - 1
                    dg_table(2, i) = Language("HotKeyBirdScaleTotalBro" & CStr(i))
                Next
                ' The last caption of row 2 is overwritten with "---", and the last column of each
                ' scale row is "---".
                dg_table(2, (m_intTableTotalColumns - 1)) = "---"
                For i = 0 To m_intTotalBirdScales - 1
                    ' Scale rows start at row 3 and show 1-based scale numbers.
                    dg_table(i + 3, 0) = i + 1
                    dg_table(i + 3, 1) = WeightToView(CSng(m_PerScale.AverageWeight(i) / 1000))
                    dg_table(i + 3, 2) = m_PerScale.NumberOfWeights(i)
                    dg_table(i + 3, 3) = WeightToView(CSng(m_PerScale.LastWeight(i) / 1000))
                    dg_table(i + 3, m_intTableTotalColumns - 1) = "---"
                Next

            Case False
                dg_table(0, 0) = ""
                ' Columns 1 to 3 get keys "HotKeyBirdScalePerBre0" to "HotKeyBirdScalePerBre2";
                ' the corner and column 4 stay blank.
                For i = 1 To m_intTableTotalColumns - 2
                    dg_table(0, i) = Language("HotKeyBirdScalePerBre" & CStr(i - 1))
                Next
                dg_table(0, 4) = ""

                ' Totals entry 0 fills the female row and entry 1 the male row.
                dg_table(1, 0) = Language("PP_Female")
                dg_table(1, 1) = WeightToView(CSng(m_TotalScale.AverageWeight(0) / 1000))
                dg_table(1, 2) = m_TotalScale.Uniformity(0)
                dg_table(1, 3) = WeightToView(CSng(m_TotalScale.ReferenceWeight(0) / 1000))
                dg_table(1, 4) = "---"

                dg_table(2, 0) = Language("PP_Male")
                dg_table(2, 1) = WeightToView(CSng(m_TotalScale.AverageWeight(1) / 1000))
                dg_table(2, 2) = m_TotalScale.Uniformity(1)
                dg_table(2, 3) = WeightToView(CSng(m_TotalScale.ReferenceWeight(1) / 1000))
                dg_table(2, 4) = "---"

                ' Row 3 captions use keys "HotKeyBirdScalePerBre3" to "HotKeyBirdScalePerBre7".
                For i = 0 To m_intTableTotalColumns - 1
                    dg_table(3, i) = Language("HotKeyBirdScalePerBre" & CStr(i + 3))
                Next

                For i = 0 To m_intTotalBirdScales - 1
                    dg_table(i + 4, 0) = i + 1
                    ' The gender value picks its caption by key, e.g. 1 gives
                    ' "HotKeyBirdScaleBreeder1".
                    dg_table(i + 4, 1) = Language("HotKeyBirdScaleBreeder" & CStr(m_PerScale.Gender(i)))
                    dg_table(i + 4, 2) = WeightToView(CSng(m_PerScale.AverageWeight(i) / 1000))
                    dg_table(i + 4, 3) = m_PerScale.NumberOfWeights(i)
                    dg_table(i + 4, 4) = WeightToView(CSng(m_PerScale.LastWeight(i) / 1000))
                Next

        End Select
    End Sub
End Class
