''' <summary>
''' Turns queued temperature history records into table rows for table command ID 83. Its check
''' value is 10000, not the 1000 used by the CO2 and humidity classes. The values pass through
''' TempToView instead of a fixed number format.
''' </summary>
Public Class NewHistoryTemperature
    Inherits SolnoLio.SensorHistory

    Public Sub New()
        MyBase.New("Temperature")
        m_intTableCommandID = 83
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()

        'get record from queue
        m_objQueueRecord = m_objRecordsQueue.Dequeue

        'add record columns to table
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

        Dim strNA As String = ""
        If m_objQueueRecord.ControllerData.MinimumValue = 10000 Then strNA = CStr(Language.Item("PP_na"))

        m_objTableRecordToAdd.Item("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd.Item("RecordIndex") = m_objQueueRecord.RecordIndex

        m_intListAddedIndexes.Add(m_objQueueRecord.RecordIndex)

        ' Because IIf evaluates every argument, TempToView runs for all three values even when the
        ' row shows "PP_na".
        m_objTableRecordToAdd.Item("AverageValue") = IIf(strNA <> "", strNA, TempToView(m_objQueueRecord.ControllerData.AverageValue))
        m_objTableRecordToAdd.Item("MinimumValue") = IIf(strNA <> "", strNA, TempToView(m_objQueueRecord.ControllerData.MinimumValue))
        m_objTableRecordToAdd.Item("MaximumValue") = IIf(strNA <> "", strNA, TempToView(m_objQueueRecord.ControllerData.MaximumValue))

        'add new record to temperature datatable
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)


    End Sub


End Class
