' Keeps the analog input assignments for two cards, twelve byte slots each, plus a parallel array
' of temperature sensor types, and moves them between the device buffer and an editing grid.
' CopyData fills or drains the arrays through conv_buf. ConvertDataFromStructureToDataTable writes
' the selected card's slots into the table, PrepareGridForDisplay builds the combo lists, and
' UpdateStruct reads the user's choices back. All grid work uses card_number, set through
' CardNumber, and maps grid row r to slot r+1, so slot 0 is stored and exported but never shown.
' Only table versions 5 and up are handled, and version 6 adds the sensor type column and byte.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

Public Class AnalogSensors
    Inherits cTable

#Region "Definitions"

    ''' <summary>
    ''' Values run from 0 to 23 in declaration order: Temp_Sensor_1 to Temp_Sensor_13 are 0 to 12,
    ''' Circuit_Breaker is 13, CO2_Sensor is 17 and Curtain_6 is 23. These numbers are compared with
    ''' the stored bytes and form the suffixes of the combo language keys.
    ''' </summary>
    Private Enum AnalogSensor
        Temp_Sensor_1
        Temp_Sensor_2
        Temp_Sensor_3
        Temp_Sensor_4
        Temp_Sensor_5
        Temp_Sensor_6
        Temp_Sensor_7
        Temp_Sensor_8
        Temp_Sensor_9
        Temp_Sensor_10
        Temp_Sensor_11
        Temp_Sensor_12

        Temp_Sensor_13 'compatibility only

        Circuit_Breaker
        Hum_Sensor_In
        Hum_Sensor_Out 'compatibility only
        Wind_Direction
        CO2_Sensor 'compatibility Only
        Curtain_1
        Curtain_2
        Curtain_3
        Curtain_4
        Curtain_5
        Curtain_6


    End Enum

    ''' <summary>
    ''' NTC and FourTo20mA are stored as bytes 0 and 1, and 0xFF marks a slot that is not a
    ''' temperature sensor. The member names, not the numbers, form the TempSensorTypeCombo language
    ''' keys.
    ''' </summary>
    Private Enum TempSensorType
        None = &HFF
        NTC = &H0
        FourTo20mA = &H1
    End Enum

    ''' <summary>
    ''' Slots per card; the grid shows only ARRAY_SIZE - 1 of them.
    ''' </summary>
    Const ARRAY_SIZE As Int16 = 12

#End Region

    Dim card_number As Byte

    ''' <summary>
    ''' Indexed as (card 0 or 1, slot 0 to 11).
    ''' </summary>
    Dim m_arrayIntAnalogSensors(0 To 1, 0 To ARRAY_SIZE - 1) As Byte
    ''' <summary>
    ''' Same shape as the sensor array; read or written only when Table_Version is 6.
    ''' </summary>
    Dim m_arrayIntTempSensorType(0 To 1, 0 To ARRAY_SIZE - 1) As Byte

    ''' <summary>
    ''' Set in InitializeTable and indexed with the one-based card number to test whether the card
    ''' is installed.
    ''' </summary>
    Dim m_objPandP As PlugAndPlay

    Public Sub New()
        m_intTableCommandID = &H3F
        _ShowColumnsHeader = True
        m_strTableName = "Menu_8_3P"

        enable_send_to = False
    End Sub


    ''' <summary>
    ''' analog_input is one-based (1 or 2), while index is the raw zero-based slot, so Sensor(1, 0)
    ''' reads the slot the grid never shows. Other values raise an index error.
    ''' </summary>
    Default Public ReadOnly Property Sensor(ByVal analog_input As Byte, ByVal index As Integer) As Byte
        Get
            Return m_arrayIntAnalogSensors(analog_input - 1, index)
        End Get
    End Property

    ''' <summary>
    ''' Stored zero-based for array indexing and exposed one-based, so setting 2 stores 1. Under
    ''' VB's default overflow checks, setting 0 fails because -1 does not fit in a Byte.
    ''' </summary>
    Public Property CardNumber() As Byte
        Get
            Return card_number + 1
        End Get

        Set(ByVal value As Byte)
            card_number = value - 1
        End Set
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Matches by runtime type name. If no PlugAndPlay is supplied, m_objPandP stays Nothing,
        ' and DisplayDataGridVer5 depends on it.
        For Each item In _RelatedObjects
            Select Case item.GetType.Name

                Case "PlugAndPlay"
                    m_objPandP = item

            End Select

        Next


    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Versions below 5 leave the arrays untouched.
        If Table_Version >= 5 Then

            CopyDataVer5(data_direction)

        End If
    End Sub

    Private Sub CopyDataVer5(ByVal data_direction As DataDirection)

        'I.e: two cards with 12 sensors each
        Dim index As Integer = 1

        ' card_number is not used here: both cards are converted in one pass, card 0 slots 0 to 11
        ' and then card 1, with the same index variable passed to every call. In version 6, each
        ' slot's type byte is converted right after its function byte.
        For cards As Integer = 0 To 1
            For sensor As Integer = 0 To 11
                Utilities.ElementConverter(conv_buf, m_arrayIntAnalogSensors(cards, sensor), data_direction, index, IsBigEndian)
                If Table_Version = 6 Then
                    Utilities.ElementConverter(conv_buf, m_arrayIntTempSensorType(cards, sensor), data_direction, index, IsBigEndian)
                End If
            Next

        Next
    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' For versions below 5 the function ends without a Return, so it yields the default False.
        If Table_Version >= 5 Then

            Return DisplayDataGridVer5(dg_display)

        End If
    End Function

    Private Function DisplayDataGridVer5(ByRef dg_display As datagridDisplay) As Boolean

        Dim index As Integer
        Dim curr_analog_temp_type As TempSensorType
        Dim curr_analog_value As AnalogSensor


        ' A zero from PlugAndPlay for this card means it is not installed, and returning False
        ' stops the grid from being prepared.
        If m_objPandP(card_number + 1) = 0 Then 'no card

            MessageBox.Show(Language("PPE_No_Card_Msg"), m_strTableCaption, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False

        End If

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns.Item(0).HeaderText = Language("PPE_Install_Analog0").ToString
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = Language("PPE_Install_Analog1").ToString

        If Table_Version = 6 Then
            dg_display.TheDataGrid.Columns.Item(2).HeaderText = Language("PPE_Install_Analog2").ToString
        End If


        dg_display.TheDataGrid.Columns(0).ReadOnly = True ' actually the grid should be read only

        dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell

        If Table_Version = 6 Then

            dg_display.ColumnPresentation(2) = New DataGridViewComboBoxCell

            ' Row index shows slot index+1. Rows whose stored type is 0xFF get no choices in the
            ' type column; the other rows get the NTC and 4-20 mA entries, with one ComboCellList
            ' assignment for each.
            For index = 0 To m_intTableTotalRows - 1
                curr_analog_temp_type = m_arrayIntTempSensorType(card_number, index + 1)

                If curr_analog_temp_type <> TempSensorType.None Then
                    dg_display.ComboCellList(index, 2) = Language("TempSensorTypeCombo" & TempSensorType.NTC.ToString)
                    dg_display.ComboCellList(index, 2) = Language("TempSensorTypeCombo" & TempSensorType.FourTo20mA.ToString)
                End If

            Next

        End If


        For index = 0 To m_intTableTotalRows - 1
            ' Every row gets the same 24 function entries, codes 0 to 23. Concatenating the enum
            ' yields its number, so the keys run from PPE_Install_Analog_Combo0 to
            ' PPE_Install_Analog_Combo23.
            For curr_analog_value = AnalogSensor.Temp_Sensor_1 To 23
                If Table_Version < 5 And curr_analog_value = AnalogSensor.CO2_Sensor Then
                    Continue For
                End If

                dg_display.ComboCellList(index, 1) = Language("PPE_Install_Analog_Combo" & curr_analog_value).ToString

            Next
        Next

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Eleven rows for slots 1 to 11, and two columns, or three in version 6 for the sensor
        ' type.
        m_intTableTotalRows = ARRAY_SIZE - 1
        m_intTableTotalColumns = 2

        If Table_Version = 6 Then m_intTableTotalColumns += 1

    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version >= 5 Then

            UpdateDataGridVer5(dg_table)

        End If
    End Sub


    Private Sub UpdateDataGridVer5(ByRef dg_table As datagridTable)
        Dim curr_analog_temp_type As TempSensorType
        Dim index As Integer


        ' For each row, column 0 shows the one-based row number and column 1 the label for the
        ' slot's function code; code 14, for example, gives key PPE_Install_Analog_Combo14. In
        ' version 6, column 2 shows the type name key, such as TempSensorTypeComboNone for 0xFF.
        For index = 0 To m_intTableTotalRows - 1

            curr_analog_temp_type = m_arrayIntTempSensorType(card_number, index + 1)

            dg_table.AddData(index + 1, index, 0)

            dg_table.AddData(Language("PPE_Install_Analog_Combo" & m_arrayIntAnalogSensors(card_number, index + 1)), index, 1)

            If Table_Version = 6 Then dg_table.AddData(Language("TempSensorTypeCombo" & curr_analog_temp_type.ToString), index, 2)

        Next

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Table_Version >= 5 Then

            UpdateStructVer5(dg_table, dg_display)

        End If

    End Sub

    Private Sub UpdateStructVer5(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        Dim index As Integer
        Dim curr_analog_temp_type As TempSensorType

        For index = 0 To m_intTableTotalRows - 1
            ' The display value of column 1 is taken as the function code.
            m_arrayIntAnalogSensors(card_number, index + 1) = dg_display.Item(index, 1)

            If Table_Version = 6 Then
                ' Codes 0 to 12 are temperature sensors and need a type, so a '---' cell defaults
                ' to NTC and the table is updated to match. Any other code, such as 13 for
                ' Circuit_Breaker, forces 0xFF and shows '---'.
                Select Case dg_display.Item(index, 1)
                    Case AnalogSensor.Temp_Sensor_1 To AnalogSensor.Temp_Sensor_13
                        If dg_table.Item(index, 2).ToString = "---" Then
                            dg_table.AddData(Language("TempSensorTypeCombo" & TempSensorType.NTC.ToString), index, 2)
                            curr_analog_temp_type = TempSensorType.NTC
                        Else
                            curr_analog_temp_type = dg_display.Item(index, 2)
                        End If
                    Case Else
                        curr_analog_temp_type = TempSensorType.None
                        dg_table.AddData("---", index, 2)
                End Select
                m_arrayIntTempSensorType(card_number, index + 1) = curr_analog_temp_type
            End If

        Next


    End Sub

    ''' <summary>
    ''' No per-cell checks are made for this table.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub


    ''' <summary>
    ''' Returns all 12 slots of the selected card, slot 0 included, as decimal strings; the type
    ''' bytes are not included.
    ''' </summary>
    Public Function ToArray() As String()
        Dim retArray As String() = New String(ARRAY_SIZE - 1) {}

        For i As Integer = 0 To ARRAY_SIZE - 1
            retArray(i) = m_arrayIntAnalogSensors(card_number, i)
        Next

        Return retArray

    End Function

End Class
