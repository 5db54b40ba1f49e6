' Defines the program's own history tables on top of the SolnoLio base classes, so each table
' carries its own command ID and, where needed, a wider record and column list. The water table
' decodes each received block into records, derives total drink and total water, then turns queued
' records into formatted DataTable rows. The two heater tables rebuild their record and one column
' per heater after base initialization, doubling the heater count for table version 2. The scale
' classes only choose a scale type and pass 96 to their base.
Imports SolnoLio
Imports DalnoMex
Public Class NewHistoryWater
    Inherits SolnoLio.PlatinumHistoryWater
    Public Sub New()
        ' The record is built from the extended controller data first, so the sizeof on the next
        ' line counts the Fogger and Flushing fields too.
        m_objHistoryRecord = New WaterHistoryRecordData(New PPWaterControllerData)
        struct_size = Utilities.sizeof(m_objHistoryRecord.ControllerData)
        ' Coolpad is removed and re-added so the columns end with TotalWater, Coolpad, Fogger,
        ' Flushing, and that order also drives the header order in SetLanguageColumnsNames.
        m_strListDBTableColumnsNames.Remove("Coolpad")
        m_strListDBTableColumnsNames.AddRange({"TotalWater", "Coolpad", "Fogger", "Flushing"})
        ' The table is created only after the column list is final.
        CreateHistoryDBTable()
        m_intRecordSize = struct_size
        ' The buffer holds 80 records, so a 40-byte record gives 3200 bytes.
        m_intControllersHistoryBufferSizeInBytes = 80 * m_intRecordSize
        m_intTableCommandID = 126
    End Sub
    ''' <summary>
    ''' Adds the two extra water readings held by this controller type.
    ''' </summary>
    Protected Class PPWaterControllerData
        Inherits WaterControllerData
        Public Fogger As Single
        Public Flushing As Single
    End Class

    ''' <summary>
    ''' Each call turns exactly one queued record into one new row.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        m_intListAddedIndexes.Add(m_objQueueRecord.RecordIndex)
        ' A change of -1 is shown as the localized PP_na text. IIf evaluates both branches, so the
        ' Language lookup runs even when the value is kept.
        m_objTableRecordToAdd("TotalDrinkChange") = IIf(m_objQueueRecord.CalculatedData.ChangeTotalDrink = -1, Language("PP_na"), m_objQueueRecord.CalculatedData.ChangeTotalDrink)
        m_objTableRecordToAdd("Water_1Change") = IIf(m_objQueueRecord.CalculatedData.ChangeWater_1 = -1, Language("PP_na"), m_objQueueRecord.CalculatedData.ChangeWater_1)
        m_objTableRecordToAdd("Water_2Change") = IIf(m_objQueueRecord.CalculatedData.ChangeWater_2 = -1, Language("PP_na"), m_objQueueRecord.CalculatedData.ChangeWater_2)
        ' The format "{0:0}" rounds to a whole number, so 12.6 is stored as "13".
        m_objTableRecordToAdd("Water_1Daily") = String.Format("{0:0}", m_objQueueRecord.ControllerData.Water_1)
        m_objTableRecordToAdd("Water_2Daily") = String.Format("{0:0}", m_objQueueRecord.ControllerData.Water_2)
        m_objTableRecordToAdd("TotalDrinkDaily") = String.Format("{0:0}", m_objQueueRecord.CalculatedData.TotalDrink)
        m_objTableRecordToAdd("Coolpad") = String.Format("{0:0}", m_objQueueRecord.ControllerData.Cooling)
        m_objTableRecordToAdd("Fogger") = String.Format("{0:0}", m_objQueueRecord.ControllerData.Fogger)
        m_objTableRecordToAdd("Flushing") = String.Format("{0:0}", m_objQueueRecord.ControllerData.Flushing)
        m_objTableRecordToAdd("TotalWater") = String.Format("{0:0}", m_objQueueRecord.CalculatedData.TotalWater)
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
    End Sub

    Protected Overrides Sub SetLanguageColumnsNames()
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()
        m_strListLanguageColumnsNames.Add(Language("History_Day"))
        ' The first header is always the day header, and the list then continues from column index
        ' 2. For the column Fogger the lookup key is "WaterHistoryColumnHeader_Fogger".
        For index As Int32 = 2 To m_strListDBTableColumnsNames.Count - 1
            m_strListLanguageColumnsNames.Add(Language("WaterHistoryColumnHeader_" & m_strListDBTableColumnsNames(index)).ToString)
        Next
        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Try
            Dim TempData As Single
            Dim Size As Int32 = 1

            ' A fresh record is made for each record in the block, so records never share
            ' controller data.
            For i As Int32 = 0 To m_intNofRecordsInBlock - 1
                m_objHistoryRecord = New WaterHistoryRecordData(New PPWaterControllerData)
                ' The order of the ElementConverterA calls sets which field each value fills, so
                ' reordering them would shift every later field.
                ElementConverterA(conv_buf, TempData, data_direction, Size)
                m_objHistoryRecord.UpdateData(WaterStructMember.Water_1, TempData)
                ElementConverterA(conv_buf, TempData, data_direction, Size)
                m_objHistoryRecord.UpdateData(WaterStructMember.Water_2, TempData)
                ' Total drink is computed after both water values are set, so Water_1 of 120 and
                ' Water_2 of 80 give 200.
                TempData = m_objHistoryRecord.ControllerData.Water_1 + m_objHistoryRecord.ControllerData.Water_2
                m_objHistoryRecord.UpdateData(WaterStructMember.CalculatedTotalDrink, TempData)
                ElementConverterA(conv_buf, TempData, data_direction, Size)
                m_objHistoryRecord.UpdateData(WaterStructMember.Flowmeter_1, TempData)
                ElementConverterA(conv_buf, TempData, data_direction, Size)
                m_objHistoryRecord.UpdateData(WaterStructMember.Flowmeter_2, TempData)
                ElementConverterA(conv_buf, TempData, data_direction, Size)
                m_objHistoryRecord.UpdateData(WaterStructMember.Flowmeter_1_Old, TempData)
                ' Total water adds cooling, fogger and flushing to both water values, so 120, 80,
                ' 10, 5 and 5 give 220.
                TempData = m_objHistoryRecord.ControllerData.Water_1 + m_objHistoryRecord.ControllerData.Water_2 + m_objHistoryRecord.ControllerData.Cooling + m_objHistoryRecord.ControllerData.Fogger + m_objHistoryRecord.ControllerData.Flushing
                m_objHistoryRecord.UpdateData(WaterStructMember.CalculatedTotalWater, TempData)
                ' When m_intCurrentPCIndex is 1, all three flowmeter values are replaced with -1.
                If (m_intCurrentPCIndex) = 1 Then
                    m_objHistoryRecord.UpdateData(WaterStructMember.Flowmeter_1_Old, -1)
                    m_objHistoryRecord.UpdateData(WaterStructMember.Flowmeter_1, -1)
                    m_objHistoryRecord.UpdateData(WaterStructMember.Flowmeter_2, -1)
                End If
                ' The difference step runs on the finished record, before the offsets and growth
                ' day advance to the next record.
                SetWaterDiffData()
                AdvancedOffsetsAndGrowthDay()
            Next
        Catch ex As Exception
            ' Any exception is logged with the controller ID and ends the rest of the block.
            WriteErrorToFile("NewHistoryWater", "CopyData", m_intControllerID, TableCmd, ex.ToString, 0, False, "")
        End Try
    End Sub
End Class
Public Class NewHistoryFeed
    Inherits SolnoLio.PlatinumHistoryFeed
    Public Sub New()
        m_intTableCommandID = 85
    End Sub
End Class
Public Class NewHistoryMortality
    Inherits SolnoLio.PlatinumHistoryMortality
    Public Sub New()
        m_intTableCommandID = 88
    End Sub
End Class
Public Class NewHistoryHeaters
    Inherits SolnoLio.PlatinumHistoryHeaters
    Public Sub New()
        MyBase.New("Heaters", False)
        m_intTableCommandID = 89
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Version 2 doubles the count, so 8 heaters become 16 and give columns Low_1 to Low_16.
        If Table_Version = 2 Then TOTAL_HEATERS = TOTAL_HEATERS * 2
        ' The controller data is given the heater count minus one, which is 15 for 16 heaters.
        m_objHistoryRecord = New HeatersHistoryRecordData With {.ControllerData = New HeatersControllerData(TOTAL_HEATERS - 1)}
        ' The record size here is half of sizeof, so a 66-byte structure gives 33. CInt rounds any
        ' odd half.
        struct_size = CInt(Utilities.sizeof(m_objHistoryRecord.ControllerData) / 2)
        m_strTableName = "Heaters"
        For t As Int32 = 1 To TOTAL_HEATERS
            m_strListDBTableColumnsNames.Add("Low_" & t)
        Next
        CreateHistoryDBTable()
        m_intRecordSize = struct_size
        m_intControllersHistoryBufferSizeInBytes = 80 * m_intRecordSize
        ' Headers are rebuilt here because the Low_ columns were added after the base
        ' initialization.
        SetLanguageColumnsNames()
    End Sub
End Class

Public Class NewHistoryRadiant
    Inherits SolnoLio.PlatinumHistoryHeaters
    Public Sub New()
        MyBase.New("Radiant Heaters", True)
        m_intTableCommandID = 71
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        If Table_Version = 2 Then TOTAL_HEATERS = TOTAL_HEATERS * 2
        m_objHistoryRecord = New HeatersHistoryRecordData With {.ControllerData = New HeatersControllerData(TOTAL_HEATERS - 1)}
        ' Unlike the plain heater table, this one uses the full structure size, because each
        ' heater has both a Low and a High column.
        struct_size = Utilities.sizeof(m_objHistoryRecord.ControllerData)
        m_strTableName = "Radiant Heaters"
        ' Columns are interleaved per heater: Low_1, High_1, Low_2, High_2, and so on.
        For t As Int32 = 1 To TOTAL_HEATERS
            m_strListDBTableColumnsNames.Add("Low_" & t)
            m_strListDBTableColumnsNames.Add("High_" & t)
        Next
        CreateHistoryDBTable()
        m_intRecordSize = struct_size
        m_intControllersHistoryBufferSizeInBytes = 80 * m_intRecordSize
    End Sub
End Class

Public Class NewScaleHistory
    Inherits PlatinumScaleHistory
    Public Sub New()
        MyBase.New(24 * 4)
    End Sub
End Class

''' <summary>
''' This class and the three after it differ only in the ScalesTypes value passed to the shared
''' base, and each passes 96.
''' </summary>
Public Class Scale2Male1Data
    Inherits SolnoLio.ScaleBaseClass
    Public Sub New()
        MyBase.New(ScalesTypes.Combined, 24 * 4)

    End Sub
End Class
Public Class Female2ScaleData
    Inherits SolnoLio.ScaleBaseClass
    Public Sub New()
        MyBase.New(ScalesTypes.Female, 24 * 4)
    End Sub
End Class
Public Class Male2ScaleData
    Inherits SolnoLio.ScaleBaseClass
    Public Sub New()
        MyBase.New(ScalesTypes.Male, 24 * 4)
    End Sub
End Class
Public Class CommonScaleData
    Inherits SolnoLio.ScaleBaseClass
    Public Sub New()
        MyBase.New(ScalesTypes.Uniformity, 24 * 4)
    End Sub
End Class
