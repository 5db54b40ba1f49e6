' Shows the bird scale settings as a grid of label and value pairs, and copies values between that
' grid and the setting structure. The layout depends on the memory version and the scale mode.
' InitializeTable picks out the ReferenceWeight from the related objects and builds the caption.
' SetRowsAndColsNum, PrepareGridForDisplay and ConvertDataFromStructureToDataTable must agree on
' which row holds what, and UpdateStruct reads edits back from those same rows. ReferenceWeight
' holds two or four weights, sized by table version and controller type, and TransmitData sends it
' after the base setting succeeds.
Imports DalnoMex
Imports SolnoLio

''' <summary>
''' Represents the Bird Scale setting table in classic programmer
''' </summary>
Partial Public Class BirdScaleSetting
    Inherits GlobalSetting

    ''' <summary>
    ''' Set in InitializeTable from the related objects. The Sexed branches read and write weights 1
    ''' and 2 through it, or 1 to 4 after memory version 22, so it must be set before those branches
    ''' run.
    ''' </summary>
    Private m_objReferenceWeight As ReferenceWeight
    ''' <summary>
    ''' Set in InitializeTable: False for the controller types listed there, True for every other
    ''' type.
    ''' </summary>
    Private PP_Pro_Only As Boolean

    Sub New()
        MyBase.New()
        ' Column headers stay hidden; each row's label is written into column 0 by
        ' ConvertDataFromStructureToDataTable instead.
        Me._ShowColumnsHeader = False
    End Sub

    Public Overrides Property ScaleMode() As DalnoMex.ScaleMode
        Get
            ' Reads come from the program setup, while writes go to m_enumScaleMode, which is the
            ' value every layout, conversion and validation branch below tests.
            Return Me.m_objProgramSetup.ScaleMode
        End Get
        Set(ByVal value As DalnoMex.ScaleMode)
            Me.m_enumScaleMode = value
        End Set
    End Property

    ''' <summary>
    ''' The main procedure in the initialization process.
    ''' Used only when the table (from the programmer end) is created
    ''' </summary>
    ''' <remarks>Does not create the table in real time from the controller</remarks>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The base call runs first with the same arguments; the loop below then scans
        ' Me._RelatedObjects.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Dim i As Integer
        Dim obj_name As String

        ' Matches on the runtime type name, so only an object whose type is exactly
        ' ReferenceWeight is kept. If several match, the last one wins; if none matches,
        ' m_objReferenceWeight stays Nothing.
        For i = 0 To Me._RelatedObjects.Count - 1
            obj_name = Me._RelatedObjects(i).GetType.Name
            Select Case obj_name
                Case "ReferenceWeight"
                    m_objReferenceWeight = CType(Me._RelatedObjects(i), ReferenceWeight)
                Case Else

            End Select
        Next

        ' The same list of controller type values appears in ReferenceWeight.InitializeTable,
        ' where it selects the two-weight layout instead of four.
        Select Case m_enumPlatinumType
            Case CType(1101, ControllerType) To CType(1103, ControllerType), CType(1107, ControllerType) To CType(1109, ControllerType), CType(1117, ControllerType), CType(1118, ControllerType), CType(1120, ControllerType)

                PP_Pro_Only = False

            Case Else

                PP_Pro_Only = True

        End Select
        ' The language key ends with the scale mode's integer value. If that value is 2, the key
        ' is "PP_Sexed_Mixed2" and the caption becomes the table name followed by that text in
        ' parentheses.
        Me.m_strTableCaption = Me.m_strTableLangaugeName & " (" & Me.Language("PP_Sexed_Mixed" & Trim(CStr(CInt(Me.m_enumScaleMode))).ToString) & ")"

    End Sub

    ''' <summary>
    ''' Row indexes here must match those written by ConvertDataFromStructureToDataTable; a format
    ''' on a row outside the layout from SetRowsAndColsNum would target a row that does not exist.
    ''' Always returns True.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        ' The colon in this custom numeric format is a literal, so the number 930 shows as "09:30"
        ' and 75 as "00:75".
        dg_display.RowFormat(0) = "{0:00:00}"
        dg_display.RowFormat(1) = "{0:00:00}"
        Select Case Me.m_intMemoryVersion
            Case 1 To 22
                Select Case Me.m_enumScaleMode
                    Case ScaleMode.Sexed
                        dg_display.RowFormat(2) = "{0:0}"
                        dg_display.RowFormat(3) = "{0:0}"
                        ' Reference weights get two decimals in pounds and three otherwise, so 2.5
                        ' shows as "2.50" or "2.500".
                        If Me.m_objProgramSetup.WeightUnit = WeightUnits.lb Then
                            dg_display.RowFormat(4) = "{0:0.00}"
                            dg_display.RowFormat(5) = "{0:0.00}"
                        Else
                            dg_display.RowFormat(4) = "{0:0.000}"
                            dg_display.RowFormat(5) = "{0:0.000}"
                        End If

                    ' In versions 1 to 22, Mixed, Males and Females all share this eight-row
                    ' layout.
                    Case Else
                        ' Rows 2 and 5 carry only the Male and Female header labels and get no
                        ' value, so only rows 3, 4, 6 and 7 receive a whole-number format.
                        dg_display.SetRowAsHeader(2, 0) 'Merge two cells into one (Male Range header)
                        dg_display.SetRowAsHeader(5, 0) 'Merge two cells into one (Female Range header)
                        dg_display.RowFormat(3) = "{0:0}"
                        dg_display.RowFormat(4) = "{0:0}"
                        dg_display.RowFormat(6) = "{0:0}"
                        dg_display.RowFormat(7) = "{0:0}"
                End Select
            ' Later versions format each scale mode on its own. Sexed adds two more weight rows,
            ' and Males and Females use only the four-row layout.
            Case Else
                Select Case Me.m_enumScaleMode
                    Case ScaleMode.Sexed
                        dg_display.RowFormat(2) = "{0:0}"
                        dg_display.RowFormat(3) = "{0:0}"
                        If Me.m_objProgramSetup.WeightUnit = WeightUnits.lb Then
                            dg_display.RowFormat(4) = "{0:0.00}"
                            dg_display.RowFormat(5) = "{0:0.00}"
                            dg_display.RowFormat(6) = "{0:0.00}"
                            dg_display.RowFormat(7) = "{0:0.00}"
                        Else
                            dg_display.RowFormat(4) = "{0:0.000}"
                            dg_display.RowFormat(5) = "{0:0.000}"
                            dg_display.RowFormat(6) = "{0:0.000}"
                            dg_display.RowFormat(7) = "{0:0.000}"
                        End If

                    Case ScaleMode.Mixed
                        dg_display.SetRowAsHeader(2, 0) 'Merge two cells into one (Male Range header)
                        dg_display.SetRowAsHeader(5, 0) 'Merge two cells into one (Female Range header)
                        dg_display.RowFormat(3) = "{0:0}"
                        dg_display.RowFormat(4) = "{0:0}"
                        dg_display.RowFormat(6) = "{0:0}"
                        dg_display.RowFormat(7) = "{0:0}"

                    Case ScaleMode.Males
                        dg_display.RowFormat(2) = "{0:0}"
                        dg_display.RowFormat(3) = "{0:0}"

                    Case ScaleMode.Females
                        dg_display.RowFormat(2) = "{0:0}"
                        dg_display.RowFormat(3) = "{0:0}"
                End Select
        End Select


        Return True

    End Function

    ''' <summary>
    ''' Setts the number of rows and cols used for this table
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()
        ' Layouts: versions 1 to 22 have 6 rows for Sexed (times, high, low, two weights) and 8
        ' for every other mode (times, then header, high and low for males and for females). Later versions
        ' have 4 rows (times, high, low), or 8 for Sexed and Mixed.
        Me.m_intTableTotalColumns = 2
        Select Case Me.m_intMemoryVersion
            Case 1 To 22
                Me.m_intTableTotalRows = 6
                ' Example: memory version 10 in Mixed gives 6 + 2 = 8 rows, while version 30 in
                ' Males stays at 4 and version 30 in Sexed reaches 8.
                If Me.m_enumScaleMode <> ScaleMode.Sexed Then
                    Me.m_intTableTotalRows += 2
                End If

            Case Else
                Me.m_intTableTotalRows = 4
                Select Case Me.m_enumScaleMode
                    Case ScaleMode.Sexed, ScaleMode.Mixed
                        Me.m_intTableTotalRows += 4

                End Select

        End Select
    End Sub

    ''' <summary>
    ''' Writes Item(row, column): labels from the language table into column 0 and values into
    ''' column 1. The row positions must match PrepareGridForDisplay and UpdateStruct.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Try
            dg_table.Item(0, 0) = Me.Language.Item("BirdScaleSetting_StartTime")
            dg_table.Item(1, 0) = Me.Language.Item("BirdScaleSetting_EndTime")
            ' Begin and end times are stored as numbers and shown through FromNumToTime;
            ' UpdateStruct reverses this with FromTimeToNum.
            dg_table.Item(0, 1) = Utilities.FromNumToTime(Me.m_structGlobalSetting.BeginTime)
            dg_table.Item(1, 1) = Utilities.FromNumToTime(Me.m_structGlobalSetting.EndTime)
            Select Case Me.m_intMemoryVersion
                Case 1 To 22
                    Select Case Me.m_enumScaleMode
                        Case ScaleMode.Sexed
                            dg_table.Item(2, 0) = Me.Language.Item("BirdScaleSetting_HiRangeForSexed")
                            dg_table.Item(3, 0) = Me.Language.Item("BirdScaleSetting_LowRangeForSexed")
                            dg_table.Item(4, 0) = Me.Language.Item("BirdScaleSetting_ReferenceWeight1")
                            dg_table.Item(5, 0) = Me.Language.Item("BirdScaleSetting_ReferenceWeight2")

                            dg_table.Item(2, 1) = Me.m_structGlobalSetting.HiRangeForSexed
                            dg_table.Item(3, 1) = Me.m_structGlobalSetting.LowRangeForSexed
                            ' WeightToView is called with False on each stored weight. This needs
                            ' m_objReferenceWeight to be set, or the access throws and is caught
                            ' below.
                            dg_table.Item(4, 1) = Me.WeightToView(Me.m_objReferenceWeight.Weight(1), False)
                            dg_table.Item(5, 1) = Me.WeightToView(Me.m_objReferenceWeight.Weight(2), False)
                        Case Else
                            dg_table.Item(2, 0) = Me.Language.Item("BirdScaleSetting_MaleRangeHeader")
                            dg_table.Item(3, 0) = Me.Language.Item("BirdScaleSetting_HiRangeForMixed")
                            dg_table.Item(4, 0) = Me.Language.Item("BirdScaleSetting_LowRangeForMixed")
                            dg_table.Item(5, 0) = Me.Language.Item("BirdScaleSetting_FemaleRangeHeader")
                            dg_table.Item(6, 0) = Me.Language.Item("BirdScaleSetting_HiRangeForMixed")
                            dg_table.Item(7, 0) = Me.Language.Item("BirdScaleSetting_LowRangeForMixed")

                            ' Header rows 2 and 5 get a label only, and their value cell is left
                            ' as it was.
                            dg_table.Item(3, 1) = Me.m_structGlobalSetting.MaleHiRangeForMixed
                            dg_table.Item(4, 1) = Me.m_structGlobalSetting.MaleLowRangeForMixed
                            dg_table.Item(6, 1) = Me.m_structGlobalSetting.FemaleHiRangeForMixed
                            dg_table.Item(7, 1) = Me.m_structGlobalSetting.FemaleLowRangeForMixed
                    End Select

                Case Else
                    Select Case Me.m_enumScaleMode
                        Case ScaleMode.Sexed
                            dg_table.Item(2, 0) = Me.Language.Item("BirdScaleSetting_HiRangeForSexed")
                            dg_table.Item(3, 0) = Me.Language.Item("BirdScaleSetting_LowRangeForSexed")
                            dg_table.Item(4, 0) = Me.Language.Item("BirdScaleSetting_ReferenceWeight1")
                            dg_table.Item(5, 0) = Me.Language.Item("BirdScaleSetting_ReferenceWeight2")
                            dg_table.Item(6, 0) = Me.Language.Item("BirdScaleSetting_ReferenceWeight3")
                            dg_table.Item(7, 0) = Me.Language.Item("BirdScaleSetting_ReferenceWeight4")

                            dg_table.Item(2, 1) = Me.m_structGlobalSetting.HiRangeForSexed
                            dg_table.Item(3, 1) = Me.m_structGlobalSetting.LowRangeForSexed
                            dg_table.Item(4, 1) = Me.WeightToView(Me.m_objReferenceWeight.Weight(1), False)
                            dg_table.Item(5, 1) = Me.WeightToView(Me.m_objReferenceWeight.Weight(2), False)
                            dg_table.Item(6, 1) = Me.WeightToView(Me.m_objReferenceWeight.Weight(3), False)
                            dg_table.Item(7, 1) = Me.WeightToView(Me.m_objReferenceWeight.Weight(4), False)
                        Case ScaleMode.Mixed
                            dg_table.Item(2, 0) = Me.Language.Item("BirdScaleSetting_MaleRangeHeader")
                            dg_table.Item(3, 0) = Me.Language.Item("BirdScaleSetting_HiRangeForMixed")
                            dg_table.Item(4, 0) = Me.Language.Item("BirdScaleSetting_LowRangeForMixed")
                            dg_table.Item(5, 0) = Me.Language.Item("BirdScaleSetting_FemaleRangeHeader")
                            dg_table.Item(6, 0) = Me.Language.Item("BirdScaleSetting_HiRangeForMixed")
                            dg_table.Item(7, 0) = Me.Language.Item("BirdScaleSetting_LowRangeForMixed")

                            dg_table.Item(3, 1) = Me.m_structGlobalSetting.MaleHiRangeForMixed
                            dg_table.Item(4, 1) = Me.m_structGlobalSetting.MaleLowRangeForMixed
                            dg_table.Item(6, 1) = Me.m_structGlobalSetting.FemaleHiRangeForMixed
                            dg_table.Item(7, 1) = Me.m_structGlobalSetting.FemaleLowRangeForMixed
                        Case ScaleMode.Males
                            ' Males and Females share the Mixed labels and use only rows 2 and 3.
                            dg_table.Item(2, 0) = Me.Language.Item("BirdScaleSetting_HiRangeForMixed")
                            dg_table.Item(3, 0) = Me.Language.Item("BirdScaleSetting_LowRangeForMixed")

                            dg_table.Item(2, 1) = Me.m_structGlobalSetting.FemaleHiRangeForMixed
                            dg_table.Item(3, 1) = Me.m_structGlobalSetting.FemaleLowRangeForMixed
                        Case ScaleMode.Females
                            dg_table.Item(2, 0) = Me.Language.Item("BirdScaleSetting_HiRangeForMixed")
                            dg_table.Item(3, 0) = Me.Language.Item("BirdScaleSetting_LowRangeForMixed")

                            dg_table.Item(2, 1) = Me.m_structGlobalSetting.MaleHiRangeForMixed
                            dg_table.Item(3, 1) = Me.m_structGlobalSetting.MaleLowRangeForMixed

                    End Select
            End Select
            ' Runs only if every row above was filled without error.
            MyBase.UpdateHelpArray(dg_table)

        Catch ex As Exception
            ' Any exception is shown in a message box and not rethrown, so the table may be left
            ' partly filled and the help array not updated.
            MessageBox.Show(ex.Message, "BirdScaleSetting_SEXED::UpdateDataGridVer5")
        End Try

    End Sub

    ''' <summary>
    ''' Updates the struture using the datagrid
    ''' </summary>
    ''' <param name="dg_table">The content is the values sent to the coneverter to change to bytes. 
    ''' Passing it by ref to save total of 8 bytes instead of sending another refence to this DataGridView inside 
    ''' the ElementConverter() function , inside Utilities.vb</param>
    ''' <remarks>for PP classic programmer</remarks>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Times and reference weights come from dg_table, while ranges come from dg_display. The
        ' rows are the same ones that ConvertDataFromStructureToDataTable filled.
        Me.m_structGlobalSetting.BeginTime = Utilities.FromTimeToNum(CStr(dg_table.Item(0, 1)))
        Me.m_structGlobalSetting.EndTime = Utilities.FromTimeToNum(CStr(dg_table.Item(1, 1)))
        Select Case Me.m_intMemoryVersion
            Case 1 To 22
                Select Case Me.m_enumScaleMode
                    Case ScaleMode.Sexed
                        ' CByte rounds to the nearest even whole number (12.5 gives 12) and throws
                        ' for values outside 0 to 255 or for text that is not a number. Nothing in
                        ' this method catches that.
                        Me.m_structGlobalSetting.HiRangeForSexed = CByte(dg_display.Item(2, 1))
                        Me.m_structGlobalSetting.LowRangeForSexed = CByte(dg_display.Item(3, 1))
                        ' Each weight passes through CSng and then WeightToTransmit before it is
                        ' stored in ReferenceWeight, which is the reverse of WeightToView.
                        Me.m_objReferenceWeight.Weight(1) = Me.WeightToTransmit(CSng(dg_table.Item(4, 1)))
                        Me.m_objReferenceWeight.Weight(2) = Me.WeightToTransmit(CSng(dg_table.Item(5, 1)))

                    Case Else
                        Me.m_structGlobalSetting.MaleHiRangeForMixed = CByte(dg_display.Item(3, 1))
                        Me.m_structGlobalSetting.MaleLowRangeForMixed = CByte(dg_display.Item(4, 1))
                        Me.m_structGlobalSetting.FemaleHiRangeForMixed = CByte(dg_display.Item(6, 1))
                        Me.m_structGlobalSetting.FemaleLowRangeForMixed = CByte(dg_display.Item(7, 1))
                End Select

            Case Else
                Select Case Me.m_enumScaleMode
                    Case ScaleMode.Sexed
                        Me.m_structGlobalSetting.HiRangeForSexed = CByte(dg_display.Item(2, 1))
                        Me.m_structGlobalSetting.LowRangeForSexed = CByte(dg_display.Item(3, 1))
                        ' The Weight setter stores an index only up to the ReferenceWeight's
                        ' Reference_Size; beyond that it shows a message and keeps nothing.
                        Me.m_objReferenceWeight.Weight(1) = Me.WeightToTransmit(CSng(dg_table.Item(4, 1)))
                        Me.m_objReferenceWeight.Weight(2) = Me.WeightToTransmit(CSng(dg_table.Item(5, 1)))
                        Me.m_objReferenceWeight.Weight(3) = Me.WeightToTransmit(CSng(dg_table.Item(6, 1)))
                        Me.m_objReferenceWeight.Weight(4) = Me.WeightToTransmit(CSng(dg_table.Item(7, 1)))

                    Case ScaleMode.Mixed
                        Me.m_structGlobalSetting.MaleHiRangeForMixed = CByte(dg_display.Item(3, 1))
                        Me.m_structGlobalSetting.MaleLowRangeForMixed = CByte(dg_display.Item(4, 1))
                        Me.m_structGlobalSetting.FemaleHiRangeForMixed = CByte(dg_display.Item(6, 1))
                        Me.m_structGlobalSetting.FemaleLowRangeForMixed = CByte(dg_display.Item(7, 1))

                    Case ScaleMode.Males
                        Me.m_structGlobalSetting.FemaleHiRangeForMixed = CByte(dg_display.Item(2, 1))
                        Me.m_structGlobalSetting.FemaleLowRangeForMixed = CByte(dg_display.Item(3, 1))

                    Case ScaleMode.Females
                        Me.m_structGlobalSetting.MaleHiRangeForMixed = CByte(dg_display.Item(2, 1))
                        Me.m_structGlobalSetting.MaleLowRangeForMixed = CByte(dg_display.Item(3, 1))
                End Select
        End Select
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' Males and Females are neither Sexed nor Mixed, so both reach the final branch.
        If Me.m_enumScaleMode = ScaleMode.Sexed Then
            Me.CheckValidationForSexed(row_num, col_num, dg_table)

        ElseIf Me.m_enumScaleMode = ScaleMode.Mixed Then
            Me.CheckValidationForMixed(row_num, col_num, dg_table)

        Else 'Scale is FM sexed
            Me.CheckValidationForFM(row_num, col_num, dg_table)
        End If
    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean
        ' If the base setting fails to transmit, the method stops here and the reference weights
        ' are not sent.
        If MyBase.TransmitData(Primery, offset) = False Then
            Return False
        End If

        '//Setting all Reference Weights
        Me.m_objReferenceWeight.CopyData(DataDirection.BytesToStruct)
        ' The reference weights are sent as a cTable using the same Primery and offset, right
        ' after CopyData runs on them with BytesToStruct.
        If CType(Me.m_objReferenceWeight, cTable).TransmitData(Primery, offset) = False Then
            Return False
        End If
        Return True
    End Function

End Class

''' <summary>
''' Represents the Referenece table in classic programmer
''' </summary>
Friend Structure reference_weight_Struct
    Dim reference_weight() As Single
    ''' <summary>
    ''' ReDim takes the upper bound, so init leaves two elements, at indexes 0 and 1.
    ''' </summary>
    Sub init()
        ReDim reference_weight(1)
    End Sub
End Structure

''' <summary>
''' Represents the Referenece table in classic programmer
''' </summary>
Public Class ReferenceWeight
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Created in InitializeTable with two or four weights. CopyData and the Weight property both
    ''' index into its array.
    ''' </summary>
    Public m_structReference As Reference
    ''' <summary>
    ''' The number of weights reachable through Weight: 2 or 4, as set by InitializeTable.
    ''' </summary>
    Public Reference_Size As Integer
    ''' <summary>
    ''' True only for the four-weight layout; CopyData uses it to decide whether to convert weights
    ''' 3 and 4.
    ''' </summary>
    Public P_Type As Boolean

    Sub New(ByVal memory_version As Memory_Version)
        ' Memory version 24 and above uses table command 305, and older versions use 79.
        If memory_version >= 24 Then
            Me.m_intTableCommandID = 305
        Else
            Me.m_intTableCommandID = 79
        End If
        Me.m_boolReadTableSizeFromController = True

    End Sub

    ''' <summary>
    ''' Uses a 1-based index: index 1 maps to element 0, and Reference_Size is the highest index
    ''' allowed.
    ''' </summary>
    Default Public Property Weight(ByVal index As Integer) As Single
        Get
            If index >= 1 And index <= Me.Reference_Size Then
                Return Me.m_structReference.reference_weight(index - 1)
            Else
                ' An index of 0, a negative index or one above Reference_Size shows a message and
                ' reads as 0.
                MessageBox.Show("No weight at index " & index)
                Return 0.0
            End If
        End Get
        Set(ByVal value As Single)
            If index >= 1 And index <= Me.Reference_Size Then
                Me.m_structReference.reference_weight(index - 1) = value
            Else
                MessageBox.Show("No weight at index " & index)
            End If

        End Set
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Table version 1 always gets two weights. Later versions get two for the listed
        ' controller types and four for all others.
        Select Case Me.Table_Version
            Case 1
                '//Old reference-structure
                Me.m_structReference = New Reference(1)
                Me.Reference_Size = 2
                Me.P_Type = False
            Case Else
                Select Case m_enumPlatinumType
                    Case CType(1101, ControllerType) To CType(1103, ControllerType), CType(1107, ControllerType) To CType(1109, ControllerType), CType(1117, ControllerType), CType(1118, ControllerType), CType(1120, ControllerType)
                        Me.m_structReference = New Reference(1)
                        Me.Reference_Size = 2
                        Me.P_Type = False

                    Case Else
                        Me.m_structReference = New Reference(3)
                        Me.Reference_Size = 4
                        Me.P_Type = True

                End Select

        End Select

        ' Reference_Size / 2 is 1 or 2, so the record is one or two times what Utilities.sizeof
        ' returns for m_structReference. It is also the whole table's data size, since there is
        ' one record.
        Me.struct_size = CInt(Utilities.sizeof(Me.m_structReference) * (Me.Reference_Size / 2))
        Me.m_intRecordSize = Me.struct_size
        Me.m_intTotalTableDataSize = CInt(Me.m_intRecordSize)

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        ' Weights are converted in array order, and all calls share the index variable, which
        ' starts at 1.
        Utilities.ElementConverterA(Me.conv_buf, Me.m_structReference.reference_weight(0), data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_structReference.reference_weight(1), data_direction, index)
        ' Only the four-weight layout has elements 2 and 3. P_Type is True only when Table_Version
        ' is not 1, so the version test agrees with it.
        If Me.Table_Version >= 2 And Me.P_Type Then
            Utilities.ElementConverterA(Me.conv_buf, Me.m_structReference.reference_weight(2), data_direction, index)
            Utilities.ElementConverterA(Me.conv_buf, Me.m_structReference.reference_weight(3), data_direction, index)

        End If

    End Sub

    ''' <summary>
    ''' ReferenceWeight has no grid of its own; its values appear in BirdScaleSetting's rows, so
    ''' these overrides do nothing.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        'no table for controller
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        'no table for controller
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        'not in use
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        'not in use
    End Sub

    Public Class Reference
        Public reference_weight() As Single
        ''' <summary>
        ''' SizeByVersion is used as the upper bound after CInt, so the array holds one more element
        ''' than that value: 1 gives two and 3 gives four.
        ''' </summary>
        Sub New(ByVal SizeByVersion As Single)
            ReDim Me.reference_weight(CInt(SizeByVersion))

        End Sub
    End Class
End Class

''' <summary>
''' Representing Bird Curve table in classic programmer(for both SEXED and MIXED)
''' </summary>
Friend Structure BirdCurve_Struct
    Dim Day As Short
    ''' <summary>
    ''' VBFixedArray(2, 1) fixes bounds 0 to 2 by 0 to 1, which is six Single values. Initialize
    ''' must ReDim to those same bounds before the array is used, because a structure cannot
    ''' initialize its fields where they are declared.
    ''' </summary>
    <VBFixedArray(2, 1)> Dim Weight(,) As Single
    Sub Initialize()
        ReDim Me.Weight(2, 1)
    End Sub
End Structure
