' Holds one configuration table in two layouts and moves it between a byte buffer, an editable
' two-column grid and typed properties. Every public operation branches on Table_Version. Version
' 2 data lives in Config_struct, and version 3 data lives in Config_struct_NEW, which adds two
' analog output selectors and has no vent speed byte. InitializeTable must run first, because it
' sizes the arrays that CopyData, the grid fill and UpdateStruct index. Data enters the structure
' through CopyData, goes out to the grid through ConvertDataFromStructureToDataTable, passes
' through ValueValidation as cells are edited, and returns to the structure through UpdateStruct.
Imports System.Windows.Forms
Imports DalnoMex


''' <summary>
''' Version 2 grid rows are: 0 empty house, 1 measure, 2 levels, 3 vent speed, 4 tunnel level, 5
''' zones, 6 heating curve, then 7 to 16 alternating open and close values for five pairs. Version 3
''' inserts two analog output rows at 3 and 4, which pushes every later row down by one for a total
''' of 18.
''' </summary>
Public Class Configuration
    Inherits SolnoLio.cAC2000Table

#Region "Private members"

    ''' <summary>
    ''' Layout used when Table_Version is below 3. Its arrays stay Nothing until initiliaze is
    ''' called on it.
    ''' </summary>
    Private Config_struct As Config
    ''' <summary>
    ''' Layout used when Table_Version is 3. InitializeTable and CopyData touch only the structure
    ''' that matches the version.
    ''' </summary>
    Private Config_struct_NEW As Config_NEW
#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Each getter reads the structure that matches Table_Version, and versions below 3 share the
    ''' older layout. A version above 3 matches no case, so the getter returns the type's default
    ''' value.
    ''' </summary>
    Public ReadOnly Property Levels() As Byte
        Get
            Select Case Me.Table_Version
                Case Is < 3      '2
                    Return Config_struct.levels

                Case 3
                    Return Config_struct_NEW.levels
            End Select
        End Get
    End Property


    Public ReadOnly Property TunnelsLevel() As Byte
        Get
            Select Case Me.Table_Version
                Case Is < 3      'ver 2
                    Return Config_struct.tunnel_level

                Case 3
                    Return Config_struct_NEW.tunnel_level
            End Select
        End Get
    End Property


    ''' <summary>
    ''' Translates the stored measure byte: 0 gives Celsius, and any other value, for example 1,
    ''' gives Fahrenheit.
    ''' </summary>
    Public ReadOnly Property ConfigTempUnit() As TempUnits
        Get
            Select Case Me.Table_Version
                Case Is < 3
                    If Config_struct.measure = 0 Then
                        Return TempUnits.C
                    Else
                        Return TempUnits.F
                    End If
                Case 3
                    If Config_struct_NEW.measure = 0 Then
                        Return TempUnits.C
                    Else
                        Return TempUnits.F
                    End If

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Return the feed method being used : 
    ''' example : feed method used is elko or not  AC_Menu_7_4 -> lFeeding_By_Elko
    ''' </summary>

    Public ReadOnly Property FeedMethod() As TempUnits
        Get
            Select Case Me.Table_Version
                Case Is < 3
                    Return Config_struct.feed_method
                Case 3
                    Return Config_struct_NEW.feed_method
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Unlike ConfigTempUnit, returns the raw measure byte converted to TempUnits without mapping.
    ''' The result is whichever enum member has that numeric value.
    ''' </summary>
    Public ReadOnly Property Measure() As TempUnits
        Get
            Select Case Me.Table_Version
                Case Is < 3      '2
                    Return Config_struct.measure
                Case 3
                    Return Config_struct_NEW.measure
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Returns the empty-house byte as stored, where 1 is the value the grid shows as the
    ''' Ac2_Yes_No0 choice.
    ''' </summary>
    Public ReadOnly Property EmptyHouse() As TempUnits
        Get
            Select Case Me.Table_Version
                Case Is < 3      '2
                    Return Config_struct.empty_house
                Case 3
                    Return Config_struct_NEW.empty_house
            End Select
        End Get
    End Property

#End Region

#Region "Members of the base class that must be overriden"

    ''' <summary>
    ''' Sets command ID 18 and the table name for the base class, and turns on enable_send_to.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 18
        m_strTableName = "AC_Menu_6_1"
        enable_send_to = True

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        ' Runs the base initialization before Table_Version is read, then gives the matching
        ' structure its arrays. Any version other than 3 prepares the older layout, while the
        ' other dispatch methods handle only versions 2 and 3.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Select Case Me.Table_Version
            Case 3
                Config_struct_NEW.initiliaze()
            Case Else
                Config_struct.initiliaze()
        End Select


    End Sub

    ''' <summary>
    ''' Reads from or writes to conv_buf depending on data_direction. Versions other than 2 and 3
    ''' leave the buffer untouched.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case Me.Table_Version
            Case 2
                CopyDataVer2(data_direction)
            Case 3
                CopyDataVer3(data_direction)
        End Select

    End Sub

    ''' <summary>
    ''' The call order fixes the field order in the buffer, so reordering these lines changes the
    ''' byte layout: measure, speed, auto_reduction, feed_method, tunnel_level, levels, zones, five
    ''' open values, five close values, then empty_house.
    ''' </summary>
    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Dim i As Integer
        Utilities.ElementConverter(conv_buf, Config_struct.measure, data_direction, 1, IsBigEndian)
        Utilities.ElementConverter(conv_buf, Config_struct.speed, data_direction, 1, IsBigEndian)
        Utilities.ElementConverter(conv_buf, Config_struct.auto_reduction, data_direction, 1, IsBigEndian)
        Utilities.ElementConverter(conv_buf, Config_struct.feed_method, data_direction, 1, IsBigEndian)
        Utilities.ElementConverter(conv_buf, Config_struct.tunnel_level, data_direction, 1, IsBigEndian)
        Utilities.ElementConverter(conv_buf, Config_struct.levels, data_direction, 1, IsBigEndian)
        Utilities.ElementConverter(conv_buf, Config_struct.zones, data_direction, 1, IsBigEndian)

        ' open and close must already hold five elements from initiliaze. An unsized array is
        ' Nothing, and reading Length on it would throw.
        For i = 0 To Config_struct.open.Length - 1
            Utilities.ElementConverter(conv_buf, Config_struct.open(i), data_direction, 1, IsBigEndian)
        Next

        For i = 0 To Config_struct.close.Length - 1
            Utilities.ElementConverter(conv_buf, Config_struct.close(i), data_direction, 1, IsBigEndian)
        Next

        Utilities.ElementConverter(conv_buf, Config_struct.empty_house, data_direction, 1, IsBigEndian)

    End Sub

    ''' <summary>
    ''' Matches version 2, except that the two analog_out bytes replace speed right after measure,
    ''' so every later field moves.
    ''' </summary>
    Private Sub CopyDataVer3(ByVal data_direction As DataDirection)
        Dim i As Integer
        Utilities.ElementConverter(conv_buf, Config_struct_NEW.measure, data_direction, 1, IsBigEndian)


        For i = 0 To Config_struct_NEW.analog_out.Length - 1
            Utilities.ElementConverter(conv_buf, Config_struct_NEW.analog_out(i), data_direction, 1, IsBigEndian)
        Next


        Utilities.ElementConverter(conv_buf, Config_struct_NEW.auto_reduction, data_direction, 1, IsBigEndian)
        Utilities.ElementConverter(conv_buf, Config_struct_NEW.feed_method, data_direction, 1, IsBigEndian)
        Utilities.ElementConverter(conv_buf, Config_struct_NEW.tunnel_level, data_direction, 1, IsBigEndian)
        Utilities.ElementConverter(conv_buf, Config_struct_NEW.levels, data_direction, 1, IsBigEndian)
        Utilities.ElementConverter(conv_buf, Config_struct_NEW.zones, data_direction, 1, IsBigEndian)

        For i = 0 To Config_struct_NEW.open.Length - 1
            Utilities.ElementConverter(conv_buf, Config_struct_NEW.open(i), data_direction, 1, IsBigEndian)
        Next

        For i = 0 To Config_struct_NEW.close.Length - 1
            Utilities.ElementConverter(conv_buf, Config_struct_NEW.close(i), data_direction, 1, IsBigEndian)
        Next

        Utilities.ElementConverter(conv_buf, Config_struct_NEW.empty_house, data_direction, 1, IsBigEndian)

    End Sub

    ''' <summary>
    ''' Configures the grid's columns and combo-box cells. For any other version the function
    ''' returns False, the Boolean default.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Select Case Me.Table_Version
            Case 2
                Return DisplayDataGridVer2(dg_display)
            Case 3
                Return DisplayDataGridVer3(dg_display)

        End Select

    End Function

    Private Function DisplayDataGridVer2(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer

        ' Column 0 holds the fixed row labels and is read-only, while column 1 holds the editable
        ' values.
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("Ac2_Config_Col1").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("Ac2_Config_Col2").ToString

        'empty house
        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
        ' Repeated assignments to ComboCellList build the list in order, so list position matches
        ' the digit in each key. Here Ac2_Yes_No0 comes first.
        For i = 0 To 1
            dg_display.ComboCellList(0, 1) = Language("Ac2_Yes_No" & i.ToString)
        Next

        'measure
        dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
        For i = 0 To 1
            dg_display.ComboCellList(1, 1) = Language("Measure" & i.ToString)
        Next

        'vent speed
        dg_display.CellPresentation(3, 1) = New DataGridViewComboBoxCell

        ' Three vent speed choices are offered for controller type 2 with major version 7 and for
        ' controller type 8, and every other controller gets two. For example, type 2 with major 6
        ' lists only Ac2_Config_Vent0 and Ac2_Config_Vent1.
        If (Me.ControllerType = 2 And Me.ControllerVersionMajor = 7) Or (Me.ControllerType = 8) Then
            For i = 0 To 2
                dg_display.ComboCellList(3, 1) = Language("Ac2_Config_Vent" & i.ToString)
            Next
        Else
            For i = 0 To 1
                dg_display.ComboCellList(3, 1) = Language("Ac2_Config_Vent" & i.ToString)
            Next
        End If

        'heating_curve

        dg_display.CellPresentation(6, 1) = New DataGridViewComboBoxCell

        ' A third curve choice, Curve2, is offered only when MinMaxMode is 1.
        If Me.MinMaxMode = 1 Then
            For i = 0 To 2
                dg_display.ComboCellList(6, 1) = Language("Curve" & i.ToString)
            Next
        Else
            For i = 0 To 1
                dg_display.ComboCellList(6, 1) = Language("Curve" & i.ToString)
            Next

        End If

        ' Formats row 0 of the value column with no decimals.
        dg_display.CellFormat(0, 1) = "{0:0}"

        Return True
    End Function

    ''' <summary>
    ''' Same setup as version 2, with the curve combo moved to row 7 by the two analog output rows.
    ''' </summary>
    Private Function DisplayDataGridVer3(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("Ac2_Config_Col1").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("Ac2_Config_Col2").ToString

        'empty house
        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
        For i = 0 To 1
            dg_display.ComboCellList(0, 1) = Language("Ac2_Yes_No" & i.ToString)
        Next

        'measure
        dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
        For i = 0 To 1
            dg_display.ComboCellList(1, 1) = Language("Measure" & i.ToString)
        Next

        'analog out 0
        dg_display.CellPresentation(3, 1) = New DataGridViewComboBoxCell
        ' The four items are added in the order GetAnalogOutputSelect maps codes, 0 None through 3
        ' VariableHeat, so list position and stored code agree.
        dg_display.ComboCellList(3, 1) = Language("None")
        dg_display.ComboCellList(3, 1) = Language("VariableFan")
        dg_display.ComboCellList(3, 1) = Language("Light")
        dg_display.ComboCellList(3, 1) = Language("VariableHeat")

        'analog out 1
        dg_display.CellPresentation(4, 1) = New DataGridViewComboBoxCell
        dg_display.ComboCellList(4, 1) = Language("None")
        dg_display.ComboCellList(4, 1) = Language("VariableFan")
        dg_display.ComboCellList(4, 1) = Language("Light")
        dg_display.ComboCellList(4, 1) = Language("VariableHeat")

        'heating_curve
        dg_display.CellPresentation(7, 1) = New DataGridViewComboBoxCell

        If Me.MinMaxMode = 1 Then
            For i = 0 To 2
                dg_display.ComboCellList(7, 1) = Language("Curve" & i.ToString)
            Next
        Else
            For i = 0 To 1
                dg_display.ComboCellList(7, 1) = Language("Curve" & i.ToString)
            Next

        End If

        dg_display.CellFormat(0, 1) = "{0:0}"

        Return True
    End Function


    ''' <summary>
    ''' Needs Table_Version already set. Version 3 adds one row beyond the base 17 for the extra
    ''' analog output, giving 18.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 2 '2 columns
        m_intTableTotalRows = 17   '17 rows 
        'version 3
        If Me.Table_Version = 3 Then
            m_intTableTotalRows += 1
        End If

    End Sub

    ''' <summary>
    ''' Fills the grid from whichever structure the version uses.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Select Case Me.Table_Version
            Case 2
                UpdateDataGridVer2(dg_table)
            Case 3
                UpdateDataGridVer3(dg_table)
        End Select
    End Sub


    Private Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)
        Dim i As Integer

        ' Labels come from keys Ac2_Config_Row0 through Ac2_Config_Row16, one per row.
        For i = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = Language("Ac2_Config_Row" & i)
        Next i

        ' The stored flag maps inversely to the key digit: empty_house 1 shows Ac2_Yes_No0, and
        ' any other value, including 0, shows Ac2_Yes_No1. UpdateStructVer2 applies the reverse
        ' mapping.
        If Config_struct.empty_house = 1 Then
            dg_table(0, 1) = Language("Ac2_Yes_No0")
        Else
            dg_table(0, 1) = Language("Ac2_Yes_No1")
        End If

        dg_table(1, 1) = Language("Measure" & Config_struct.measure)
        dg_table(2, 1) = Config_struct.levels
        ' Coded bytes are shown by appending the code to a key. For example, speed 1 displays
        ' Ac2_Config_Vent1 and auto_reduction 2 displays Curve2.
        dg_table(3, 1) = Language("Ac2_Config_Vent" & Config_struct.speed)
        dg_table(4, 1) = Config_struct.tunnel_level
        dg_table(5, 1) = Config_struct.zones
        dg_table(6, 1) = Language("Curve" & Config_struct.auto_reduction)

        ' Open and close values alternate, so pair n lands in rows 7 + 2n and 8 + 2n. For n = 2
        ' that is rows 11 and 12.
        dg_table(7, 1) = Config_struct.open(0)
        dg_table(8, 1) = Config_struct.close(0)
        dg_table(9, 1) = Config_struct.open(1)
        dg_table(10, 1) = Config_struct.close(1)
        dg_table(11, 1) = Config_struct.open(2)
        dg_table(12, 1) = Config_struct.close(2)
        dg_table(13, 1) = Config_struct.open(3)
        dg_table(14, 1) = Config_struct.close(3)
        dg_table(15, 1) = Config_struct.open(4)
        dg_table(16, 1) = Config_struct.close(4)

        ' Called last, once every value cell holds its loaded value. help_array is what
        ' ValueValidation restores on bad input.
        UpdateHelpArray(dg_table)
    End Sub
    Private Sub UpdateDataGridVer3(ByRef dg_table As datagridTable)
        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1
            ' Version 3 labels use keys with a _Ver3 suffix, such as Ac2_Config_Row3_Ver3.
            dg_table(i, 0) = Language("Ac2_Config_Row" & i & "_Ver3")
        Next i

        If Config_struct_NEW.empty_house = 1 Then
            dg_table(0, 1) = Language("Ac2_Yes_No0")
        Else
            dg_table(0, 1) = Language("Ac2_Yes_No1")
        End If

        dg_table(1, 1) = Language("Measure" & Config_struct_NEW.measure)
        dg_table(2, 1) = Config_struct_NEW.levels
        ' A code outside 0 to 3 displays as the empty initial value of ans.
        dg_table(3, 1) = GetAnalogOutputSelect(Config_struct_NEW.analog_out(0))
        dg_table(4, 1) = GetAnalogOutputSelect(Config_struct_NEW.analog_out(1))
        dg_table(5, 1) = Config_struct_NEW.tunnel_level
        dg_table(6, 1) = Config_struct_NEW.zones
        dg_table(7, 1) = Language("Curve" & Config_struct_NEW.auto_reduction)

        ' Here pair n lands in rows 8 + 2n and 9 + 2n, one row below version 2.
        dg_table(8, 1) = Config_struct_NEW.open(0)
        dg_table(9, 1) = Config_struct_NEW.close(0)
        dg_table(10, 1) = Config_struct_NEW.open(1)
        dg_table(11, 1) = Config_struct_NEW.close(1)
        dg_table(12, 1) = Config_struct_NEW.open(2)
        dg_table(13, 1) = Config_struct_NEW.close(2)
        dg_table(14, 1) = Config_struct_NEW.open(3)
        dg_table(15, 1) = Config_struct_NEW.close(3)
        dg_table(16, 1) = Config_struct_NEW.open(4)
        dg_table(17, 1) = Config_struct_NEW.close(4)

        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Maps an analog output code to its translated label. Codes 0 to 3 map in order, and anything
    ''' else returns ans unchanged.
    ''' </summary>
    Private Function GetAnalogOutputSelect(ByVal analog_output As Byte) As String

        Dim ans As String = ""
        Select Case analog_output
            Case 0
                ans = Language("None")

            Case 1
                ans = Language("VariableFan")

            Case 2
                ans = Language("Light")

            Case 3
                ans = Language("VariableHeat")

        End Select

        Return ans

    End Function
    ''' <summary>
    ''' Copies the edited grid back into the structure. AbortTransmit is not changed here.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Me.Table_Version
            Case 2
                UpdateStructVer2(dg_table, dg_display)
            Case 3
                UpdateStructVer3(dg_table, dg_display)
        End Select

    End Sub

    Private Sub UpdateStructVer2(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Dim i As Integer

        ' Empty house becomes 1 only when the cell text matches the translated "Ac2_Yes_No0"
        ' item. Any other text stores 0.
        If dg_table(0, 1).ToString = Language("Ac2_Yes_No0").ToString Then
            Config_struct.empty_house = "1"
        Else
            Config_struct.empty_house = "0"
        End If


        ' Combo rows are read from dg_display, while numeric rows come from dg_table. The
        ' assignments convert the values to Byte, so a value outside 0 to 255 raises an overflow.
        Config_struct.measure = dg_display.Item(1, 1)
        Config_struct.levels = dg_table(2, 1)
        Config_struct.speed = dg_display.Item(3, 1)
        Config_struct.tunnel_level = dg_table(4, 1)
        Config_struct.zones = dg_table(5, 1)
        Config_struct.auto_reduction = dg_display.Item(6, 1)

        ' Open values are read from rows 7, 9, 11, 13 and 15, and close values from rows 8 to 16
        ' in steps of two, mirroring UpdateDataGridVer2.
        Dim row As Integer = 7
        For i = 0 To Config_struct.open.Length - 1
            Config_struct.open(i) = dg_table(row, 1)
            row += 2
        Next

        row = 8
        For i = 0 To Config_struct.close.Length - 1
            Config_struct.close(i) = dg_table(row, 1)
            row += 2
        Next
    End Sub
    Private Sub UpdateStructVer3(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Dim i As Integer

        ' Same inverse mapping as version 2: only the Ac2_Yes_No0 text stores 1.
        If dg_table(0, 1).ToString = Language("Ac2_Yes_No0").ToString Then
            Config_struct_NEW.empty_house = "1"
        Else
            Config_struct_NEW.empty_house = "0"
        End If

        Config_struct_NEW.measure = dg_display.Item(1, 1)
        Config_struct_NEW.levels = dg_table(2, 1)
        ' Both analog output selectors come from their combo cells in rows 3 and 4.
        Config_struct_NEW.analog_out(0) = dg_display.Item(3, 1)
        Config_struct_NEW.analog_out(1) = dg_display.Item(4, 1)
        Config_struct_NEW.tunnel_level = dg_table(5, 1)
        Config_struct_NEW.zones = dg_table(6, 1)
        Config_struct_NEW.auto_reduction = dg_display.Item(7, 1)

        ' Open values come from rows 8, 10, 12, 14 and 16, and close values from rows 9 to 17.
        Dim row As Integer = 8
        For i = 0 To Config_struct_NEW.open.Length - 1
            Config_struct_NEW.open(i) = dg_table(row, 1)
            row += 2
        Next

        row = 9
        For i = 0 To Config_struct_NEW.close.Length - 1
            Config_struct_NEW.close(i) = dg_table(row, 1)
            row += 2
        Next
    End Sub

    ''' <summary>
    ''' Called for one edited cell. It either accepts the value into help_array or puts back the
    ''' previously accepted value.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case Me.Table_Version
            Case 2
                ValueValidationVer2(row_num, col_num, dg_table)
            Case 3
                ValueValidationVer3(row_num, col_num, dg_table)
        End Select


    End Sub

    Private Sub ValueValidationVer2(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val = 0
        Dim max_val = 0
        Dim val_to_check = dg_table(row_num, col_num)
        Select Case row_num
            ' Combo rows (empty house, measure, vent speed, curve) skip validation, because their
            ' values come from fixed lists.
            Case 0, 1, 3, 6
                Exit Sub
        End Select
        Try
            ' Text that is not numeric, fails CheckMinus, or makes either check throw is replaced
            ' by the last accepted value in help_array, and no message is shown.
            If Not (Utilities.CheckMinus(val_to_check)) Or Not IsNumeric(val_to_check) Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub

            End If
        Catch ex As Exception
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub

        End Try

        ' Ranges are levels and tunnel level 0 to 20, zones 1 to 6, and open and close 0 to 999. A
        ' row not listed keeps the 0 to 0 default. For example, entering 7 in row 5 is above 6, so
        ' a message shows 1 and 6 and the cell reverts.
        Select Case row_num
            Case 0
                min_val = 0
                max_val = 1
            Case 2
                min_val = 0
                max_val = 20
            Case 3
                min_val = 0
                max_val = 1
            Case 4
                min_val = 0
                max_val = 20
            Case 5
                'zones
                min_val = 1
                max_val = 6
            Case 7, 8, 9, 10, 11, 12, 13, 14, 15, 16
                'open-close windows
                min_val = 0
                max_val = 999
        End Select

        If Not Utilities.CheckMinMaxValue(val_to_check, min_val, max_val) Then
            Utilities.ShowMinMaxMsg(Language("Ac2_Msg0"), min_val, max_val)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        Else
            ' The accepted value becomes the new fallback for the next bad edit of this cell.
            help_array(row_num, col_num) = val_to_check

        End If

    End Sub

    ''' <summary>
    ''' Same procedure as version 2, applied to the version 3 rows. Combo rows 0, 1, 3, 4 and 7 are
    ''' skipped.
    ''' </summary>
    Private Sub ValueValidationVer3(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val = 0
        Dim max_val = 0
        Dim val_to_check = dg_table(row_num, col_num)
        Select Case row_num
            Case 0, 1, 3, 4, 7
                Exit Sub
        End Select
        Try
            If Not (Utilities.CheckMinus(val_to_check)) Or Not IsNumeric(val_to_check) Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub

            End If
        Catch ex As Exception
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub

        End Try

        ' Here rows 2 and 5 are levels and tunnel level, row 6 is zones, and rows 8 to 17 are open
        ' and close values.
        Select Case row_num
            Case 0
                min_val = 0
                max_val = 1
            Case 2, 5
                min_val = 0
                max_val = 20
            Case 6
                'zones
                min_val = 1
                max_val = 6
            Case 8, 9, 10, 11, 12, 13, 14, 15, 16, 17
                'open-close windows
                min_val = 0
                max_val = 999
        End Select

        If Not Utilities.CheckMinMaxValue(val_to_check, min_val, max_val) Then
            Utilities.ShowMinMaxMsg(Language("Ac2_Msg0"), min_val, max_val)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        Else
            help_array(row_num, col_num) = val_to_check

        End If

    End Sub

    ''' <summary>
    ''' Reports only the temperature unit, taken from the raw Measure value. The other arguments are
    ''' left as they were passed.
    ''' </summary>
    Public Overrides Sub UpdateVariables(ByRef temp_unit As TempUnits, ByRef weight_unit As WeightUnits, _
                        ByRef pressure_unit As PressureUnits, ByRef capacity_unit As CapcityUnits, _
                        ByRef length_unit As LengthUnits, ByRef Speed_unit As SpeedUnits, ByRef growing_zones As Byte, _
                        ByRef weather_station_number As Byte, ByRef rain_unit As RainUnits)

        temp_unit = Me.Measure

    End Sub

#End Region

#Region "Internal structure of the table"

    ''' <summary>
    ''' Version 2 in-memory layout. Its field order matches the order CopyDataVer2 serializes.
    ''' </summary>
    Structure Config
        Public measure As Byte
        Public speed As Byte
        Public auto_reduction As Byte
        Public feed_method As Byte
        Public tunnel_level As Byte
        Public levels As Byte
        Public zones As Byte
        Public open() As Short
        Public close() As Short
        Public empty_house As Byte
        ''' <summary>
        ''' ReDim open(4) gives five elements, indices 0 to 4, matching the five open/close grid row
        ''' pairs. It must run before CopyData or the grid methods touch the arrays.
        ''' </summary>
        Sub initiliaze()
            ReDim open(4)
            ReDim close(4)
        End Sub

    End Structure

    ''' <summary>
    ''' Version 3 layout, in which analog_out takes the place of speed.
    ''' </summary>
    Structure Config_NEW
        Public measure As Byte
        Public analog_out() As Byte
        Public auto_reduction As Byte
        Public feed_method As Byte
        Public tunnel_level As Byte
        Public levels As Byte
        Public zones As Byte
        Public open() As Short
        Public close() As Short
        Public empty_house As Byte
        Sub initiliaze()
            ' Two analog outputs, indices 0 and 1, matching grid rows 3 and 4.
            ReDim analog_out(1)
            ReDim open(4)
            ReDim close(4)
        End Sub

    End Structure

#End Region

End Class
