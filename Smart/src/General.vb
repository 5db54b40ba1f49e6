' Displays live test readings and version numbers from a controller as read-only grid tables.
' TestTemperature defines the command-25 record, and CopyData moves it field by field between
' conv_buf and m_structTest. TestHumidity, TestRelays and TestInputOutput inherit that record and
' reading, and only change the grid size and which fields they show. TestVersion decodes two
' 32-bit words into version numbers. VersionsDisplay reads nothing itself; it takes a TestVersion
' from its related objects and shows that object's formatted strings. Each table's grid methods
' depend on the row and column counts set in SetRowsAndColsNum, so that method must run first.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

' Class for SM_TEST_TEMP command
Public Class TestTemperature
    Inherits cSmartTable

    ' The structure for saving the command data
    Protected Structure TestTemp_Struct
        ''' <summary>
        ''' The array fields are Nothing until Initialize runs, so every instance must call it
        ''' before CopyData or the grid methods index them.
        ''' </summary>
        Dim Relays() As Int16, _
            Temp3_In_Out As Int16    ' Relay status 10=Off 20=On
        ' In smart4 holds the in/out value
        Dim Analog() As Int16    ' Analog % 0-100
        Dim Pulse() As Int16    ' Pulse status 1=Off 2=On
        Dim Hum_A2D As Int16    ' Humidity A2D value
        Dim Hum As Int16    ' Humidity
        Dim Temp_A2D() As Int16    ' Smart3 - 2 Smart4 - 3 Smart6/8 - 3
        Dim Hardware_Version As Int16    ' Hardware version 1-4
        Dim Pot() As Int16    ' Potentiometer 0-4095
        Dim temp() As Single    ' Temperature 1-3

        ''' <summary>
        ''' VB ReDim takes the upper bound, not the length: Relays gets 8 slots, Analog 4, Pulse 2,
        ''' and Temp_A2D, Pot and temp get 3 each. These lengths match the NOF_SMART_* constants
        ''' below.
        ''' </summary>
        Sub Initialize()
            ReDim Relays(7)
            ReDim Analog(3)
            ReDim Pulse(1)
            ReDim Temp_A2D(2)
            ReDim Pot(2)
            ReDim temp(2)
        End Sub
    End Structure

    ''' <summary>
    ''' Each count equals the length of the matching array created in TestTemp_Struct.Initialize.
    ''' </summary>
    Protected Const NOF_SMART_RELAYS As Byte = 8
    Protected Const NOF_SMART_ANALOG As Byte = 4
    Protected Const NOF_SMART_PULSE As Byte = 2
    Protected Const NOF_SMART_TEMP_A2D As Byte = 3
    Protected Const NOF_SMART_POT As Byte = 3
    Protected Const NOF_SMART_TEMP As Byte = 3

    ''' <summary>
    ''' Shared with the subclasses: CopyData fills it, and each subclass's UpdateDataGridVer1 reads
    ''' a different part of it.
    ''' </summary>
    Protected m_structTest As TestTemp_Struct
    Protected m_dgt As datagridTable

    Public Sub New()
        MyBase.New()

        ' Allocate memory for the command data structure
        m_structTest.Initialize()
        ' The subclasses call this constructor and do not change the ID, so all four test tables
        ' read the same command-25 record.
        m_intTableCommandID = 25
    End Sub

    ''' <summary>
    ''' Only version 1 has a layout; for any other version, neither the buffer nor the structure is
    ''' touched.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = TableVersion.Enum_Smart_Vers1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' The record is read from buffer position 1, and the same i is passed to every
        ' ElementConverter call, so the order of the calls below is the buffer layout.
        Dim i As Integer = 1
        Dim j As Byte = 0
        ' Relay status is hard coded to 8 relays. If a smart3 has less than 7 relays
        ' The data that follow become meanless
        ' The description bellow is for a smart3 unit
        For j = 0 To 7
            ' All eight relay slots are always read, whatever the controller model, so the fields
            ' after them stay at fixed positions.
            ElementConverter(conv_buf, m_structTest.Relays(j), data_direction, i, IsBigEndian)   ' Relay status 10=Off 20=On
        Next
        ElementConverter(conv_buf, m_structTest.Temp3_In_Out, data_direction, i, IsBigEndian)
        For j = 0 To 3
            ElementConverter(conv_buf, m_structTest.Analog(j), data_direction, i, IsBigEndian)   ' Analog % 0-100
        Next
        For j = 0 To 1
            ElementConverter(conv_buf, m_structTest.Pulse(j), data_direction, i, IsBigEndian)   ' Pulse status 1=Off 2=On
        Next
        ElementConverter(conv_buf, m_structTest.Hum_A2D, data_direction, i, IsBigEndian)   ' Humidity A2D value
        ElementConverter(conv_buf, m_structTest.Hum, data_direction, i, IsBigEndian)   ' Humidity
        For j = 0 To 2
            ElementConverter(conv_buf, m_structTest.Temp_A2D(j), data_direction, i, IsBigEndian)   ' Smart3 - 2 Smart4 - 3 Smart6/8 - 3
        Next
        ElementConverter(conv_buf, m_structTest.Hardware_Version, data_direction, i, IsBigEndian)  ' Hardware version 1-4
        For j = 0 To 2
            ElementConverter(conv_buf, m_structTest.Pot(j), data_direction, i, IsBigEndian)   ' Potentiometer 0-4095
        Next
        For j = 0 To 2
            ' The temperatures are the only Single fields, and they come last in the record.
            ElementConverter(conv_buf, m_structTest.temp(j), data_direction, i, IsBigEndian)   ' Temperature 1-3
        Next
    End Sub

    ''' <summary>
    ''' For tables that are not version 1, this returns True without setting up the grid.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = TableVersion.Enum_Smart_Vers1 Then
            Return DisplayDataGridVer1(dg_display)
        End If
        Return True
    End Function

    ''' <summary>
    ''' This addresses columns 0 to 2, which exist only after SetRowsAndColsNum has set three
    ''' columns.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True
        dg_display.TheDataGrid.Columns(2).ReadOnly = True

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("SM_Test_Temp0").ToString()
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("SM_Test_Temp1").ToString()
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("SM_Test_Temp2").ToString()
        dg_display.TheDataGrid.ReadOnly = True

        Return True
    End Function

    ''' <summary>
    ''' One row per temperature sensor, matching the three slots of temp and Temp_A2D.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 3
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = TableVersion.Enum_Smart_Vers1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Row i shows sensor number i+1, the converted temperature and its raw A2D value. A stored
    ''' temperature of exactly 100 means no reading: for example, temp(1) = 100 fills row 1 with 2,
    ''' "N/A" and 0 instead of the real values.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        For i As Byte = 0 To m_intTableTotalRows - 1
            dg_table.AddData((i + 1), i, 0)
            If m_structTest.temp(i) = 100 Then
                dg_table.AddData("N/A", i, 1)
                dg_table.AddData(0, i, 2)
            Else
                dg_table.AddData(TempToView(m_structTest.temp(i), False), i, 1)
                dg_table.AddData(m_structTest.Temp_A2D(i), i, 2)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The grid is made read-only, so no edited values are copied back into the structure.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' There is no validation for this table
    End Sub

    ''' <summary>
    ''' No chart is built for this table; it only reports success.
    ''' </summary>
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Return True

    End Function
    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

End Class


''' <summary>
''' Shows the humidity part of the inherited command-25 record as one row with two columns.
''' </summary>
Public Class TestHumidity
    Inherits TestTemperature

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = TableVersion.Enum_Smart_Vers1 Then
            Return DisplayDataGridVer1(dg_display)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Only two columns are configured here, matching SetRowsAndColsNum.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("SM_Test_Hum0").ToString()
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("SM_Test_Hum1").ToString()
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = TableVersion.Enum_Smart_Vers1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' A humidity of -1 means no reading and shows "N/A". The raw Hum_A2D value is shown in column
    ''' 1 in both cases.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        For i As Byte = 0 To m_intTableTotalRows - 1
            If m_structTest.Hum = -1 Then
                dg_table.AddData("N/A", i, 0)

            Else
                dg_table.AddData((m_structTest.Hum), i, 0)
            End If
            dg_table.AddData(m_structTest.Hum_A2D, i, 1)
        Next
    End Sub


End Class

''' <summary>
''' Shows the relay part of the command-25 record, with one row per relay of the controller model.
''' </summary>
Public Class TestRelays
    Inherits TestTemperature

    Public Sub New()
        MyBase.New()
    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = TableVersion.Enum_Smart_Vers1 Then
            Return DisplayDataGridVer1(dg_display)
        End If
        Return True
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("SM_Test_Relay_Caption0").ToString()
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("SM_Test_Relay_Caption1").ToString()
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function

    ''' <summary>
    ''' For any subtype other than SMART 4, 6 or 8, the row count keeps whatever value it already
    ''' had.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Select Case m_enumSmartType
            Case ControllerSubType.eSMART_4
                m_intTableTotalRows = 4
            Case ControllerSubType.eSMART_6
                m_intTableTotalRows = 6
            Case ControllerSubType.eSMART_8
                m_intTableTotalRows = 8
        End Select
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = TableVersion.Enum_Smart_Vers1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' The last relay of a SMART 4 or SMART 6 is taken from slot 7 of the 8-slot array, not from
    ''' the next slot. On a SMART 4, rows 0 to 2 show Relays(0..2) and row 3 ("Relay 4") shows
    ''' Relays(7). On a SMART 6, rows 0 to 4 show Relays(0..4) and row 5 shows Relays(7). The status
    ''' text comes from a Language key built from the raw value: a value of 20 looks up
    ''' "SM_OFF_ON20".
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Select Case m_enumSmartType
            Case ControllerSubType.eSMART_4
                For i As Byte = 0 To m_intTableTotalRows - 2
                    ' In VB, + binds tighter than &, so i + 1 is added before concatenation: i = 0
                    ' gives the relay label followed by " 1".
                    dg_table.AddData(Language("SM_Relay") & " " & i + 1, i, 0)
                    dg_table.AddData(Language("SM_OFF_ON" & Trim(m_structTest.Relays(i))), i, 1)
                Next
                dg_table.AddData(Language("SM_Relay") & " " & 4, 3, 0)
                dg_table.AddData(Language("SM_OFF_ON" & Trim(m_structTest.Relays(7))), 3, 1)

            Case ControllerSubType.eSMART_6
                For i As Byte = 0 To m_intTableTotalRows - 2
                    dg_table.AddData(Language("SM_Relay") & " " & i + 1, i, 0)
                    dg_table.AddData(Language("SM_OFF_ON" & Trim(m_structTest.Relays(i))), i, 1)
                Next
                dg_table.AddData(Language("SM_Relay") & " " & 6, 5, 0)
                dg_table.AddData(Language("SM_OFF_ON" & Trim(m_structTest.Relays(7))), 5, 1)

            Case ControllerSubType.eSMART_8
                For i As Byte = 0 To m_intTableTotalRows - 1
                    dg_table.AddData(Language("SM_Relay") & " " & i + 1, i, 0)
                    dg_table.AddData(Language("SM_OFF_ON" & Trim(m_structTest.Relays(i))), i, 1)
                Next
        End Select
    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Return True
    End Function
    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub

End Class

''' <summary>
''' Shows the analog, potentiometer and pulse parts of the command-25 record; the row set depends on
''' m_boolIsTriac.
''' </summary>
Public Class TestInputOutput
    Inherits TestTemperature

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = TableVersion.Enum_Smart_Vers1 Then
            Return DisplayDataGridVer1(dg_display)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Triac tables label rows with keys SM_Input_Output0 to 7. Other tables use keys 1 to 7, so
    ''' their first row takes key 1. Both loops depend on m_intTableTotalRows, so SetRowsAndColsNum
    ''' must run first.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("SM_Test_In_Out_Caption0").ToString()
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("SM_Test_In_Out_Caption1").ToString()
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        If m_boolIsTriac Then
            For i As Byte = 0 To m_intTableTotalRows - 1
                dg_display(i, 0) = Language("SM_Input_Output" & Trim(i))
            Next
        Else
            For i As Byte = 0 To m_intTableTotalRows - 1
                dg_display(i, 0) = Language("SM_Input_Output" & Trim(i + 1))
            Next
        End If
        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function

    ''' <summary>
    ''' The triac layout has one extra row because it also shows Analog(0).
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        If m_boolIsTriac Then
            m_intTableTotalRows = 8
        Else
            m_intTableTotalRows = 7
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = TableVersion.Enum_Smart_Vers1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Only column 1 is filled here; the labels in column 0 are set in DisplayDataGridVer1. Triac:
    ''' rows 0 to 2 show Analog(0..2) with "%", rows 3 to 5 show Pot, and rows 6 and 7 show Pulse, 8
    ''' rows in all. Otherwise Analog(0) is left out and each later group moves up by one row, 7
    ''' rows in all. Analog(3) is not shown in either layout.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        If m_boolIsTriac Then
            dg_table.AddData(CStr(m_structTest.Analog(0)) + "%", 0, 1)
            dg_table.AddData(CStr(m_structTest.Analog(1)) + "%", 1, 1)
            dg_table.AddData(CStr(m_structTest.Analog(2)) + "%", 2, 1)
            dg_table.AddData((m_structTest.Pot(0)), 3, 1)
            dg_table.AddData((m_structTest.Pot(1)), 4, 1)
            dg_table.AddData((m_structTest.Pot(2)), 5, 1)
            dg_table.AddData((m_structTest.Pulse(0)), 6, 1)
            dg_table.AddData((m_structTest.Pulse(1)), 7, 1)

        Else
            dg_table.AddData(CStr(m_structTest.Analog(1)) + "%", 0, 1)
            dg_table.AddData(CStr(m_structTest.Analog(2)) + "%", 1, 1)
            dg_table.AddData(m_structTest.Pot(0), 2, 1)
            dg_table.AddData(m_structTest.Pot(1), 3, 1)
            dg_table.AddData(m_structTest.Pot(2), 4, 1)
            dg_table.AddData(m_structTest.Pulse(0), 5, 1)
            dg_table.AddData(m_structTest.Pulse(1), 6, 1)

        End If
    End Sub

End Class

' Class for SM_VERSION
Public Class TestVersion
    Inherits cSmartTable


    ''' <summary>
    ''' com holds the communication version and software holds the firmware version, each packed
    ''' into bytes of a 32-bit word.
    ''' </summary>
    Private Structure TestVersion1_Struct
        Dim com, software As UInt32
    End Structure

    Private ver1 As TestVersion1_Struct

    Public Sub New()
        MyBase.New()

        ' Set table definitions
        Me.m_intTableCommandID = 1
    End Sub

    ''' <summary>
    ''' Takes the low 8 bits of com. For example, com = &amp;H0312 gives 18 here and 3 from
    ''' VerCommMajor, which DisplayCommVersion shows as "3.18".
    ''' </summary>
    Public ReadOnly Property VerCommMinor() As Byte
        Get
            Return (ver1.com And &HFF)
        End Get
    End Property

    ''' <summary>
    ''' The &amp;H7F mask drops bit 15, so com = &amp;H8312 also gives a major value of 3.
    ''' </summary>
    Public ReadOnly Property VerCommMajor() As Byte
        Get
            Return ((ver1.com >> 8) And &H7F)
        End Get
    End Property

    Public ReadOnly Property VerCommRevision() As Byte
        Get
            Return (ver1.com And &HFF)
        End Get
    End Property

    ''' <summary>
    ''' software is split into bytes 0 to 2 as revision, minor and major, and the top byte is
    ''' ignored. For example, &amp;H00010203 gives revision 3, minor 2 and major 1, which
    ''' DisplaySoftVersion shows as "1.02  r03".
    ''' </summary>
    Public ReadOnly Property VerSoftRevision() As Byte
        Get
            Return (ver1.software And &HFF)
        End Get
    End Property
    Public ReadOnly Property VerSoftMinor() As Byte
        Get
            Return ((ver1.software >> 8) And &HFF)
        End Get
    End Property

    Public ReadOnly Property VerSoftMajor() As Byte
        Get
            Return ((ver1.software >> 16) And &HFF)
        End Get
    End Property


    ''' <summary>
    ''' Stores the controller IDs and sizes conv_buf before ReadData fills it with command 1. ReDim
    ''' with upper bound m_intTotalTableDataSize gives one more element than the size, covering
    ''' positions 0 to size. CopyData must then be called to decode the buffer into ver1.
    ''' </summary>
    Public Function ReadDataAndControlType(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As Short) As Boolean
        m_intControllerID = Primery
        curr_secondery = Secondery
        ReDim conv_buf(m_intTotalTableDataSize)
        Return ReadData(conv_buf, Primery, m_intTableCommandID, m_intTotalTableDataSize, offset, Me.Table_Version)
    End Function
    ''' <summary>
    ''' Unlike the test tables, this decodes regardless of Table_Version.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        CopyDataVer1(data_direction)
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer = 1
        ElementConverter(conv_buf, ver1.com, data_direction, i, Me.IsBigEndian)
        ElementConverter(conv_buf, ver1.software, data_direction, i, Me.IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' Nothing to check
    End Sub
    ''' <summary>
    ''' The minor number is zero-padded to two digits, so minor 5 of major 2 shows as "2.05".
    ''' </summary>
    Public Function DisplayCommVersion() As String
        Return VerCommMajor & "." & String.Format("{0:00}", VerCommMinor)
    End Function
    Public Function DisplaySoftVersion() As String
        Return VerSoftMajor & "." & String.Format("{0:00}", VerSoftMinor) + "  r" + String.Format("{0:00}", VerSoftRevision)
    End Function
End Class

''' <summary>
''' Holds no record of its own; both of its rows are filled from a TestVersion found by
''' InitializeTable.
''' </summary>
Public Class VersionsDisplay
    Inherits cSmartTable
    Private m_objTestVersion As TestVersion
    Sub New()
        _ShowColumnsHeader = False
        m_boolRefreshTable = True
    End Sub


    ''' <summary>
    ''' The match is on the exact runtime type name, so a subclass of TestVersion is not picked; if
    ''' several match, the last one is kept. A TestVersion must be among RelatedObjects before
    ''' PrepareGridForDisplay or ConvertDataFromStructureToDataTable run, because both use
    ''' m_objTestVersion.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects.Item(i).GetType.Name
                Case "TestVersion"
                    m_objTestVersion = _RelatedObjects.Item(i)
            End Select
        Next

    End Sub

    ''' <summary>
    ''' No data is requested here; this only records the IDs and reports success, because the values
    ''' come from the TestVersion's own read.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        m_intControllerID = Primery
        curr_secondery = Secondery
        Return True
    End Function


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

    End Sub

    ''' <summary>
    ''' Column 0 holds the row labels, taken from the TestVersion's language collection; column 1
    ''' holds the values.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display(0, 0) = m_objTestVersion.LangCollection("SMART_Version0")
        dg_display(1, 0) = m_objTestVersion.LangCollection("SMART_Version1")
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 2
        m_intTableTotalColumns = 2

    End Sub

    ''' <summary>
    ''' Row 0 shows the software version and row 1 the communication version, matching the labels
    ''' set in PrepareGridForDisplay.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim ContType As Int16 = 0
        Dim ContSecType As Int16 = 0
        dg_table.AddData(m_objTestVersion.DisplaySoftVersion(), 0, 1)
        dg_table.AddData(m_objTestVersion.DisplayCommVersion(), 1, 1)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub


End Class


' Enum definitions for SM_CONTROLLER_STATUS
Public Enum CycleStatus
    ''' <summary>
    ''' NoCycle is zero, so a CycleStatus variable that was never assigned reads as NoCycle.
    ''' </summary>
    NoCycle = 0
    CycleOff = 1
    CycleOn = 2
End Enum
