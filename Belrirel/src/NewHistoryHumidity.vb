''' <summary>
''' Turns queued humidity history records into table rows for table command ID 84. Each row stores
''' the growth day, the record index and three values, and each index is logged in
''' m_intListAddedIndexes. A MinimumValue of 1000 replaces all three values with the translated
''' "PP_na" text.
''' </summary>
Public Class NewHistoryHumidity
    Inherits SolnoLio.SensorHistory

    Public Sub New()
        MyBase.New("Humidity")
        m_intTableCommandID = 84
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()

        'get record from queue
        m_objQueueRecord = m_objRecordsQueue.Dequeue

        'add record columns to table
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

        Dim strNA As String = ""
        If m_objQueueRecord.ControllerData.MinimumValue = 1000 Then strNA = CStr(Language.Item("PP_na"))

        m_objTableRecordToAdd.Item("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd.Item("RecordIndex") = m_objQueueRecord.RecordIndex

        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd.Item("RecordIndex")))

        ' Values are written as text with one decimal, so 55 becomes "55.0". IIf evaluates both
        ' branches, so the formatting runs even for "PP_na" rows.
        m_objTableRecordToAdd.Item("AverageValue") = IIf(strNA <> "", strNA, String.Format("{0:0.0}", m_objQueueRecord.ControllerData.AverageValue))
        m_objTableRecordToAdd.Item("MinimumValue") = IIf(strNA <> "", strNA, String.Format("{0:0.0}", m_objQueueRecord.ControllerData.MinimumValue))
        m_objTableRecordToAdd.Item("MaximumValue") = IIf(strNA <> "", strNA, String.Format("{0:0.0}", m_objQueueRecord.ControllerData.MaximumValue))

        'add new record to Humidity datatable
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)


    End Sub

End Class
