' Holds one calibration record, moves it field by field between conv_buf and a structure, and
' shows it in a read-only grid of seven rows and three columns. InitializeTable builds the
' localized row labels. SetRowsAndColsNum fixes the grid size. DisplayDataGridVer1 writes the
' captions and labels, and ConvertDataFromStructureToDataTable fills the value columns. The
' constructor sizes the structure's arrays, which must happen before CopyData or the grid fill
' index them.
Imports System.Windows.Forms
Imports DalnoMex

Public Class Calibration
    Inherits cSmartTable

    ''' <summary>
    ''' The field order matches the order CopyData transfers: Wind_Dir, Hum, three temperatures, two
    ''' D factors, four S factors, then the four curtain values.
    ''' </summary>
    Structure structCalibration
        Dim Wind_Dir As Integer 'Pulse number of wind direction
        Dim Hum As Short 'Humidity
        Dim Temp_Sensor() As Short '3 temperature sensors
        Dim D_Factor() As Single '2 differential humidity factors
        Dim S_Factor() As Single '4 differential humidity factors
        Dim CurtainOpen1 As Short
        Dim CurtainClose1 As Short
        Dim CurtainOpen2 As Short
        Dim CurtainClose2 As Short

        ''' <summary>
        ''' Array fields in a structure start as Nothing, so this must run before any element is
        ''' read or written; it gives three, two and four elements.
        ''' </summary>
        Sub initialize()
            ReDim Temp_Sensor(2)
            ReDim D_Factor(1)
            ReDim S_Factor(3)
        End Sub
    End Structure

    Dim m_structCalibration As structCalibration ' See: DAT_Calib_Struct at SmartTeam
    Dim m_listStrCalibrationSensors As New List(Of String)
    Dim m_dgt As DalnoMex.datagridTable

    ''' <summary>
    ''' Sizes the structure arrays before any transfer and sets this table's command identifier.
    ''' </summary>
    Sub New()
        m_structCalibration.initialize()
        m_intTableCommandID = 30
    End Sub


    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Dim strTemp3 As String = Language.Item("SM_TempSensor3")

        ' When sensor 3 is configured as the outside sensor, its row is labelled as outside
        ' temperature instead.
        If m_enumTemperatureSensor3Function = Smart.TemperatureSensor3Function.AsOutTemperatureSensor Then
            strTemp3 = Language.Item("SM_OutTemp")
        End If

        ' The order here is the grid's row order: rows 0-2 are temperatures, 3 is humidity, 4-5
        ' are pulses and 6 is wind direction. Each call appends, so a second call adds duplicates
        ' after the first seven, which the display never reads.
        m_listStrCalibrationSensors.AddRange({Language.Item("SM_TempSensor1"), Language.Item("SM_TempSensor2"), strTemp3,
                                                Language.Item("SM_Humidity"), Language.Item("SM_WaterPulse"), Language.Item("SM_FeedPulse"), Language.Item("SM_WindDirection")})

    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)

        ' All calls share this index, starting at 1, so the call order below defines the layout of
        ' conv_buf in both directions; reordering or inserting a field shifts every later one.
        Dim i As Integer = 1

        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCalibration.Wind_Dir, data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCalibration.Hum, data_direction, i, IsBigEndian)

        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCalibration.Temp_Sensor(0), data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCalibration.Temp_Sensor(1), data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCalibration.Temp_Sensor(2), data_direction, i, IsBigEndian)

        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCalibration.D_Factor(0), data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCalibration.D_Factor(1), data_direction, i, IsBigEndian)

        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCalibration.S_Factor(0), data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCalibration.S_Factor(1), data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCalibration.S_Factor(2), data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCalibration.S_Factor(3), data_direction, i, IsBigEndian)

        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCalibration.CurtainOpen1, data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCalibration.CurtainClose1, data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCalibration.CurtainOpen2, data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_structCalibration.CurtainClose2, data_direction, i, IsBigEndian)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        ' Only version 1 gets captions and row labels; other versions return True with the grid
        ' untouched.
        If Table_Version = 1 Then

            Return DisplayDataGridVer1(dg_display)

        Else
            Return True
        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("SM_Calib_Caption0").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("SM_Calib_Caption1").ToString
        dg_display.TheDataGrid.Columns(2).HeaderText = Language.Item("SM_Calib_Caption2").ToString

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.ReadOnly = True

        ' m_intTableTotalRows is 7 from SetRowsAndColsNum, and the label list holds seven entries
        ' only after InitializeTable, so display must follow InitializeTable or this index fails.
        For i As Integer = 0 To m_intTableTotalRows - 1

            dg_display.Item(i, 0) = m_listStrCalibrationSensors(i)

        Next

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 3
        m_intTableTotalRows = 7

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        ' Temperatures are stored in hundredths, and a raw 10000 (100.0) marks an undefined
        ' sensor; otherwise, for example, raw 2350 becomes 23.5, passes through TempToView and is
        ' shown with one decimal.
        If (m_structCalibration.Temp_Sensor(0) / 100) = 100 Then
            dg_table.AddData(Language.Item("SM_NOT_DEFINE"), 0, 1)
        Else
            dg_table.AddData(String.Format("{0:0.0}", (TempToView(CSng(m_structCalibration.Temp_Sensor(0) / 100), True))), 0, 1)
        End If

        If (m_structCalibration.Temp_Sensor(1) / 100) = 100 Then
            dg_table.AddData(Language.Item("SM_NOT_DEFINE"), 1, 1)
        Else
            dg_table.AddData(String.Format("{0:0.0}", (TempToView(CSng(m_structCalibration.Temp_Sensor(1) / 100), True))), 1, 1)
        End If

        If (m_structCalibration.Temp_Sensor(2) / 100) = 100 Then
            dg_table.AddData(Language.Item("SM_NOT_DEFINE"), 2, 1)
        Else
            dg_table.AddData(String.Format("{0:0.0}", (TempToView(CSng(m_structCalibration.Temp_Sensor(2) / 100), True))), 2, 1)
        End If

        ' Humidity is stored in tenths with -10 as the undefined marker; raw 654 gives 65.4, shown
        ' as "65" by the no-decimal format.
        If (m_structCalibration.Hum) = -10 Then
            dg_table.AddData(Language.Item("SM_NOT_DEFINE"), 3, 1)
        Else
            dg_table.AddData(String.Format("{0:0}", (m_structCalibration.Hum / 10)), 3, 1)
        End If

        dg_table.AddData(String.Format("{0:0.0}", m_structCalibration.D_Factor(0)), 4, 1)
        dg_table.AddData(String.Format("{0:0.0}", m_structCalibration.D_Factor(1)), 5, 1)
        ' Wind_Dir is stored in hundredths and divided as a Double, so raw 2750 shows 27.5.
        dg_table.AddData(m_structCalibration.Wind_Dir / 100, 6, 1)

        ' Column 2 holds the S factors: the first three, beside the temperature rows, go through
        ' TempToView with False; the fourth sits beside humidity unconverted; the pulse and wind
        ' rows get placeholders.
        dg_table.AddData(TempToView(m_structCalibration.S_Factor(0), False), 0, 2)
        dg_table.AddData(TempToView(m_structCalibration.S_Factor(1), False), 1, 2)
        dg_table.AddData(TempToView(m_structCalibration.S_Factor(2), False), 2, 2)
        dg_table.AddData(m_structCalibration.S_Factor(3), 3, 2)

        dg_table.AddData("---", 4, 2)
        dg_table.AddData("---", 5, 2)
        dg_table.AddData("---", 6, 2)

    End Sub
End Class
