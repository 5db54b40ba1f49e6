' Edits and sends a controller's growth day, flock number and new-flock request as one three-row
' grid. GrowthDay (command 11) owns the grid and the growth day, and it borrows a FlockNum
' (command 13) and a NewFlock (command 94) from its related objects. The order is:
' InitializeTable, then ConvertDataFromStructureToDataTable to fill the grid, then ValueValidation
' per edited cell, then UpdateStruct, then TransmitData. TransmitData sends the three commands in
' turn and stops at the first failure. WeekOfFlock (command 92) separately carries four date bytes
' through its own buffer.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio
Imports ControllerConfiguration

''' <summary>
''' The grid has rows for growth day (0), flock number (1) and the new-flock combo (2), with the
''' label in column 0 and the value in column 1.
''' </summary>
Public Class GrowthDay
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Growth day the controller is expected to hold after this edit. It is reported through
    ''' UpdateVariables, and on a new flock it can differ from m_intGrowthDay.
    ''' </summary>
    Private m_intControllerGrowthDay As Short
    ''' <summary>
    ''' Both objects stay Nothing unless InitializeTable finds them in the related objects, and most
    ''' methods dereference them.
    ''' </summary>
    Private m_objFlockNum As FlockNum
    Private m_objNewFlock As NewFlock
    ''' <summary>
    ''' Set by UpdateStruct only after the user confirms a new flock. The delete-history flag can
    ''' only be set after that confirmation.
    ''' </summary>
    Private m_boolNewFlock As Boolean = False
    Private m_boolDeleteAlarmHistory As Boolean = False
    Private m_intCurrentControllerFlockNumber As Integer

    Public Sub New()
        m_intTableCommandID = 11
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Public Property Day() As Short
        Get
            Day = m_intGrowthDay
        End Get
        Set(ByVal value As Short)
            m_intGrowthDay = value
        End Set
    End Property

    Public Property IsNewFlock As Boolean
        Get
            IsNewFlock = m_boolNewFlock
        End Get
        Set(value As Boolean)
            m_boolNewFlock = value
        End Set
    End Property

    Public ReadOnly Property PrevFlockNumber() As Integer
        Get
            PrevFlockNumber = m_intCurrentControllerFlockNumber
        End Get
    End Property

    Public ReadOnly Property NewFlock() As Boolean
        Get
            NewFlock = m_objNewFlock.jg <> 0
        End Get
    End Property
    ''' <summary>
    ''' Related objects are matched by exact runtime type name, so a subclass of FlockNum or
    ''' NewFlock would not be picked up. If a type appears twice, the later one wins.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        For p As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(p).GetType.Name
                Case "FlockNum"
                    m_objFlockNum = CType(_RelatedObjects(p), FlockNum)
                Case "NewFlock"
                    m_objNewFlock = CType(_RelatedObjects(p), NewFlock)
            End Select
        Next
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Try
            ' The buffer is allocated with indices 0 to 2 only when none exists yet, and the
            ' growth day goes in element 1.
            If conv_buf Is Nothing Then
                ReDim conv_buf(2)
            End If
            Utilities.ElementConverterA(conv_buf, m_intGrowthDay, data_direction, 1)
            ' Only a controller read resets the expected controller value, so it matches what was
            ' just read.
            If data_direction = DataDirection.ControllerToMemory Then
                m_intControllerGrowthDay = m_intGrowthDay
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("GrowthDay & Flock", "CopyData", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True even when an exception was logged.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Try
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

            ' ReadOnly Rows

            dg_display.TheDataGrid.Columns(0).ReadOnly = True

            ' Numeric Format

            dg_display.CellFormat(0, 1) = "{0:0}"
            dg_display.CellFormat(1, 1) = "{0:0}"

            ' Combo

            dg_display.CellPresentation(2, 1) = New DataGridViewComboBoxCell

            ' Memory version 23 and above offers ten combo entries (PP_Flock_Combo0 to 9), and
            ' older versions offer five. Entry 0 is the "no new flock" choice that UpdateStruct
            ' tests for.
            If MemoryVersion >= 23 Then
                For p1 As Integer = 0 To 9
                    dg_display.ComboCellList(2, 1) = Language("PP_Flock_Combo" & CStr(p1))
                Next
            Else
                For p2 As Integer = 0 To 4
                    dg_display.ComboCellList(2, 1) = Language("PP_Flock_Combo" & CStr(p2))
                Next
            End If

            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("GrowthDay & Flock", "PrepareGridForDisplay", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
        End Try
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 3
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        UpdateDataGridVer(dg_table)
    End Sub

    Private Sub UpdateDataGridVer(ByRef dg_table As datagridTable)
        Try
            ' The flock number shown now is kept as the previous number before any edit can
            ' overwrite it.
            m_intCurrentControllerFlockNumber = m_objFlockNum.FlockNumber

            ' Platinum5 and IDF100 controllers use the PP_Day_Group1..3 labels, and the others use
            ' PP_Day_Flock1..3.
            If (m_enumPlatinumType = ControllerType.Platinum5 Or m_enumPlatinumType = ControllerType.ePlatinumIDF100) Then ' Change name of Growthday to Group
                For r As Short = 1 To m_intTableTotalRows
                    dg_table.AddData(Language("PP_Day_Group" & Trim(Str(r))), r - 1, 0)
                Next
            Else
                For r As Short = 1 To m_intTableTotalRows
                    dg_table.AddData(Language("PP_Day_Flock" & Trim(Str(r))), r - 1, 0)
                Next
            End If

            dg_table.AddData(m_intGrowthDay, 0, 1)
            dg_table.AddData(m_objFlockNum.FlockNumber, 1, 1)
            ' The combo always starts at entry 0, so a new flock is only requested when the user
            ' actively picks another entry.
            dg_table.AddData(Language("PP_Flock_Combo0"), 2, 1)

            ' Called after the cells are filled; ValueValidation later restores rejected cells
            ' from help_array.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            Utilities.WriteErrorToFile("GrowthDay & Flock", "ConvertDataFromStructureToDataTable", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Sets AbortTransmit when nothing changed or the user declines the new-flock prompt, and
    ''' resets the cell colours in both cases.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            If Not DidGridChanged(dg_table, dg_display) Then
                TurnGridCellsForeColorToBlack(dg_table, dg_display)
                AbortTransmit = True
                Exit Sub
            End If

            m_boolNewFlock = False
            m_boolDeleteAlarmHistory = False
            ' A non-zero combo index means a new flock is requested, so two prompts follow: one to
            ' confirm the new flock and one asking whether to also delete alarm history.
            If dg_display(2, 1) <> 0 Then
                If MessageBox.Show(Language("PP_History_Setup_Msg0") & vbCrLf & Language("PP_History_Setup_Msg1"), My.Application.Info.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    m_boolNewFlock = True
                    If MessageBox.Show(Language("COMMON_Question8"), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        m_boolDeleteAlarmHistory = True
                    End If
                Else
                    ' On refusal, the combo, growth day and flock number cells are restored to
                    ' their stored values.
                    dg_table(2, 1) = help_array(2, 1)
                    dg_table(0, 1) = m_intGrowthDay
                    dg_table(1, 1) = m_objFlockNum.FlockNumber
                    TurnGridCellsForeColorToBlack(dg_table, dg_display)
                    AbortTransmit = True
                    Exit Sub
                End If

                m_objFlockNum.FlockNumber = CInt(dg_table(1, 1))

                ' The combo index is stored as the NewFlock byte, and the edited growth day cell
                ' is discarded in favour of the stored one.
                m_objNewFlock.jg = CByte(dg_display(2, 1))
                dg_table(0, 1) = m_intGrowthDay
                If m_boolDeleteAlarmHistory = True Then
                    ' Bit 128 flags alarm-history deletion alongside the combo index; for example,
                    ' combo 3 with deletion gives 3 Or 128 = 131.
                    m_objNewFlock.jg = m_objNewFlock.jg Or 128
                End If
                ' Combo index 1 to 4 maps to an expected controller growth day of 1, 0, -1 or -2;
                ' for example, index 3 gives -1. Any other index gives 1.
                Select Case dg_display(2, 1)
                    Case 1
                        m_intControllerGrowthDay = 1
                    Case 2
                        m_intControllerGrowthDay = 0
                    Case 3
                        m_intControllerGrowthDay = -1
                    Case 4
                        m_intControllerGrowthDay = -2
                    Case Else
                        m_intControllerGrowthDay = 1
                End Select
                '-----------------------------------------------
            Else
                ' Without a new flock, the edited flock number and growth day are taken directly,
                ' and the controller is expected to hold that same growth day.
                m_objFlockNum.FlockNumber = CInt(dg_table(1, 1))
                m_intGrowthDay = CShort(dg_table(0, 1))
                m_intControllerGrowthDay = m_intGrowthDay
            End If

        Catch ex As Exception
            Utilities.WriteErrorToFile("GrowthDay & Flock", "UpdateStruct", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' A rejected value is replaced from help_array, which holds the last accepted value of each
    ''' cell. Row 2 is the combo and is never checked.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val As Object = 0
        Dim max_val As Object = 0
        Dim v As Object = dg_table(row_num, col_num)
        Try
            If row_num = 2 Then
                Exit Sub
            End If

            If dg_table(row_num, col_num).ToString = "" Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

            ' Any decimal point rejects the entry, because both rows take whole numbers only.
            If InStr(1, CStr(v), ".") Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

            If Not Utilities.CheckMinus(v) Or Not IsNumeric(v) Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

            Select Case row_num

                Case 0     ' Growth day
                    max_val = 999
                    ' Memory versions 1 to 21 allow growth days down to -2. Every other version,
                    ' including 0, allows down to -7, so -5 passes on version 22 but fails on
                    ' version 21.
                    Select Case MemoryVersion
                        Case 1 To 21
                            min_val = -2
                        Case Else
                            min_val = -7
                    End Select
                    If Utilities.CheckMinMaxValue(v, min_val, max_val) Then
                        dg_table(row_num, col_num) = v
                        help_array(row_num, col_num) = v
                    Else
                        Utilities.ShowMinMaxMsg(Language("PB_Message5"), min_val, max_val)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                        Exit Sub
                    End If

                Case 1     ' Flock number
                    max_val = 999999
                    min_val = 0
                    If Utilities.CheckMinMaxValue(v, min_val, max_val) Then
                        ' The accepted value already sits in the table, so only help_array is
                        ' updated.
                        help_array(row_num, col_num) = v
                    Else
                        Utilities.ShowMinMaxMsg(Language("PB_Message5"), min_val, max_val)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If

            End Select
        Catch ex As Exception
            Utilities.WriteErrorToFile("GrowthDay & Flock", "ValueValidation", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
        End Try
    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UInt16) As Boolean
        Try
            Dim was_successful As Boolean

            ' Both helper objects are serialized before any send, so their buffers reflect
            ' UpdateStruct's changes.
            m_objNewFlock.CopyData(DataDirection.MemoryToController)
            m_objFlockNum.CopyData(DataDirection.MemoryToController)

            ' The base send carries the growth day buffer filled by CopyData; each later step runs
            ' only if the earlier ones succeeded.
            was_successful = MyBase.TransmitData(Primery, offset)
            If Not was_successful Then
                Throw New Exception("Transmitting growth day failed")
            End If

            ' At this point was_successful is True, so the result equals the flock number send's
            ' return value.
            was_successful = was_successful And (was_successful = m_objFlockNum.TransmitData(Primery, offset))
            If Not was_successful Then
                Throw New Exception("Transmitting Flock Number failed")
            End If

            was_successful = was_successful And m_objNewFlock.TransmitData(Primery, offset)
            If Not was_successful Then
                Throw New Exception("Transmitting New Flock failed")
            End If

            Return was_successful
        Catch ex As Exception
            Utilities.WriteErrorToFile("GrowthDay & Flock", "TransmitData", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
        End Try
        ' Reached only after a send failure or another exception, which has already been logged.
        Return False
    End Function

    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        ' Adds the expected controller growth day, not the displayed one.
        VariablesList.Add(m_intControllerGrowthDay)
    End Sub

    Private Function DidGridChanged(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay) As Boolean
        ' Counts any non-zero combo index as a change even if both numeric cells are unchanged.
        Return (m_intGrowthDay <> dg_table(0, 1) Or m_objFlockNum.FlockNumber <> dg_table(1, 1) Or dg_display(2, 1) > 0)
    End Function

    Private Sub TurnGridCellsForeColorToBlack(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        dg_display.TheDataGrid.Rows(0).Cells(1).Style.ForeColor = Drawing.Color.Black
        dg_display.TheDataGrid.Rows(1).Cells(1).Style.ForeColor = Drawing.Color.Black
        dg_display.TheDataGrid.Rows(2).Cells(1).Style.ForeColor = Drawing.Color.Black
    End Sub
End Class

''' <summary>
''' Holds the flock number sent with command 13. GrowthDay reads and writes it through FlockNumber.
''' </summary>
Public Class FlockNum
    Inherits cEmptyTable

    Public Sub New()
        m_intTableCommandID = 13
        enable_send_to = True
    End Sub

    Private m_intFlockNumber As Integer

    Public Property FlockNumber() As Integer
        Get
            FlockNumber = m_intFlockNumber
        End Get
        Set(ByVal Value As Integer)
            m_intFlockNumber = Value
        End Set
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Try
            ' Writes element 1 of the existing conv_buf without allocating it first, unlike
            ' NewFlock.CopyData.
            Utilities.ElementConverterA(conv_buf, m_intFlockNumber, data_direction, 1)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "FlockNum::CopyDataVer1")
        End Try
    End Sub

End Class

''' <summary>
''' Holds the single new-flock byte sent with command 94. Any non-zero value makes
''' GrowthDay.NewFlock True.
''' </summary>
Public Class NewFlock
    Inherits cEmptyTable

    Public Sub New()
        m_intTableCommandID = 94
        enable_send_to = True
    End Sub

    Private m_intNewFlock As Byte
    ''' <summary>
    ''' The low bits hold the combo index chosen in UpdateStruct, and bit 128 asks for alarm history
    ''' deletion.
    ''' </summary>
    Public Property jg() As Byte
        Get
            jg = m_intNewFlock
        End Get
        Set(ByVal value As Byte)
            m_intNewFlock = value
        End Set
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Try
            ' The buffer is reallocated with indices 0 to 1 on every call, and the byte goes in
            ' element 1.
            ReDim conv_buf(1)
            Utilities.ElementConverterA(conv_buf, m_intNewFlock, data_direction, 1)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "NewFlock::CopyDataVer1")
        End Try
    End Sub
End Class

''' <summary>
''' Carries day, month, year and day-of-week bytes for command 92 in a private structure that the
''' properties expose.
''' </summary>
Public Class WeekOfFlock
    Inherits cEmptyTable

    Public Sub New()
        m_intTableCommandID = 92
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub
    Public ReadOnly Property Version() As Byte
        Get
            Version = CByte(Me.Table_Version)
        End Get
    End Property

    ''' <summary>
    ''' Fields occupy buffer elements 1 to 4 in the order dd, MM, yy, Day_Of_Week.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Try
            Utilities.ElementConverter(conv_buf, week_of_flock.dd, data_direction, 1)
            Utilities.ElementConverter(conv_buf, week_of_flock.MM, data_direction, 2)
            Utilities.ElementConverter(conv_buf, week_of_flock.yy, data_direction, 3)
            Utilities.ElementConverter(conv_buf, week_of_flock.Day_Of_Week, data_direction, 4)
        Catch ex As Exception
            ' Unlike the other tables here, a failure is rethrown with the command number rather
            ' than logged or shown.
            Throw New Exception("Failed To Copy Data of command 92 (WeekOfFlock):" & vbCrLf & ex.ToString)
        End Try
    End Sub

    Public Property MM() As Byte
        Get
            MM = week_of_flock.MM
        End Get
        Set(ByVal Value As Byte)
            week_of_flock.MM = Value
        End Set
    End Property

    Public Property dd() As Byte
        Get
            dd = week_of_flock.dd
        End Get
        Set(ByVal Value As Byte)
            week_of_flock.dd = Value
        End Set
    End Property

    Public Property yy() As Byte
        Get
            yy = week_of_flock.yy
        End Get
        Set(ByVal Value As Byte)
            week_of_flock.yy = Value
        End Set
    End Property

    Public Property Day_Of_Week() As Byte
        Get
            Day_Of_Week = week_of_flock.Day_Of_Week
        End Get
        Set(ByVal Value As Byte)
            week_of_flock.Day_Of_Week = Value
        End Set
    End Property

    Private Structure WeekOfFlock_Struct
        Dim dd, MM, yy, Day_Of_Week As Byte
    End Structure
    Private week_of_flock As WeekOfFlock_Struct
End Class
