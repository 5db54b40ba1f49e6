' Reads humidity test readings under command 64 and shows them in a read-only grid of three rows
' and two columns, with a chart view. Table_Version 1 exchanges three humidity Shorts. Any other
' version exchanges four: index 2 may hold CO2, and index 3 flags whether it does. CopyData fills
' the array for the current version from conv_buf, ConvertDataFromStructureToDataTable scales each
' raw value into column 1, and PrepareGridForDisplay sets headers, alignment and row numbers.
Imports DalnoMex
Imports SolnoLio

Public Class TestHumidity
    Inherits SolnoLio.cAC2000Table

    Structure test_Humid_Struct
        Public Humid() As Short  'Array of Humidity In %
        Sub Init()
            ' Upper bound 2 gives three elements, one per grid row.
            ReDim Humid(2)
        End Sub
    End Structure

    Structure test_Humid_CO2_Struct
        Public Humid_Co2() As Short      'Array of CO2 In ppm
        Sub init()
            ' Four elements: three displayed rows plus index 3, which UpdateDataGridVer2 checks
            ' for the -1 marker.
            ReDim Humid_Co2(3)
        End Sub
    End Structure

    Public m_structHumid As test_Humid_Struct
    Public m_structHumid_Co2 As test_Humid_CO2_Struct



    Public Sub New()
        m_intTableCommandID = 64
        m_structHumid.Init()
        m_structHumid_Co2.init()
        m_boolRefreshTable = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Every version other than 1 uses the four-element layout, so both the byte copy and the
        ' display follow Ver2.
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case Else
                CopyDataVer2(data_direction)
        End Select
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        Dim byte_count As Integer = 1
        ' The loop length comes from the array, so the number of Shorts read or written follows
        ' the ReDim size.
        For i As Integer = 0 To m_structHumid.Humid.Length - 1
            ElementConverter(conv_buf, m_structHumid.Humid(i), data_direction, byte_count, IsBigEndian)
        Next
    End Sub

    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Dim byte_count As Integer = 1
        For i As Integer = 0 To m_structHumid_Co2.Humid_Co2.Length - 1
            ElementConverter(conv_buf, m_structHumid_Co2.Humid_Co2(i), data_direction, byte_count, IsBigEndian)
        Next


    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Select Case Table_Version
            Case 1
                Return DisplayDataGridVer1(dg_display)
            Case Else
                Return DisplayDataGridVer2(dg_display)
        End Select
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean


        For i As Integer = 0 To m_intTableTotalColumns - 1

            dg_display.TheDataGrid.Columns(i).HeaderText = Language("Ac2_HumidTest_Col" & i).ToString


            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        'Active read only / not_active
        dg_display.TheDataGrid.ReadOnly = True

        dg_display.ColumnFormat(0) = "{0.0}"
        dg_display.ColumnFormat(1) = "{0.0}"
        ' Writes the row numbers 1 to 4 as text into column 0.
        For i As Integer = 0 To 3
            dg_display.Item(i, 0) = (i + 1).ToString
        Next
        Return True
    End Function

    Private Function DisplayDataGridVer2(ByRef dg_display As datagridDisplay) As Boolean

        For i As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("Ac2_HumidTest_Col" & i).ToString
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        ' After centering every column, version 2 left-aligns column 0.
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        'Active read only / not_active
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.ColumnFormat(0) = "{0.0}"
        dg_display.ColumnFormat(1) = "{0.0}"

        For i As Integer = 0 To 3
            dg_display.Item(i, 0) = (i + 1).ToString
        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        ' Column 0 is the row number and column 1 the converted reading.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 3

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
            Case Else
                UpdateDataGridVer2(dg_table)
        End Select

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        For i As Integer = 0 To m_intTableTotalRows - 1
            ' There are three scalings, checked in this order. ControllerType 8 divides by 10.24
            ' (512 gives 50.0). ControllerType 31, ACType 2 or major version 8 and up multiply by
            ' 0.163 through A_D_Hum (400 gives 65.2). Anything else divides by AD_HUM.
            If ControllerType = 8 Then
                dg_table(i, 1) = Format(m_structHumid.Humid(i) / 10.24, "0.0")
            Else
                If ControllerType = 31 Or ACType = 2 Or ControllerVersionMajor >= 8 Then
                    dg_table(i, 1) = Format(A_D_Hum(m_structHumid.Humid(i)), "0.0")
                Else
                    dg_table(i, 1) = Format(m_structHumid.Humid(i) / AD_HUM, "0.0")
                End If
            End If
        Next

        UpdateHelpArray(dg_table)


    End Sub

    Private Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)

        ' A -1 in index 3 marks data without CO2, so all three rows are scaled as humidity.
        ' Otherwise row 2 is CO2 shown unscaled as whole ppm (1850 shows as "1850"), and rows 0
        ' and 1 use the humidity scalings.
        If m_structHumid_Co2.Humid_Co2(3) = -1 Then 'old versions has -1
            For i As Integer = 0 To m_intTableTotalRows - 1

                If ControllerType = 8 Then

                    dg_table(i, 1) = Format(m_structHumid_Co2.Humid_Co2(i) / 10.24, "0.0")
                Else
                    If ControllerType = 31 Or ACType = 2 Or ControllerVersionMajor >= 8 Then
                        dg_table(i, 1) = Format(A_D_Hum(m_structHumid_Co2.Humid_Co2(i)), "0.0")
                    Else

                        dg_table(i, 1) = Format(m_structHumid_Co2.Humid_Co2(i) / AD_HUM, "0.0")
                    End If
                End If
            Next
        Else
            For i As Integer = 0 To m_intTableTotalRows - 1
                If i = 2 Then 'CO2
                    dg_table(i, 1) = Format(m_structHumid_Co2.Humid_Co2(2), "0")
                Else
                    If ControllerType = 8 Then
                        dg_table(i, 1) = Format(m_structHumid_Co2.Humid_Co2(i) / 10.24, "0.0")
                    Else
                        If ControllerType = 31 Or ACType = 2 Or ControllerVersionMajor >= 8 Then
                            dg_table(i, 1) = Format(A_D_Hum(m_structHumid_Co2.Humid_Co2(i)), "0.0")
                        Else
                            dg_table(i, 1) = Format(m_structHumid_Co2.Humid_Co2(i) / AD_HUM, "0.0")
                        End If
                    End If
                End If

            Next

        End If

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)


    End Sub

    ''' <summary>
    ''' Linear scale of the raw reading; the Short argument is widened to Single.
    ''' </summary>
    Private Function A_D_Hum(ByVal atd As Single) As Single
        Return (atd * 0.163)
    End Function


    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim DtChart As New DataTable
        ' The chart gets its own copy of the grid's DataTable, so later grid changes do not reach
        ' it.
        DtChart = dg_table.GetDataTable.Copy

        m_objChart = New ZalviNo.Chart(DtChart, form_title, file_path, TableCaption, 39, 0)

        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True

        m_objChart.InitializeChart()


        m_objChart.ShowChart()

        Return True
    End Function

End Class
