' Reads per-day counters from a controller and merges two related series into one table row per
' growth day. Relayted tables only work out a block range and fill conv_buf through the
' communication message assembly. NewHistoryMortality decodes its own series, keeps a running
' total, and for each day looks up the related table's DailyData by growth day to fill the second
' pair of columns. NewHistoryEggs reuses that record layout, with eggs in the female fields and
' hatches in the male fields. CopyData enqueues records on m_objRecordsQueue and each
' AddReceivedRecordToDB call dequeues one row, while the related table is bound only in
' InitializeTable, which therefore has to run before CopyData.
Imports System.Data.OleDb
Imports SolnoLio.DailyDataHistoryClass
Imports DalnoMex.Utilities
Imports System.Math

''' <summary>
''' Base for the related series: it fetches the raw block and does not build table rows itself.
''' </summary>
Public Class DailyDataHistoryRelaytedClass
    Inherits DailyDataHistoryClass


#Region "Constructors"

    Public Sub New()
        MyBase.New
        ' Each record is one 2-byte value, so struct_size and m_intRecordSize are both 2.
        struct_size = 2
        m_intRecordSize = struct_size
    End Sub


#End Region

#Region "Public Methods"


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        Call MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The block covers the days from the current PC index up to the growth day; for example
        ' growth day 10 and index 3 give (10-3)*2 = 14 bytes, 7 records, and an offset of 6.
        m_intTotalTableDataSize = (m_intGrowthDay - m_intCurrentPCIndex) * m_intRecordSize
        m_intTotalNofRecords = m_intTotalTableDataSize / m_intRecordSize
        m_intOffset = m_intCurrentPCIndex * m_intRecordSize


    End Sub

    Public Overrides Function ReadData(ByVal Primary As System.Byte, ByVal Secondery As System.Byte, ByVal offset As System.UInt16) As Boolean
        Dim ret = False

        m_intControllerID = Primary
        curr_secondery = Secondery
        ' ReDim takes an upper bound, so conv_buf ends up one byte longer than the table data
        ' size.
        ReDim conv_buf(m_intTotalTableDataSize)
        ' The size and offset sent come from InitializeTable, so that must have run first or the
        ' request uses stale values.
        ret = m_objCommunicationMessageAssembly.ReadMessage(conv_buf, Primary, m_intTableCommandID, m_intTotalTableDataSize, m_intOffset, _
                                                                           m_enumTableVersion, m_intRecordSize)
        Return ret


    End Function

#End Region


End Class
Public Class MaleMortalityHistory
    Inherits DailyDataHistoryRelaytedClass

#Region "Constructors"

    Public Sub New()
        MyBase.New
        ' Command 69 selects the male mortality series on the controller.
        m_intTableCommandID = 69
    End Sub

#End Region

End Class

''' <summary>
''' Derives straight from DailyDataHistoryClass, so it uses the base InitializeTable and ReadData
''' rather than the relayted range logic.
''' </summary>
Public Class FemaleMortalityHistory
    Inherits DailyDataHistoryClass
#Region "Constructors"

    Public Sub New()
        MyBase.New
        ' Set the read and write commands ID's.
        m_intTableCommandID = 68
    End Sub

#End Region


End Class
Public Class NewHistoryMortality
    Inherits FemaleMortalityHistory


#Region "Members"

    ''' <summary>
    ''' The other series whose values fill the male (or hatches) columns; it is set only in
    ''' InitializeTable.
    ''' </summary>
    Protected m_ObjRelaytedData As DailyDataHistoryRelaytedClass


#End Region


#Region "Constructors"

    'Define the general properties of the table
    Public Sub New()
        MyBase.New
        _ShowColumnsHeader = True
        m_intRecordSize = 2
        m_strTableName = "Mortality"
        ' The order of these names matches the columns written in AddReceivedRecordToDB and the
        ' headers built in SetLanguageColumnsNames.
        m_strListDBTableColumnsNames.AddRange(New String() {"Female", "FemaleAccumulate", "Male", "MaleAccumulate"})
        Call Me.CreateHistoryDBTable()
        select_last_row = True
        ' The buffer holds 500 records, which is 1000 bytes at 2 bytes per record.
        m_intControllersHistoryBufferSizeInBytes = 500 * m_intRecordSize
    End Sub

#End Region

#Region "Private Methods"

    Private Sub GetRelaytedDailyData()

        ' The related object is indexed by growth day, so both series line up on the same day
        ' number.
        Dim m_TempData As DailyDataHistoryClass.DailyData = m_ObjRelaytedData(m_objHistoryRecord.GrowthDay)

        m_objHistoryRecord.UpdateData(MortalityDataMember.MaleMortality, m_TempData.Data)
        m_objHistoryRecord.UpdateData(MortalityDataMember.MaleAccumulate, m_TempData.DatAccumulate)

    End Sub

#End Region

#Region "Protected Methods"

    Protected Overrides Sub AddReceivedRecordToDB()

        'Add the received row to the DB.

        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

        m_objTableRecordToAdd("GrowthDay") = (m_objQueueRecord.GrowthDay)
        ' RecordIndex is the byte position of the day; for example day 4 gives 4*2 = 8.
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.GrowthDay * m_intRecordSize
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))


        m_objTableRecordToAdd("Female") = m_objQueueRecord.FemaleMortality
        m_objTableRecordToAdd("FemaleAccumulate") = m_objQueueRecord.FemaleAccumulate

        m_objTableRecordToAdd("Male") = m_objQueueRecord.MaleMortality
        m_objTableRecordToAdd("MaleAccumulate") = m_objQueueRecord.MaleAccumulate

        ' Add the record to the DB Temp table.
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

    End Sub


    ''' <summary>
    ''' Sets the language property.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub SetLanguageColumnsNames()

        ' Both lists are cleared first, so each call leaves exactly one entry keyed by the table
        ' name.
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()

        m_strListLanguageColumnsNames.Add(Me.Language("Day"))
        m_strListLanguageColumnsNames.Add(Me.Language("Female"))
        m_strListLanguageColumnsNames.Add(Me.Language("Female") & " " & Me.Language("Accumulate"))

        m_strListLanguageColumnsNames.Add(Me.Language("Male"))
        m_strListLanguageColumnsNames.Add(Me.Language("Male") & " " & Me.Language("Accumulate"))

        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)

    End Sub

#End Region

#Region "Public Methods"

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        Dim m_intLoopIndex As Integer

        Call MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Take care of the relationships to other object.
        For m_intLoopIndex = 0 To Me._RelatedObjects.Count - 1
            ' Matching uses the exact runtime type name, so a subclass of MaleMortalityHistory
            ' would not be picked up, and if there are several matches the last one wins.
            Select Case Me._RelatedObjects(m_intLoopIndex).GetType().Name
                Case "MaleMortalityHistory"
                    m_ObjRelaytedData = Me._RelatedObjects(m_intLoopIndex)
            End Select

        Next

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        Dim mint_loop As Integer
        Dim temp As Short
        Dim m_iDex As Integer = 1


        ' Decodes one 2-byte value per record in the current block and produces one queued record
        ' for each.
        For mint_loop = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New HistoryMortalityRecordData


            ' The value is read from conv_buf starting at m_iDex and honours the controller's byte
            ' order.
            ElementConverter(conv_buf, temp, data_direction, m_iDex, IsBigEndian)
            ' Advancing the index by the record size turns it into a day count; for example index
            ' 6 becomes 8, which gives growth day 8/2 = 4.
            m_intCurrentPCIndex = m_intCurrentPCIndex + m_intRecordSize

            ' The running total is not reset here, so it carries on across blocks until something
            ' else clears it.
            m_intAccumulate = m_intAccumulate + temp

            m_objHistoryRecord.UpdateData(MortalityDataMember.FemaleMortality, temp)
            m_objHistoryRecord.UpdateData(MortalityDataMember.GrowthDay, CDbl(m_intCurrentPCIndex) / CDbl(m_intRecordSize))

            m_objHistoryRecord.UpdateData(MortalityDataMember.FemaleAccumulate, m_intAccumulate)


            ' The last day is booked at the body of the read value.
            m_LastDayData.GrowthDay = m_objHistoryRecord.GrowthDay
            m_LastDayData.Data = m_objHistoryRecord.FemaleMortality
            m_LastDayData.DatAccumulate = m_objHistoryRecord.FemaleAccumulate

            ' This must come after GrowthDay has been set, because the related lookup keys on it.
            Call GetRelaytedDailyData()

            ' Counts down the records still needed to complete the whole table.
            m_intTotalNofRecordsToComplete = m_intTotalNofRecordsToComplete - 1
            m_objRecordsQueue.Enqueue((m_objHistoryRecord))
        Next mint_loop
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Try
            Dim mint_loop As Integer

            dg_display.TheDataGrid.ReadOnly = True
            dg_display.TheDataGrid.ReadOnly = True

            ' Centres every column from 0 up to m_intTableTotalColumns-1.
            For mint_loop = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(mint_loop) = DataGridViewContentAlignment.MiddleCenter
            Next mint_loop


            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryHeaters::PrepareGridForDisplay")
            Return False
        End Try

    End Function

#End Region


#Region "Private Enumeration"

    Private Enum MortalityDataMember
        GrowthDay
        FemaleMortality
        FemaleAccumulate
        MaleMortality
        MaleAccumulate
    End Enum

#End Region

#Region "Private Structure"
    ''' <summary>
    ''' The same fields serve the eggs table, where the female pair holds eggs and the male pair
    ''' holds hatches.
    ''' </summary>
    Private Structure HistoryMortalityRecordData

        Public GrowthDay As Integer
        Public FemaleMortality As Integer
        Public FemaleAccumulate As Integer

        Public MaleMortality As Integer
        Public MaleAccumulate As Integer

        ''' <summary>
        ''' The value arrives as Object and is converted to Integer on assignment, so the Double
        ''' growth day from CopyData is stored as a whole number.
        ''' </summary>
        Public Sub UpdateData(ByVal MemberToUpdate As MortalityDataMember, ByVal value As Object)

            Select Case MemberToUpdate
                Case MortalityDataMember.FemaleMortality
                    FemaleMortality = value
                Case MortalityDataMember.FemaleAccumulate
                    FemaleAccumulate = value
                Case MortalityDataMember.MaleMortality
                    MaleMortality = value
                Case MortalityDataMember.MaleAccumulate
                    MaleAccumulate = value
                Case MortalityDataMember.GrowthDay
                    GrowthDay = value
            End Select

        End Sub

    End Structure

#End Region

End Class

Public Class HatchesHistory
    Inherits DailyDataHistoryRelaytedClass

#Region "Constructors"

    Public Sub New()
        MyBase.New
        m_intTableCommandID = 78
    End Sub

#End Region

End Class

''' <summary>
''' Reads its own series with command 77 and takes hatches from a related HatchesHistory; CopyData
''' is inherited unchanged.
''' </summary>
Public Class NewHistoryEggs
    Inherits NewHistoryMortality


#Region "Constructors"

    Public Sub New()
        MyBase.New

        ' Set the read and write commands ID's.
        m_intTableCommandID = 77
        m_strTableName = "Eggs"
        ' This removes the four entries from index 2 onward, which are the mortality names only
        ' when exactly two names come before them.
        m_strListDBTableColumnsNames.RemoveRange(2, 4)
        m_strListDBTableColumnsNames.AddRange(New String() {"Eggs", "EggsAccumulate", "Hatches", "HatchesAccumulate"})
        ' The DB table is rebuilt because the base constructor already created it with the
        ' mortality columns.
        Call Me.CreateHistoryDBTable()

    End Sub

#End Region

#Region "Public Methods"

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        Dim m_intLoopIndex As Integer

        ' The base call also looks for MaleMortalityHistory; because this loop runs after it, a
        ' HatchesHistory in the same list replaces that binding.
        Call MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Take care of the relationships to other object.
        For m_intLoopIndex = 0 To Me._RelatedObjects.Count - 1
            Select Case Me._RelatedObjects(m_intLoopIndex).GetType().Name
                Case "HatchesHistory"
                    m_ObjRelaytedData = Me._RelatedObjects(m_intLoopIndex)
            End Select

        Next

    End Sub

#End Region

#Region "Protected Methods"

    Protected Overrides Sub AddReceivedRecordToDB()

        'Add the received row to the DB.

        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

        m_objTableRecordToAdd("GrowthDay") = (m_objQueueRecord.GrowthDay)
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.GrowthDay * m_intRecordSize
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        ' The inherited female fields carry eggs and the male fields carry hatches.
        m_objTableRecordToAdd("Eggs") = m_objQueueRecord.FemaleMortality
        m_objTableRecordToAdd("EggsAccumulate") = m_objQueueRecord.FemaleAccumulate

        m_objTableRecordToAdd("Hatches") = m_objQueueRecord.MaleMortality
        m_objTableRecordToAdd("HatchesAccumulate") = m_objQueueRecord.MaleAccumulate

        ' Add the record to the DB Temp table.
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

    End Sub

    ''' <summary>
    ''' Sets the language property.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub SetLanguageColumnsNames()

        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()

        m_strListLanguageColumnsNames.Add(Me.Language("Day"))
        m_strListLanguageColumnsNames.Add(Me.Language("Eggs"))
        m_strListLanguageColumnsNames.Add(Me.Language("Eggs") & " " & Me.Language("Accumulate"))

        m_strListLanguageColumnsNames.Add(Me.Language("Hatches"))
        m_strListLanguageColumnsNames.Add(Me.Language("Hatches") & " " & Me.Language("Accumulate"))


        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)

    End Sub

#End Region

End Class
