''' <summary>
''' Turns queued CO2 sensor history records into rows of the table from SensorHistory, using table
''' command ID 139. Each row gets the growth day, the record index, and the average, minimum and
''' maximum values as whole-number text. The index is also stored in m_intListAddedIndexes. When
''' MinimumValue equals 1000, all three value columns get the translated "PP_na" text instead of
''' numbers.
''' </summary>
Public Class NewHistoryCO2
    Inherits SolnoLio.SensorHistory

    Public Sub New()
        MyBase.New("CO2")
        m_intTableCommandID = 139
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

        m_objTableRecordToAdd.Item("AverageValue") = IIf(strNA <> "", strNA, String.Format("{0:0}", m_objQueueRecord.ControllerData.AverageValue))
        m_objTableRecordToAdd.Item("MinimumValue") = IIf(strNA <> "", strNA, String.Format("{0:0}", m_objQueueRecord.ControllerData.MinimumValue))
        m_objTableRecordToAdd.Item("MaximumValue") = IIf(strNA <> "", strNA, String.Format("{0:0}", m_objQueueRecord.ControllerData.MaximumValue))

        'add new record to Co2 datatable
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)


    End Sub

End Class
