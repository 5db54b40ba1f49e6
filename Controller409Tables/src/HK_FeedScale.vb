' Shows the read-only state of a feed scale, table command 172, as nine labelled rows: weight,
' status, three augers, valve, hopper and intermediate sensors, and alarm. The constructor sizes
' the record from the structure and sets m_boolRefreshTable. CopyData fills the structure from or
' to conv_buf in declaration order, and ConvertDataFromStructureToDataTable turns each value into
' localized text. Grid row order differs from buffer order, so rows and fields are matched by
' name, not by position.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

Public Class HK_FeedScale
    Inherits cPlatinumTable
    Protected Structure HK_FeedScale_Struct
        Dim Weight As Single
        Dim Status, HooperSensor, Intermediate, Auger1, Auger2, Auger3, Valve, Alarm As Byte
    End Structure

    Protected m_structHK_FeedScale As HK_FeedScale_Struct

    Public Sub New()
        MyBase.m_intTableCommandID = 172
        m_structHK_FeedScale = New HK_FeedScale_Struct
        ' The record size comes from the structure value rather than a fixed number.
        struct_size = Utilities.sizeof(m_structHK_FeedScale)
        m_intRecordSize = struct_size
        Me._ShowColumnsHeader = False
        m_boolRefreshTable = True
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' The Single weight comes first, then eight single-byte codes in the structure's
        ' declaration order; reordering these calls changes the buffer layout.
        Utilities.ElementConverterA(conv_buf, m_structHK_FeedScale.Weight, data_direction, 1)
        Utilities.ElementConverterA(conv_buf, m_structHK_FeedScale.Status, data_direction, 1)
        Utilities.ElementConverterA(conv_buf, m_structHK_FeedScale.HooperSensor, data_direction, 1)
        Utilities.ElementConverterA(conv_buf, m_structHK_FeedScale.Intermediate, data_direction, 1)
        Utilities.ElementConverterA(conv_buf, m_structHK_FeedScale.Auger1, data_direction, 1)
        Utilities.ElementConverterA(conv_buf, m_structHK_FeedScale.Auger2, data_direction, 1)
        Utilities.ElementConverterA(conv_buf, m_structHK_FeedScale.Auger3, data_direction, 1)
        Utilities.ElementConverterA(conv_buf, m_structHK_FeedScale.Valve, data_direction, 1)
        Utilities.ElementConverterA(conv_buf, m_structHK_FeedScale.Alarm, data_direction, 1)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        ' The whole grid is made read-only, so no value is edited through it.
        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function


    Public Overrides Sub SetRowsAndColsNum()
        MyBase.m_intTableTotalColumns = 2
        MyBase.m_intTableTotalRows = 9
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        dg_table(0, 0) = Language("m_structHK_FeedScale.Status")
        dg_table(1, 0) = Language("m_structHK_FeedScale.Weight")
        dg_table(2, 0) = Language("m_structHK_FeedScale.Auger1")
        dg_table(3, 0) = Language("m_structHK_FeedScale.Auger2")
        dg_table(4, 0) = Language("m_structHK_FeedScale.Auger3")
        dg_table(5, 0) = Language("m_structHK_FeedScale.Valve")
        dg_table(6, 0) = Language("m_structHK_FeedScale.HooperSensor")
        dg_table(7, 0) = Language("m_structHK_FeedScale.Intermediate")
        dg_table(8, 0) = Language("m_structHK_FeedScale.Alarm")

        ' Each numeric code picks its text by being appended to a key prefix; for example, Auger1
        ' = 2 looks up HK_FeedScaleAuger2. The valve shares the auger prefix, both sensors use the
        ' open/close prefix and the alarm uses off/on.
        dg_table(0, 1) = Language("HK_FeedScaleStatus" & m_structHK_FeedScale.Status)
        ' The weight goes through the base WeightToView formatting instead of a label lookup.
        dg_table(1, 1) = MyBase.WeightToView(m_structHK_FeedScale.Weight, False)
        dg_table(2, 1) = Language("HK_FeedScaleAuger" & m_structHK_FeedScale.Auger1)
        dg_table(3, 1) = Language("HK_FeedScaleAuger" & m_structHK_FeedScale.Auger2)
        dg_table(4, 1) = Language("HK_FeedScaleAuger" & m_structHK_FeedScale.Auger3)
        dg_table(5, 1) = Language("HK_FeedScaleAuger" & m_structHK_FeedScale.Valve)
        dg_table(6, 1) = Language("HK_FeedScaleOpenClose" & m_structHK_FeedScale.HooperSensor)
        dg_table(7, 1) = Language("HK_FeedScaleOpenClose" & m_structHK_FeedScale.Intermediate)
        dg_table(8, 1) = Language("HK_FeedScaleOffOn" & m_structHK_FeedScale.Alarm)

    End Sub

End Class
